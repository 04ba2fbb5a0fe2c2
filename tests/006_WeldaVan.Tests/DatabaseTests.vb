Imports WeldaVan.Database
Imports Xunit

''' <summary>
''' SQL access through the App's ConnectionFactory and ConnectionManager, against the CRM database
''' (database/setup) with the connection string from the profile service.
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    Private ReadOnly _app As App

    Public Sub New()
        _app = TestApp.Create()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _app.Dispose()
    End Sub

    <Fact>
    Public Sub ExecuteWithPositionalParameters_WritesAndReadsRows()
        Dim manager As ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
        Dim name As String = "test_" & Guid.NewGuid().ToString("N")

        manager.ExecuteNonQuery("insert into dba.system_dbsystem (systemcode, description) values (?, ?)", name.Substring(0, 30), "written by a test")
        Try
            Assert.Equal("written by a test", manager.ExecuteScalar("select description from dba.system_dbsystem where systemcode = ?", name.Substring(0, 30)))
        Finally
            manager.ExecuteNonQuery("delete from dba.system_dbsystem where systemcode = ?", name.Substring(0, 30))
        End Try
    End Sub

    <Fact>
    Public Sub NamedConnection_TakesItsConnectionStringFromSystemDbConnections()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters) values (?, ?)", "TESTLINK", ProfileService.ConnectionString)
        Try
            Dim named As ConnectionManager = app.GetConnectionFactory().GetConnectionManager("TESTLINK")
            Assert.Equal(1, CInt(named.ExecuteScalar("select count(*) from sys.dummy")))
        Finally
            manager.ExecuteNonQuery("delete from dba.system_dbconnections where connection_name = ?", "TESTLINK")
        End Try
    End Sub

    <Fact>
    Public Sub BadStatement_RaisesTheDriversError()
        Dim manager As ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
        Assert.ThrowsAny(Of Exception)(Function() manager.ExecuteScalar("select nosuchcolumn from sys.dummy"))
        ' The pool keeps working after the failure.
        Assert.Equal(1, CInt(manager.ExecuteScalar("select count(*) from sys.dummy")))
    End Sub
End Class
