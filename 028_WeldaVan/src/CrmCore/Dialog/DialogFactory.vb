Imports WeldaVan.CrmCore.AddressUtilities
Imports WeldaVan.UI
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Namespace CrmCore.Dialog
''' <summary>
''' ComClass exposes the public members to COM. Changing these GUIDs breaks COM clients already
''' bound to them.
''' </summary>
<ComClass(DialogFactory.ClassId, DialogFactory.InterfaceId, DialogFactory.EventsId), ComVisible(True)>
Public Class DialogFactory

#Region "Com GUIDs Members"
    Public Const ClassId As String = "89fd7d5f-cd01-420c-bfc2-d6a1b6bb8ff3"
    Public Const InterfaceId As String = "204e8276-36ce-4c02-99bc-d824fefb66be"
    Public Const EventsId As String = "525c40e5-e593-4305-879f-c9a3e9a22849"
#End Region

    ''' <summary>
    ''' Returns 1 only when the form closes with OK. Returns -1 on cancel, on an objectType other
    ''' than exactly "division" or "b2c", or on any error.
    ''' </summary>
    Public Function LoadAddressChange(ByVal objectType As String, ByVal objectId As Integer, ByVal opco As String, ByVal addressDetails As AddressDetails) As Integer

        Dim addressChangeController As Controllers.IAddressChangeController = Nothing

        Try

            Using addressChangeForm As New AddressChangeForm

            Select Case objectType
                Case "division"
                    addressChangeController = New Controllers.DivisionAddressChangeController()
                Case "b2c"
                    addressChangeController = New Controllers.B2CAddressChangeController()
                Case Else
                    Return -1
            End Select

            'return 1 if changes saved, -1 if cancelled

            'The address change form now utilises a different way of making changes. The old form made changes to temp tables in the DB
            'and used afterwards a script. The controllers now pass the details to use with the scripts.

            'set the controller and payload
            addressChangeForm.SetAddressChangeController(addressChangeController)
            addressChangeForm.P365Data = addressDetails

            'get the data for the selected sales ledger account - we need to do this from the sales ledger
            'because we can get addresses that differ from the p365 student table addresses
            Dim address As AddressDetails = Nothing
            ' The ? placeholders are bound by position: sledgerid first, then opco, matching the
            ' ExecuteReader arguments.
            Dim SQL As String = "SELECT name, address1, address2, address3, address4, address5, country, postcode, telephone, fax FROM dba.sledger WHERE sledgerid = ? AND opco = ?"

            Using datareader As IDataReader = App.SharedInstance().GetConnectionFactory().GetConnectionManager().ExecuteReader(SQL, addressDetails.SLAccount, opco)

                ' Only the first matching row is used. With no row, a message is shown,
                ' AccountData stays Nothing and the form still opens.
                If datareader.Read() Then
                    address = New AddressDetails()
                    address.SetProperties(-1, datareader("name").ToString(), addressDetails.SLAccount, datareader("address1").ToString(), datareader("address2").ToString(), datareader("address3").ToString(), datareader("address4").ToString(), datareader("address5").ToString(), datareader("country").ToString(), datareader("postcode").ToString(), datareader("telephone").ToString(), datareader("fax").ToString())
                Else
                    MsgBox("We were unable to find any stored details for account: " & addressDetails.SLAccount, MsgBoxStyle.OkOnly, "Prospect 365")
                End If

            End Using

            addressChangeForm.AccountData = address

            'We need the ObjectID here as passing with the payload causes the event triggers on the script
            'to fire. In theory nothing catches the -92 call so the object Id is lost and we can't establish
            'which lead has changed.
            addressChangeForm.ObjectID = objectId
            addressChangeForm.Opco = opco

            If addressChangeForm.ShowDialog() = DialogResult.OK Then
                Return 1
            Else
                Return -1
            End If

            End Using

        Catch ex As Exception
            ' Errors are reported here, so the COM caller sees the same -1 as a cancel.
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Gets the standard document types select object
    ''' </summary>
    ''' <returns>DocTypeSelect</returns>
    Public Function GetDocTypeSelect() As DocTypeSelect

        ' Each call returns a new object. Results from ShowDocTypeSelect stay on that instance, so
        ' the caller must keep it to read GetTypeDesc and GetIsEmail.
        Dim docTypeSelect As New DocTypeSelect

        Return docTypeSelect

    End Function

    ''' <summary>
    ''' Gets the standard infobase search object
    ''' </summary>
    ''' <returns>InfoBaseSearch</returns>
    Public Function GetInfobaseSearch() As InfobaseSearch

        Dim infobaseSearch As New InfobaseSearch

        Return infobaseSearch

    End Function

    ''' <summary>
    ''' Returns Nothing when Initialise fails, the dialog is not closed with OK, or an error occurs.
    ''' Otherwise it holds the new code, detail and hook flag.
    ''' </summary>
    Public Function ChangeProblemStatus(probNo As Integer, oldStatusCode As String, owner As String) As StatusChangeResult

        Try
            Dim prob As New ProblemStatusChange

            If prob.Initialise(probNo, oldStatusCode, owner) Then

                If prob.ShowDialog(WeldaVan.UI.Config.ParentForm) = DialogResult.OK Then
                    Dim result As New StatusChangeResult
                    result.SetStatusChange(prob.NewStatusCode, prob.NewStatusDetail, prob.HookUsed)
                    Return result
                End If

            End If

            Return Nothing

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Shows the standard lead status change dialog
    ''' </summary>
    Public Function ChangeLeadStatus(leadNo As Integer, oldStatusCode As String) As StatusChangeResult

        ' Same contract as ChangeProblemStatus: Nothing unless Initialise succeeds and the dialog
        ' returns OK.
        Try
            Dim prob As New LeadStatusChange
            If prob.Initialise(leadNo, oldStatusCode) Then

                If prob.ShowDialog(WeldaVan.UI.Config.ParentForm) = DialogResult.OK Then
                    Dim result As New StatusChangeResult
                    result.SetStatusChange(prob.NewStatusCode, prob.NewStatusDetail, prob.HookUsed)
                    Return result
                End If

            End If

            Return Nothing


        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Shows the offline VAT code selection by opco and divno and returns the selected code
    ''' </summary>
    Public Function GetVatCode(ByVal opco As String, ByVal divno As Integer) As String

        Try

            ' The Integer divno is converted to the String parameter. The Using block disposes the
            ' dialog even when returning from inside it.
            Using dialog As New SelectVATCOdeOffline(opco, divno)

                If dialog.ShowDialog(WeldaVan.UI.Config.ParentForm) = DialogResult.OK Then

                    Return dialog.VATCode()

                End If

            End Using

            ' An empty string means cancelled or failed. Callers cannot tell which.
            Return ""

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Get the operating company
    ''' </summary>
    Public Function GetOpco() As String

        Try

            ' Any error gives an empty string.
            Return WeldaVan.UI.CRM.General.DialogFactory.SelectOperatingCompany()

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return ""
        End Try

    End Function

End Class
End Namespace
