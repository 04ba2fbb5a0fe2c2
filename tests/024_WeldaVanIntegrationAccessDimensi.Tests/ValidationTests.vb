' Seeds an Access Dimensions data system with one connection that can be reached and one that
' cannot, both used by modules of operating company T24. It then runs the connection validation
' item and checks that it reports one error, with the expected title. The constructor clears
' leftover rows before it inserts, and Dispose clears them again, so each test both starts and
' ends without the T24 rows.
Imports WeldaVan.Database

''' <summary>
''' 024's connection validation item: each connection of an Access Dimensions data system (dba.system_dbsystem naming
''' the extension) that an operating company's modules use is connected to; one that fails is reported.
''' </summary>
Public Class ValidationTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Clears rows that an earlier failed run may have left, so the inserts below start from no
        ' T24 rows.
        Cleanup()
        _manager.ExecuteNonQuery("insert into dba.system_dbsystem (systemcode, description, extensionid) values ('T24ACCESS', 'Access Dimensions', 'WeldaVan.Integration.AccessDimensions.IntegrationExtension')")
        _manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters, dbsystem) values ('T24GOOD', 'DSN=WeldaVanCRM;UID=dba;PWD=sql', 'T24ACCESS'), ('T24BAD', 'DSN=NoSuchAccessDimensions;UID=dba;PWD=sql', 'T24ACCESS')")
        ' sledger goes through the reachable connection and pledger through the unreachable one,
        ' so a correct item fails on exactly one of the two.
        _manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('sledger', 'T24', 'T24GOOD'), ('pledger', 'T24', 'T24BAD')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    ''' <summary>
    ''' Deletes children before parents: first the module links, then the connections, then the data
    ''' system that the connections name.
    ''' </summary>
    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dba.system_moduleconnections where opco = 'T24'")
        _manager.ExecuteNonQuery("delete from dba.system_dbconnections where connection_name in ('T24GOOD', 'T24BAD')")
        _manager.ExecuteNonQuery("delete from dba.system_dbsystem where systemcode = 'T24ACCESS'")
    End Sub

    <Fact>
    Public Sub ConnectionValidation_ReportsTheFailingConnectionOnly()
        Dim item As New AccessDimensions.ConnectionValidationItem(_app)
        item.Run()
        ' A count of 1 shows that the good connection raised no error and the bad one raised one.
        Assert.Equal(1, item.ErrorList.Count)
        Assert.Equal("Unable to connect to Access Dimensions", item.ErrorList(0).ErrorTitle)
    End Sub
End Class
