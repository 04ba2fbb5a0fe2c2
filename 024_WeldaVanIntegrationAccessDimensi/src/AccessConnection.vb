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

End Class
