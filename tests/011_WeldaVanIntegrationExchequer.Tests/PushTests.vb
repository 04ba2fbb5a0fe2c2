' Checks that the Exchequer extension's product factory turns a CRM product row into an Exchequer
' stock record built from its template's stock record, and that it then flags the CRM row as
' SYSTEM. The constructor clears the operating company's products and seeds a template and a
' product that names it, and Dispose removes them again. The test writes the template's stock
' record as JSON and runs the factory. It then reads stock.json back from DataDirectory and checks
' each field taken from the product or the template.
Imports WeldaVan.Database

''' <summary>
''' What 011 writes into Exchequer through the operating company's toolkit: a CRM product becomes a stock record
''' made from its template's stock record.
''' </summary>
<Collection("Exchequer company")>
Public Class PushTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        ' Dispose runs first so that rows left by an earlier run that stopped before cleanup are
        ' removed, and the insert below does not meet existing products.
        Dispose()
        ' Prices are stored as integers with 2 decimals: 129900 becomes 1299.00 and 80050 becomes
        ' 800.50, as the assertions below expect. The product starts in catalogue OFFLINE and
        ' names T11TMPL as its template.
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, prodcateg, prodsell, prodcost, selldecimals, costdecimals, memo, vatcode, templateprodref, cataloguecode) values " &
                                 "(?, 'T11TMPL', 'Template', 'BOILERS', 0, 0, 2, 2, '', 'S', '', 'SYSTEM'), (?, 'T11PROD', 'Combi boiler', 'BOILERS', 129900, 80050, 2, 2, 'Wall hung 30 kW combination boiler, natural gas', '', 'T11TMPL', 'OFFLINE')", Opco, Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.proditem where opco_code = ?", Opco)
    End Sub

    <Fact>
    Public Sub ProductPush_CreatesTheStockRecordFromTheTemplateAndMarksTheProductASystemOne()
        ' Only the template has a stock record. The product's stSalesGL of 4000, checked below,
        ' can come only from here.
        WriteFile("stock", "[{'stCode': 'T11TMPL', 'stDesc': ['', 'Template'], 'stType': 1, 'stVATCode': 'S', 'stSalesGL': 4000, 'stLocation': 'MAIN'}]")
        Using factory As Integration.ProductFactory = New ExchequerIntegrationExtension(_app).GetProductFactory()
            ' The record must be absent before the push, so the later True proves that
            ' CreateProduct made it.
            Assert.False(factory.DoesProductExist(Opco, "T11PROD"))
            factory.CreateProduct(Opco, "T11PROD")
            Assert.True(factory.DoesProductExist(Opco, "T11PROD"))
        End Using
        Dim stock = Newtonsoft.Json.Linq.JArray.Parse(IO.File.ReadAllText(IO.Path.Combine(DataDirectory, "stock.json")))
        Dim product = stock.Single(Function(s) CStr(s("stCode")) = "T11PROD")
        Assert.Equal("Combi boiler", CStr(product("stDesc")(1)))
        ' The memo goes into the further description lines 35 characters a line.
        Assert.Equal("Wall hung 30 kW combination boiler,", CStr(product("stDesc")(2)))
        ' The remainder of the memo keeps its leading space, because the split falls exactly after
        ' the 35th character, the comma.
        Assert.Equal(" natural gas", CStr(product("stDesc")(3)))
        Assert.Equal(1299.0, CDbl(product("SalesBands")("A")("stPrice")))
        Assert.Equal(800.5, CDbl(product("stCostPrice")))
        Assert.Equal(4000, CInt(product("stSalesGL")))
        ' The parent code comes from the product's category, prodcateg BOILERS.
        Assert.Equal("BOILERS", CStr(product("stParentCode")))
        ' The product now comes from Exchequer: its catalogue becomes SYSTEM.
        Assert.Equal("SYSTEM", _manager.ExecuteScalar("select cataloguecode from dba.proditem where opco_code = ? and prodref = 'T11PROD'", Opco))
    End Sub
End Class
