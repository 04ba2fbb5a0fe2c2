Imports WeldaVan.Database

''' <summary>
''' 018's master-data imports from the Opera stand-in (schema opera, read through the Opera connection's OLE DB
''' transaction) into the CRM by key: currencies, warehouses and product categories.
''' </summary>
Public Class MasterDataTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureOperaConnection(_manager)
        Cleanup()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    ''' <summary>
    ''' fcurrency, prodcatg and prodcatg_xtra name the company column opco_code, while warehouse
    ''' uses opco.
    ''' </summary>
    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from opera.zcurr where zc_code like 'O9%'")
        _manager.ExecuteNonQuery("delete from dba.fcurrency where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from opera.cwhse where cw_code like 'O9%'")
        _manager.ExecuteNonQuery("delete from dba.warehouse where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from opera.cprof where cp_catag like 'O9%'")
        _manager.ExecuteNonQuery("delete from dba.prodcatg where opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.prodcatg_xtra where opco_code = ?", Opco)
    End Sub

    <Fact>
    Public Sub Currencies_InsertThenUpdateFromOpera()
        _manager.ExecuteNonQuery("insert into opera.zcurr (zc_code, zc_desc, zc_rate, zc_dps) values ('O9E', 'Euro', 1.15, 2), ('O9Y', 'Yen', 150, 0)")
        Dim errors As List(Of String) = RunItem(New Opera.OperaFCurrency(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' The rate is expected at 10000 times the Opera rate, so 1.15 gives 11500 and 150 gives
        ' 1500000. The decimal places, 2 and 0, are kept as given.
        Assert.Equal({"O9E Euro 11500 2 0", "O9Y Yen 1500000 0 0"}, Rows(_manager, "select fcurrcode, fcurrdesc, fcurrrate, fcurrdec, obsolete from dba.fcurrency where opco_code = ? order by fcurrcode"))

        _manager.ExecuteNonQuery("update opera.zcurr set zc_desc = 'Euro zone', zc_rate = 1.2 where zc_code = 'O9E'")
        errors = RunItem(New Opera.OperaFCurrency(_app), ConnectionModule.History)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Only O9E changes, to a new description and a rate of 1.2 stored as 12000. O9Y is
        ' untouched, which shows the second run updates by code rather than reinserting.
        Assert.Equal({"O9E Euro zone 12000 2 0", "O9Y Yen 1500000 0 0"}, Rows(_manager, "select fcurrcode, fcurrdesc, fcurrrate, fcurrdec, obsolete from dba.fcurrency where opco_code = ? order by fcurrcode"))
    End Sub

    <Fact>
    Public Sub Warehouses_InsertThenUpdateFromOpera()
        _manager.ExecuteNonQuery("insert into opera.cwhse (cw_code, cw_desc) values ('O9W1', 'Main'), ('O9W2', 'Van')")
        Dim errors As List(Of String) = RunItem(New Opera.OperaWarehouse(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.cwhse set cw_desc = 'Main store' where cw_code = 'O9W1'")
        errors = RunItem(New Opera.OperaWarehouse(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' Both warehouses are expected to be not obsolete and stamped with catalogue code SYSTEM,
        ' which the source rows do not carry.
        Assert.Equal({"O9W1 Main store 0 SYSTEM", "O9W2 Van 0 SYSTEM"}, Rows(_manager, "select warehousecode, warehousename, obsolete, cataloguecode from dba.warehouse where opco = ? order by warehousecode"))
    End Sub

    <Fact>
    Public Sub ProductCategories_MatchedOnTheirCodesHashInsertThenUpdateAndGetXtraRows()
        _manager.ExecuteNonQuery("insert into opera.cprof (cp_catag, cp_desc) values ('O9A', 'Alpha'), ('O9B', 'Beta')")
        Dim errors As List(Of String) = RunItem(New Opera.OperaProductCategories(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        _manager.ExecuteNonQuery("update opera.cprof set cp_desc = 'Beta two' where cp_catag = 'O9B'")
        errors = RunItem(New Opera.OperaProductCategories(_app), ConnectionModule.Products)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        Assert.Equal({"O9A Alpha", "O9B Beta two"}, Rows(_manager, "select prodcateg, categdesc from dba.prodcatg where opco_code = ? order by prodcateg"))
        ' Two runs leave one xtra row per category.
        Assert.Equal(2, Rows(_manager, "select prodcateg from dba.prodcatg_xtra where opco_code = ?").Count)
    End Sub
End Class
