' Gives an Outlook inspector window up to two buttons on a "WeldaVan CRM" command bar. Each button
' is added only when its add-in accepts the open item's type, and each click is routed to that
' add-in. setActiveOutlookItem is the shared step: for a mail item it loads the item into
' ThisAddIn.io_ActiveMailItem and returns the type, and for anything else it returns Unknown. The
' click handlers pass that result to HandleItem. releaseEmail acts on the same shared mail item
' object.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook

Public Class ActiveInspector

    Public WithEvents io_inspector As Microsoft.Office.Interop.Outlook.Inspector

    Private WithEvents io_inspectorSTCRMButton As Microsoft.Office.Core.CommandBarButton
    Private WithEvents io_inspectorCLookupButton As Microsoft.Office.Core.CommandBarButton

    Public Sub initialise(ByVal Inspector As Microsoft.Office.Interop.Outlook.Inspector)
        io_inspector = Inspector

        'Save Outlook Item to CRM Toolbar button
        If STCRMAddin.canHandle(GetItemType(io_inspector.CurrentItem)) Then
            Dim commandBar As Microsoft.Office.Core.CommandBar
            commandBar = createCommandBar("WeldaVan CRM", io_inspector)
            If Not commandBar Is Nothing Then
                commandBar.Visible = True
                io_inspectorSTCRMButton = createCRMButton(commandBar, "Save to CRM", "Save to Prospect 365 CRM")
                ' Loads the item when the button is created, so the shared mail item matches this
                ' window even before any click.
                setActiveOutlookItem()
            End If
        End If

        'CRM Contact Lookup Toolbar button
        If ContactLookupAddin.canHandle(GetItemType(io_inspector.CurrentItem)) Then

            Dim commandBar As Microsoft.Office.Core.CommandBar
            commandBar = createCommandBar("WeldaVan CRM", io_inspector)
            If Not commandBar Is Nothing Then
                commandBar.Visible = True
                io_inspectorCLookupButton = createCRMButton(commandBar, "CRM Contact Lookup", "Look up Prospect 365 CRM Contact Email Addresses")
                ' Both buttons check the same item type, so this may repeat the load already done
                ' for the first button.
                setActiveOutlookItem()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releases the add-in-wide mail item, not anything held by this inspector.
    ''' </summary>
    Public Sub releaseEmail()
        ThisAddIn.io_ActiveMailItem.releaseEmail()
    End Sub

    Private Function setActiveOutlookItem() As OutlookItemType
        Dim enType As OutlookItemType
        enType = GetItemType(io_inspector.CurrentItem)

        ' A mail item is loaded and returned as MailItem. Any other type returns Unknown and
        ' leaves io_ActiveMailItem holding whatever was loaded before.
        Select Case enType
            Case OutlookItemType.MailItem
                ThisAddIn.io_ActiveMailItem.initialise(io_inspector.CurrentItem)
                Return enType
            Case Else
                Return OutlookItemType.Unknown
        End Select
    End Function

    Private Sub io_inspectorSTCRMButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles io_inspectorSTCRMButton.Click
        ' The current item is read again on every click, so the add-in gets the item's state at
        ' click time.
        STCRMAddin.HandleItem(setActiveOutlookItem)
    End Sub

    Private Sub io_inspectorCLookupButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles io_inspectorCLookupButton.Click
        ContactLookupAddin.HandleItem(setActiveOutlookItem)
    End Sub

End Class
