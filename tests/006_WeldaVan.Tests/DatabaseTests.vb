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
        ODataApi.EnsureStarted() ' a named connection is made by the extension the OData API lists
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

    <Fact>
    Public Sub ExecuteReader_AnotherQueryWhileTheReaderIsOpen_TakesAnotherConnection()
        Dim manager As ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
        Using reader As Data.IDataReader = manager.ExecuteReader("select pg_backend_pid()")
            Assert.True(reader.Read())
            Assert.NotEqual(CInt(reader.GetValue(0)), CInt(manager.ExecuteScalar("select pg_backend_pid()")))
        End Using
        Assert.Equal(1, CInt(manager.ExecuteScalar("select count(*) from sys.dummy")))
    End Sub
End Class

''' <summary>Runs alone, so that the manager's next call takes the connection whose server session ended.</summary>
<Collection("Runs alone")>
Public Class LostConnectionTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()

    Public Sub Dispose() Implements IDisposable.Dispose
        _app.Dispose()
    End Sub

    <Fact>
    Public Sub LostConnection_RaisesTheDriversErrorAndTheNextCallReconnects()
        Dim manager As ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
        Dim backend As Integer = CInt(manager.ExecuteScalar("select pg_backend_pid()"))
        Using admin As New Data.Odbc.OdbcConnection(ProfileService.ConnectionString)
            admin.Open()
            Using kill As New Data.Odbc.OdbcCommand("select pg_terminate_backend(?)", admin)
                kill.Parameters.AddWithValue("pid", backend)
                kill.ExecuteScalar()
            End Using
        End Using
        ' The retry path takes SQL Anywhere's native code -308 only; the stand-in's driver reports the
        ' lost connection otherwise, so the error reaches the caller at once instead of hanging.
        Dim lost = Task.Run(Function() manager.ExecuteScalar("select count(*) from sys.dummy"))
        Dim ex = Assert.Throws(Of AggregateException)(Function() lost.Wait(TimeSpan.FromSeconds(60)))
        Assert.IsType(Of Data.Odbc.OdbcException)(ex.InnerException.InnerException)
        Assert.Equal(1, CInt(manager.ExecuteScalar("select count(*) from sys.dummy")))
    End Sub
End Class
