Imports WeldaVan.Database

''' <summary>
''' The product push of an integration (ProductFactory.UpsertProduct): the CRM's product is read through the OData
''' API's ProductItems; a product the accounts system lacks is created there while the company allows product
''' creation, and one it has is updated only when the accounts system's catalogue outranks the product's own.
''' </summary>
Public Class ProductFactoryTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Dispose()
        _manager.ExecuteNonQuery("insert into dba.prodcatalogue (cataloguecode, description, sequence) values ('T27TOP', 'Preferred', 0), ('T27LOW', 'Supplier list', 5)")
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, cataloguecode) values ('T27', 'T27A', 'T27TOP'), ('T27', 'T27B', 'T27LOW'), ('T27', 'T27C', 'T27LOW')")
        _manager.ExecuteNonQuery("insert into dba.options_homecurrency (option, opco_code, value) values ('enable product creation', 'T27', '1')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.options_homecurrency where opco_code = 'T27'")
        _manager.ExecuteNonQuery("delete from dba.proditem where opco_code = 'T27'")
        _manager.ExecuteNonQuery("delete from dba.prodcatalogue where cataloguecode like 'T27%'")
    End Sub

    <Fact>
    Public Sub UpsertProduct_CreatesMissingProductsAndUpdatesOnlyThoseTheAccountsCatalogueOutranks()
        ' A new App reads the system options as they are now (the shared one keeps those it read first).
        Using app As App = _app.GetNewAppInstance(), extension As New TestIntegrationExtension(app), factory = DirectCast(extension.GetProductFactory(), TestProductFactory)
            factory.Accounts.UnionWith({"T27A", "T27B"})
            Assert.Equal({1, 1, 1}, {"T27A", "T27B", "T27C"}.Select(Function(p) factory.UpsertProduct("T27", p)).ToArray())
            Assert.Equal({"update T27A", "create T27C"}, factory.Pushed)
            ' One the accounts system has and the CRM lacks is left as it is.
            factory.Accounts.Add("T27Z")
            Assert.Equal(1, factory.UpsertProduct("T27", "T27Z"))
            ' A company without the option refuses a product its accounts system lacks.
            Assert.Throws(Of InvalidOperationException)(Sub() factory.UpsertProduct("T2X", "T27C"))
        End Using
    End Sub
End Class
