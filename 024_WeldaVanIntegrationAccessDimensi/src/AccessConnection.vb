Imports WeldaVan.Database
Imports WeldaVan.Core
Public Class AccessConnection

    Inherits ConnectionManager

    ' Example - AccessConnection(operatingCompany, App.ConnectionModule.Integration, ProcessApp, connectionFactory)
    ' Data Access via an ODBC connection
    Public Sub New(operatingCompany As String, connectionModule As ConnectionModule, app As App, connectionFactory As ConnectionFactory)
        ' All behaviour comes from ConnectionManager; this type only exposes its two constructors.
        MyBase.New(operatingCompany, connectionModule, app, connectionFactory)
    End Sub

    ' Constructor - AccessConnection(SectionName, processApp, connectionFactory)
    ' Data Access via an ODBC connection using a DSN name in the .ini file Connection section
    Public Sub New(connectionName As String, app As App, connectionFactory As ConnectionFactory)
        ' The named connection is resolved by the base class.
        MyBase.New(connectionName, app, connectionFactory)
    End Sub

    ' Access Dimensions speaks SQL Server; the SQL Server syntax sent through this connection is rewritten for the
    ' PostgreSQL stand-in (AccessSqlServerSyntax) before the shared rewrite, and the connections it hands out (one-off
    ' ones too, whose commands the callers write themselves) rewrite their commands' text when they run.
    Public Overrides Function TranslateSql(ByVal sql As String) As String
        Return MyBase.TranslateSql(AccessSqlServerSyntax.Rewrite(sql))
    End Function

    Protected Overrides Function GetNewConnection() As IDbConnection
        Return New AccessDbConnection(GetOdbcConnection())
    End Function

    Protected Overrides Function PrepareConnection(ByVal sql As String, ByVal args() As Object, Optional ByVal forceNewConnection As Boolean = False) As IDbCommand
        Dim command As IDbCommand = MyBase.PrepareConnection(sql, Nothing, forceNewConnection)
        If args IsNot Nothing Then
            For i = 0 To UBound(args)
                command.Parameters.Add(New System.Data.Odbc.OdbcParameter("@arg" & i, args(i)))
            Next
        End If
        Return command
    End Function

    Protected Overrides Function PrepareConnection(ByVal sql As String, ByVal transaction As IDbTransaction, ByVal args() As Object, Optional ByVal forceNewConnection As Boolean = False) As IDbCommand
        Return MyBase.PrepareConnection(TranslateSql(sql), transaction, args, forceNewConnection)
    End Function

End Class
