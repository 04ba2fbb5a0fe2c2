' Runs a supplier catalogue import whose source is a test table in odbcaccounts. The table's
' columns are aliased to the proditem and proditemsupplier names the import maps. The constructor
' clears old rows, then creates the table and seeds catalogue T15CAT with sequence 2 and prefix
' T15-, a SYSTEM-catalogue product T15WIDGET, and two incoming rows. The catalogue test joins T15
' products to their T15CAT supplier records. A separate test checks that an empty sort list leaves
' block-retrieval SQL unchanged.
Imports WeldaVan.Database

''' <summary>
''' A supplier catalogue import as an integration writes one on 015's ProditemImportItem: each incoming product is
''' matched against the CRM's products by the default duplicate check; a product of a higher-priority catalogue keeps
''' its details and only gains this catalogue's supplier record, a new one is created under the catalogue's prefix.
''' </summary>
Public Class CatalogueProductImportItem
    Inherits Common.ProditemImportItem

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetCatalogueCode() As String
        Return "T15CAT"
    End Function

    Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
        ' Disposing the factory after generation is expected not to affect the returned DataStore,
        ' which the import keeps using.
        Using factory As New DataWindow.DataStoreFactory(AppObject)
            Return factory.GenerateDataStoreBySql(
                "select code as proditem_prodref, description as proditem_proddesc, category as proditem_prodcateg, '' as proditem_manufacturer, " &
                "'' as proditem_manufacturerref, barcode as proditem_barcode, supref as proditemsupplier_supref, supref as proditemsupplier_supplierref " &
                "from odbcaccounts.supplierproduct order by supref")
        End Using
    End Function
End Class

Public Class ProductImportTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Dispose()
        ' Dispose drops this table, so the constructor's earlier Dispose call clears one left by
        ' an aborted run before it is created again.
        _manager.ExecuteNonQuery("create table if not exists odbcaccounts.supplierproduct (id serial primary key, supref varchar(60), code varchar(40), description varchar(255), category varchar(30), barcode varchar(60))")
        _manager.ExecuteNonQuery("insert into dba.prodcatalogue (cataloguecode, description, sequence, prefix, postfix) values ('T15CAT', 'Test supplier', 2, 'T15-', '')")
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, barcode, cataloguecode) values ('UK', 'T15WIDGET', 'Widget', '5000000000015', 'SYSTEM')")
        ' S1 carries T15WIDGET's barcode and is expected to match that product; S2's barcode
        ' matches none.
        _manager.ExecuteNonQuery("insert into odbcaccounts.supplierproduct (supref, code, description, category, barcode) values ('S1', '', 'Widget (supplier text)', 'C1', '5000000000015'), ('S2', '', 'Gadget', 'C1', '5000000000022')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.proditemsupplier where supaccount = 'T15CAT'")
        ' The T15% pattern removes both the seeded widget and products the import created under
        ' the T15- prefix.
        _manager.ExecuteNonQuery("delete from dba.proditem where prodref like 'T15%'")
        _manager.ExecuteNonQuery("delete from dba.prodcatalogue where cataloguecode = 'T15CAT'")
        _manager.ExecuteNonQuery("drop table if exists odbcaccounts.supplierproduct")
    End Sub

    <Fact>
    Public Sub CatalogueImport_MatchesDuplicatesAndKeepsTheOwnersDetails()
        Dim errors As New List(Of String)
        Using item As New CatalogueProductImportItem(_app) With {.OperatingCompany = "UK"}
            item.Initialise()
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.Start()
        End Using
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))

        Dim products As New List(Of String)
        Using reader = _manager.ExecuteReader("select p.prodref, p.proddesc, p.cataloguecode, s.supref from dba.proditem p join dba.proditemsupplier s on s.opco = p.opco_code and s.prodref = p.prodref and s.supaccount = 'T15CAT' where p.prodref like 'T15%' order by p.prodref")
            While reader.Read()
                products.Add(String.Join(" | ", Enumerable.Range(0, 4).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        ' S2 becomes the new product T15-S2 (the catalogue prefix plus S2) in T15CAT. T15WIDGET
        ' keeps its SYSTEM description and catalogue and only gains supplier record S1.
        Assert.Equal({"T15-S2 | Gadget | T15CAT | S2", "T15WIDGET | Widget | SYSTEM | S1"}, products)
    End Sub

    <Fact>
    Public Sub BlockRetrieval_WithNoSortColumns_KeepsTheConvertedSql()
        Using factory As New DataWindow.DataStoreFactory(_app), report = factory.GenerateDataStoreBySql("select prodref as proditem_prodref from dba.proditem"),
              service As New DataStoreDataTableService(report)
            ' With no sort settings, the SQL must come back exactly as given.
            Assert.Equal("select 'T15' as proditem_prodref", service.GetSqlWithDataWindowSortMergedIntoSql("select 'T15' as proditem_prodref", New List(Of SortSetting)))
        End Using
    End Sub
End Class
