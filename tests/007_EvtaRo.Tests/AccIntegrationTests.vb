Imports WeldaVan.Extensibility

''' <summary>
''' 007's accounts integration as the CRM calls it (EvtaRo.AccIntegration): the accounting extensions registered
''' for "Integration:IntegrationExtension" are loaded by 006's loader from the extensions folder, and the product
''' calls go to the named one. The ODBC accounts extension (020) and Access Dimensions (024, with its data system
''' for operating company T07: the stand-in's schema dbo) are registered here as an administrator would.
''' </summary>
Public Class AccIntegrationTests
    Implements IDisposable

    Private Const ExtensionId As String = "WELDAVAN.TESTS007.ODBCACCOUNTS"
    Private Const AccessId As String = "WELDAVAN.TESTS007.ACCESSDIMENSIONS"
    Private ReadOnly _lineId As Integer = 850000000 + New Random().Next(99999)

    Public Sub New()
        XmlApiSession.Initialised()
        ODataApi.EnsureStarted()
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        Dispose()
        lo_db.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', 'WeldaVan.Integration.OdbcCompat.IntegrationExtension', 0)", ExtensionId)
        lo_db.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', 'WeldaVan.Integration.AccessDimensions.IntegrationExtension', 0)", AccessId)
        lo_db.ExecuteNonQuery("insert into dba.system_dbsystem (systemcode, description, extensionid) values ('T07DIM', 'Access Dimensions', ?)", AccessId)
        lo_db.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters, dbsystem) values ('T07DIM', 'DSN=WeldaVanCRM;UID=dba;PWD=sql;ConnSettings={set search_path to dbo,dba,public}', 'T07DIM')")
        lo_db.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('proditem', 'T07', 'T07DIM'), ('sledger', 'T07', 'T07DIM')")
        Dim ls_folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(ls_folder)
        For Each lo_assembly In {GetType(WeldaVan.Integration.OdbcCompat.IntegrationExtension).Assembly, GetType(WeldaVan.Integration.AccessDimensions.IntegrationExtension).Assembly}
            IO.File.Copy(lo_assembly.Location, IO.Path.Combine(ls_folder, lo_assembly.GetName().Name & ".dll"), True)
        Next
        lo_db.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc) values ('T07', 'T07WIDGET', 'Quoted widget')")
        lo_db.ExecuteNonQuery("insert into dba.quotehdr (quoteno, opco_code) values (?, 'T07')", _lineId)
        lo_db.ExecuteNonQuery("insert into dba.quotelne (lineid, quoteno, lineno, opco_code, cn_ref, ""desc"") values (?, ?, 1, 'T07', 'T07WIDGET', 'Widget')", _lineId, _lineId)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        lo_db.ExecuteNonQuery("delete from dba.system_extensions where extensionid in (?, ?)", ExtensionId, AccessId)
        lo_db.ExecuteNonQuery("delete from dba.system_moduleconnections where opco = 'T07'")
        lo_db.ExecuteNonQuery("delete from dba.system_dbconnections where connection_name = 'T07DIM'")
        lo_db.ExecuteNonQuery("delete from dba.system_dbsystem where systemcode = 'T07DIM'")
        lo_db.ExecuteNonQuery("delete from dba.proditem where opco_code = 'T07'")
        lo_db.ExecuteNonQuery("delete from dbo.prc_price_recs where prcode = 'T07WIDGET'")
        lo_db.ExecuteNonQuery("delete from dbo.stk_stock where stkcode = 'T07WIDGET'")
        lo_db.ExecuteNonQuery("delete from dba.quotelne where lineid = ?", _lineId)
        lo_db.ExecuteNonQuery("delete from dba.quotehdr where quoteno = ?", _lineId)
    End Sub

    <Fact>
    Public Sub ProductCallsGoToTheLoadedAccountingExtension()
        Dim lo_integration As New EvtaRo.AccIntegration()
        Assert.Equal(1, lo_integration.InitialiseFramework())
        Assert.True(lo_integration.LoadAllExtensions() >= 1)
        Assert.Contains(ExtensionId, lo_integration.GetLoadedExtensions())
        Assert.True(lo_integration.HasExtensionBeenLoaded(LCase(ExtensionId)))

        ' The ODBC accounts extension keeps the base product factory, which no accounts system behind it has
        ' been updated to serve: the calls reach it and answer "not supported" (-100).
        Assert.Equal(-100, lo_integration.DoesProductExist("T07", "T07WIDGET", ExtensionId))
        Assert.Equal(-100, lo_integration.UpdateProduct("T07", "T07WIDGET", ExtensionId))
        Assert.Equal(-100, lo_integration.CreateProduct(_lineId, _lineId, LCase(ExtensionId)))
    End Sub

    <Fact>
    Public Sub ProductCallsReachAccessDimensionsOwnProductFactory()
        Dim lo_integration As New EvtaRo.AccIntegration()
        lo_integration.LoadAllExtensions()
        Assert.Equal(0, lo_integration.DoesProductExist("T07", "T07WIDGET", AccessId))
        ' The quote line's product goes into Access Dimensions' stock records (024's create answers 0 either way).
        lo_integration.CreateProduct(_lineId, _lineId, AccessId)
        Assert.Equal("Quoted widget", App.SharedInstance.GetConnectionFactory().GetConnectionManager().ExecuteScalar("select stk_description from dbo.stk_stock where stkcode = 'T07WIDGET'"))
        Assert.Equal(1, lo_integration.DoesProductExist("T07", "T07WIDGET", AccessId))
        Assert.Equal(1, lo_integration.UpdateProduct("T07", "T07WIDGET", AccessId))
    End Sub

    <Fact>
    Public Sub UnknownExtensionOrQuoteLineStopsBeforeTheExtension()
        Dim lo_integration As New EvtaRo.AccIntegration()
        lo_integration.LoadAllExtensions()
        Assert.False(lo_integration.HasExtensionBeenLoaded("NO.SUCH.EXTENSION"))
        Assert.Equal(-1, lo_integration.DoesProductExist("T07", "T07WIDGET", "NO.SUCH.EXTENSION"))
        Assert.Equal(-1, lo_integration.UpdateProduct("T07", "T07WIDGET", "NO.SUCH.EXTENSION"))
        Assert.Equal(-1, lo_integration.CreateProduct(_lineId, _lineId, "NO.SUCH.EXTENSION"))
        ' A quote line that does not load hands its load result (0: no row) back.
        Assert.Equal(0, lo_integration.CreateProduct(_lineId, -_lineId, ExtensionId))
    End Sub

End Class
