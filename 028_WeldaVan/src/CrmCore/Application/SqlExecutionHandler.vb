' Runs fixed, parameterized SQL statements against the dba tables through the shared connection
' manager, exposed as a COM class so non-.NET callers can use them. Every method follows one
' pattern: build the statement with ? placeholders, pass the arguments in placeholder order, and
' return a status integer. Any exception is written to the application logger and turned into -1.
' Lookups return their value through a ByRef argument and use the return value only as a status.
Imports System.Runtime.InteropServices
Imports CefSharp
Imports CefSharp.WinForms
Imports WeldaVan.Core
Imports WeldaVan.UI.Internal
Imports WeldaVan.CrmCore
Imports WeldaVan.CrmCore.Cef.Browser
Imports WeldaVan.CrmCore.Application
Imports Microsoft.ApplicationInsights
Imports Microsoft.ApplicationInsights.DataContracts

Namespace CrmCore.Application
''' <summary>
''' The three GUID constants below are what the ComClass attribute registers, so changing any of
''' them breaks COM clients built against the current identifiers.
''' </summary>
<ComClass(SqlExecutionHandler.ClassId, SqlExecutionHandler.InterfaceId, SqlExecutionHandler.EventsId)> _
Public Class SqlExecutionHandler
    Inherits BaseObject

#Region "COM GUIDs"

    Public Const ClassId As String = "27647ecd-6b4e-483d-bfb4-a94ca18f9307"
    Public Const InterfaceId As String = "dfa1e4d2-7499-4a0f-adfd-cae783c69689"
    Public Const EventsId As String = "d4c3f1f6-39b1-4c54-8a3b-02bae96b35a5"

#End Region

    Public Sub New()
        MyBase.New(App.SharedInstance)
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns 1 whenever the delete runs, whether or not any rows matched, and -1 only on an
    ''' exception.
    ''' </summary>
    Public Function DeleteModuleConnectionsByOpco(ByVal opco As String) As Integer
        Try
            Dim sqlString As String = "delete from dba.system_moduleconnections where opco = ?"
            AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sqlString, New Object() {opco})

            Return 1

        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return -1
        End Try
    End Function

    Public Function GetConnectionCountByDBSystem(ByVal dbSystem As String, ByRef count As Integer) As Integer
        Try
            Dim str As String = "select count(*) from dba.system_dbconnections where connection_name = ?"
            ' ExecuteScalar returns an Object that is implicitly converted to Integer; if the
            ' query or the conversion throws, count keeps its previous value and the method
            ' returns -1.
            count = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(str, New Object() {dbSystem})

            Return 1
        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return -1
        End Try
    End Function

    Public Function GetHomeCurrencyCount(ByRef count As Integer) As Integer
        Try
            Dim str As String = "select count(*) from dba.homecurrency"
            count = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(str, New Object() {})

            Return 1
        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return -1
        End Try
    End Function

    Public Function UpdateHomeCurrency(ByVal opcoDescription As String, ByVal currCode As String, ByVal currDesc As String, ByVal currMask As String, ByVal opco As String) As Integer
        Try
            Dim str As String = "Update dba.homecurrency set opco_desc = ?, currcode = ?, currdesc = ?, currmask = ? where opco_code = ?"
            ' Returns whatever ExecuteNonQuery reports rather than a fixed 1, so callers can tell
            ' a matched row from an opco_code that has no row.
            Return AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(str, New Object() {opcoDescription, currCode, currDesc, currMask, opco})
        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return -1
        End Try
    End Function

    Public Function CreateHomeCurrency(ByVal opco As String, ByVal companyName As String, ByVal currCode As String, _
                                       ByVal currName As String, ByVal currMask As String) As Integer
        Try
            ' New rows always get consolidationrate and consolidationmult of 1; only the five
            ' placeholders come from the caller.
            Dim str As String = "insert into dba.homecurrency(opco_code, opco_desc, currcode, currdesc, currmask, consolidationrate, consolidationmult) values (?, ?, ?, ?, ?, 1, 1)"
            Return AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(str, New Object() {opco, companyName, currCode, currName, currMask})
        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return -1
        End Try
    End Function

    Public Function DeleteDbConnection(ByVal connectionName As String) As Integer
        Try
            Dim sqlString As String = "delete from dba.system_dbconnections where connection_name = ?"
            Return AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sqlString, New Object() {connectionName})
        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return -1
        End Try
    End Function

    Public Function IsContactB2C(ByVal divno As Integer, ByRef isB2C As Boolean) As Integer
        Try
            Dim sqlString As String = "select divname from dba.division where divno = ?"
            Dim divName As Object
            divName = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar(sqlString, New Object() {divno})
            ' Only a stored NULL divname gives isB2C = True; a real name gives False, and so does
            ' a Nothing result, because TypeOf Nothing Is DBNull is False.
            If TypeOf divName Is DBNull Then
                isB2C = True
            Else
                isB2C = False
            End If
            Return 1
        Catch ex As Exception
            AppObject.GetLogger.WriteLine(ex.ToString)
            Return -1
        End Try
    End Function

End Class
End Namespace
