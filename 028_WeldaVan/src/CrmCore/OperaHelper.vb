' Returns the memo text of a sales ledger account by querying sname through a named connection.
Imports WeldaVan.ILS
Imports WeldaVan.Core

Namespace CrmCore
<ComClass(OperaHelper.ClassId, OperaHelper.InterfaceId, OperaHelper.EventsId)> _
Public Class OperaHelper

    Public Const ClassId As String = "b1967aff-3951-4217-904a-88515bfc7f9e"
    Public Const InterfaceId As String = "e5246c2f-5a1c-4b5e-891d-619efda48882"
    Public Const EventsId As String = "8d6706c8-cdd2-46b9-835b-4822375612b8"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function GetSalesLedgerNotes(ByVal connectionName As String, ByVal sledgerId As String) As String
        Try

            Dim sqlstr As String = "SELECT sn_memo FROM sname WHERE sn_account = ?"
            ' The ? placeholder is bound to sledgerId as a parameter instead of being joined into
            ' the SQL text.
            Dim obj As Object = SharedInstance.GetConnectionFactory().GetConnectionManager(connectionName).ExecuteScalar(sqlstr, sledgerId)

            ' A NULL memo becomes an empty string.
            If TypeOf obj Is DBNull Then
                Return ""
            End If

            Return CStr(obj)

        Catch ex As Exception
            ' Failures also return an empty string without going through HandleError, so a caller
            ' cannot tell an error from an empty memo.
            Return ""
        End Try
    End Function
End Class
End Namespace
