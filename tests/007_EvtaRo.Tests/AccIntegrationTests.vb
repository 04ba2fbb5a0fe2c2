Imports WeldaVan.Extensibility

''' <summary>
''' 007's accounts integration as the CRM calls it (EvtaRo.AccIntegration): the accounting extensions registered
''' for "Integration:IntegrationExtension" are loaded by 006's loader from the extensions folder, and the product
''' calls go to the named one. The ODBC accounts extension (020) is registered here as an administrator would.
''' </summary>
Public Class AccIntegrationTests
    Implements IDisposable

    Private Const ExtensionId As String = "WELDAVAN.TESTS007.ODBCACCOUNTS"
    Private ReadOnly _lineId As Integer = 850000000 + New Random().Next(99999)

    Public Sub New()
        XmlApiSession.Initialised()
        ODataApi.EnsureStarted()
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        Dispose()
        lo_db.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', 'WeldaVan.Integration.OdbcCompat.IntegrationExtension', 0)", ExtensionId)
        Dim lo_assembly = GetType(WeldaVan.Integration.OdbcCompat.IntegrationExtension).Assembly
        Dim ls_folder As String = StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(ls_folder)
        IO.File.Copy(lo_assembly.Location, IO.Path.Combine(ls_folder, lo_assembly.GetName().Name & ".dll"), True)
        lo_db.ExecuteNonQuery("insert into dba.quotehdr (quoteno, opco_code) values (?, 'T07')", _lineId)
        lo_db.ExecuteNonQuery("insert into dba.quotelne (lineid, quoteno, lineno, opco_code, cn_ref, ""desc"") values (?, ?, 1, 'T07', 'T07WIDGET', 'Widget')", _lineId, _lineId)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        lo_db.ExecuteNonQuery("delete from dba.system_extensions where extensionid = ?", ExtensionId)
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
