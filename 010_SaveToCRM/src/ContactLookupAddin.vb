' Lets the add-in run the contact lookup on a mail item. canHandle accepts only mail items, and
' HandleItem passes the active mail item on. HandleSingleMailItem saves the item and shows the
' ContactLookup dialog. On OK it writes the three boxes back as recipients, marks the lookup as
' used and saves again.
Imports System.Windows.Forms
Imports WeldaVan.Core
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.XmlApi

Module ContactLookupAddin

    Public Function canHandle(ByVal type As OutlookItemType) As Boolean
        Select Case type
            Case OutlookItemType.MailItem
                Return True

            Case Else
                Return False

        End Select

    End Function
    Public Sub HandleItem(ByVal itemType As OutlookItemType)
        Select Case itemType
            Case OutlookItemType.MailItem
                HandleSingleMailItem(ThisAddIn.io_ActiveMailItem)
        End Select

    End Sub

    Private Sub HandleSingleMailItem(ByRef item As MailItem)
        Try
            ' Exit Sub inside Try still runs Finally, so the XML API is disconnected on every
            ' path.
            If HelperFunctions.InitAppObject = False Then Exit Sub
            item.save()

            Dim clookup As New ContactLookup
            clookup.initialise(item)
            If clookup.ShowDialog = DialogResult.OK Then


                item.setRecipient(clookup.txtTo.Text, MailItem.RecipientType.RcpTo)

                item.setRecipient(clookup.txtCC.Text, MailItem.RecipientType.RcpCC)

                item.setRecipient(clookup.txtBCC.Text, MailItem.RecipientType.RcpBCC)


                item.markContactLookupUsed()
                item.save()

            End If
            clookup.Dispose()
        Catch ex As Exception
            HelperFunctions.HandleError(ex)
        Finally
            HelperFunctions.CRMApp.DisconnectXMLAPI()
        End Try

    End Sub

End Module
