' Runs the Access ledger lookup items, and the bill of materials and account price items, for
' operating company T24K, then checks the CRM-side copies. The constructor maps the company's
' sledger and pledger modules to the T24DIM connection, clears earlier test rows, and seeds source
' lookups along with target rows that are stale or have no source. The range test sets From/To
' settings on each item after Initialise and before running it. Rows reads any query back as
' space-joined values, binding Opco as its only parameter.
Imports WeldaVan.Database

''' <summary>
''' 024's ledger lookups: Access's sales and purchase analysis codes, sales ledger terms, VAT statuses and lookup
''' texts (schema dbo of the stand-in) into the CRM's copies per operating company (schema zaccounts); and its bills
''' of materials and account-specific prices, taken by From/To range into dba.bom and dba.pricelist (type S).
''' </summary>
Public Class LookupTests
    Implements IDisposable

    ''' <summary>
    ''' A separate company from ImportTests' T24, so the two classes' target rows are kept apart.
    ''' </summary>
    Private Const Opco As String = "T24K"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' The company's sales and purchase ledger modules are on the Access Dimensions data system.
        PushTests.EnsureAccessConnection(_app)
        ' "on conflict do nothing" lets this insert run again without failing when the mapping
        ' rows already exist; Cleanup does not remove them.
        _manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('sledger', ?, 'T24DIM'), ('pledger', ?, 'T24DIM') on conflict do nothing", Opco, Opco)
        Cleanup()
        _manager.ExecuteNonQuery("insert into dbo.sl_analysis (sacode, sadescription, satype_s_b_d) values ('T24A1', 'Sales', 'S'), ('T24A2', 'Bank', 'B')")
        _manager.ExecuteNonQuery("insert into dbo.pl_analysis (pacode, padescription) values ('T24P1', 'Purchases')")
        _manager.ExecuteNonQuery("insert into dbo.sl_terms (terms_code, terms_description, terms_days) values ('T24T1', '30 days', 30)")
        _manager.ExecuteNonQuery("insert into dbo.sys_vat_status (vat_status_code, vat_status_description) values ('T24V1', 'Registered')")
        _manager.ExecuteNonQuery("insert into dbo.sys_lookup_text (txt_origin, txt_primary, txt_user_text) values ('T24', '1', 'Entered'), ('T24', '2', 'Picked')")
        ' T24A1 has the stale description "Old" and T24A9 has no source row, so the run should
        ' produce an update, an insert (T24A2) and a delete.
        _manager.ExecuteNonQuery("insert into zaccounts.dimensions_sl_analysis (opco, customsort, code, description, type) values (?, 'T24A1', 'T24A1', 'Old', 'S'), (?, 'T24A9', 'T24A9', 'Gone', 'S')", Opco, Opco)
        ' T24T9 exists only in the target, so the terms import should delete it.
        _manager.ExecuteNonQuery("insert into zaccounts.dimensions_sl_terms (opco, code, description, days) values (?, 'T24T9', 'Gone', 9)", Opco)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        _manager.ExecuteNonQuery("delete from dbo.sl_analysis where sacode like 'T24A%'")
        _manager.ExecuteNonQuery("delete from dbo.pl_analysis where pacode like 'T24P%'")
        _manager.ExecuteNonQuery("delete from dbo.sl_terms where terms_code like 'T24T%'")
        _manager.ExecuteNonQuery("delete from dbo.sys_vat_status where vat_status_code like 'T24V%'")
        _manager.ExecuteNonQuery("delete from dbo.sys_lookup_text where txt_origin = 'T24'")
        _manager.ExecuteNonQuery("delete from dbo.stk_assembly where ass_parent_code like 'T24K%'")
        _manager.ExecuteNonQuery("delete from dbo.prc_acc_specific where pas_account like 'T24K%'")
        _manager.ExecuteNonQuery("delete from dba.bom where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.pricelist where opco_code = ?", Opco)
        ' The zaccounts tables share the dimensions_ prefix, so one parameterised delete clears
        ' this company's rows from each of them.
        For Each table As String In {"sl_analysis", "pl_analysis", "sl_terms", "vatstatus", "sys_lookup_text"}
            _manager.ExecuteNonQuery("delete from zaccounts.dimensions_" & table & " where opco = ?", Opco)
        Next
    End Sub

    ''' <summary>
    ''' Every query passed in must contain exactly one ? placeholder, which is bound to Opco.
    ''' </summary>
    Private Function Rows(sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using reader = _manager.ExecuteReader(sql, Opco)
            While reader.Read()
                result.Add(String.Join(" ", Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i).ToString())))
            End While
        End Using
        Return result
    End Function

    <Fact>
    Public Sub LedgerLookups_InsertNewUpdateChangedAndDeleteRemoved()
        ' Five items share the AccessImportItem base and are run in turn; each one is disposed
        ' before the next starts.
        For Each item As AccessDimensions.AccessImportItem In {New AccessDimensions.SLAnalysisImportItem(_app, ConnectionModule.Invoicing), New AccessDimensions.PLAnalysisImportItem(_app, ConnectionModule.Purchase),
                                                             New AccessDimensions.SLTermsImportItem(_app, ConnectionModule.Invoicing), New AccessDimensions.VatStatusImportItem(_app, ConnectionModule.Invoicing),
                                                             New AccessDimensions.SysLookupTextImportItem(_app, ConnectionModule.Invoicing)}
            Using item
                item.OperatingCompany = Opco
                Dim errors As List(Of String) = RunScheduled(item)
                ' The item's title is put at the front of the message, so a failure shows which of
                ' the items reported errors.
                Assert.True(errors.Count = 0, item.GetTitle() & ": " & String.Join(vbLf, errors))
            End Using
        Next
        ' The codes are compared case by case: T24A1's description is updated, T24A2 is added, and
        ' T24A9 is gone.
        Assert.Equal({"T24A1 Sales S", "T24A2 Bank B"}, Rows("select code, description, type from zaccounts.dimensions_sl_analysis where opco = ? and code like 'T24A%' order by code"))
        Assert.Equal({"T24P1 Purchases"}, Rows("select code, description from zaccounts.dimensions_pl_analysis where opco = ? and code like 'T24P%'"))
        Assert.Equal({"T24T1 30 days 30"}, Rows("select code, description, days from zaccounts.dimensions_sl_terms where opco = ? and code like 'T24T%'"))
        Assert.Equal({"T24V1 Registered"}, Rows("select code, description from zaccounts.dimensions_vatstatus where opco = ? and code like 'T24V%'"))
        Assert.Equal({"T24 1 Entered", "T24 2 Picked"}, Rows("select origin, primary_code, user_text from zaccounts.dimensions_sys_lookup_text where opco = ? and origin = 'T24' order by primary_code"))
    End Sub

    <Fact>
    Public Sub BillsOfMaterialsAndAccountPrices_TakeTheRangeFromTheSettingsAndDropRemovedRows()
        ' T24KZZ sorts after T24KP, so its assembly falls outside the range and should not be
        ' imported.
        _manager.ExecuteNonQuery("insert into dbo.stk_assembly (ass_parent_code, ass_component_code, ass_qty) values ('T24KKIT', 'T24KA', 2), ('T24KKIT', 'T24KB', 1), ('T24KZZ', 'T24KA', 9)")
        ' T24KZ9 is outside the range, and T24KC1's price of 4.125 should come back in hundredths,
        ' rounded to 413.
        _manager.ExecuteNonQuery("insert into dbo.prc_acc_specific (pas_account, pas_stock_code, pas_price) values ('T24KC1', 'T24KA', 4.125), ('T24KZ9', 'T24KA', 1)")
        ' The target's T24KA quantity 1 is stale, and T24KC has no source component, so that row
        ' should be dropped.
        _manager.ExecuteNonQuery("insert into dba.bom (opco, customsort, parentref, componentref, quantity) values (?, 'T24KKIT|T24KA', 'T24KKIT', 'T24KA', 1), (?, 'T24KKIT|T24KC', 'T24KKIT', 'T24KC', 1)", Opco, Opco)
        ' This T24KB price has no source row and should disappear after the run.
        _manager.ExecuteNonQuery("insert into dba.pricelist (opco_code, pricelisttype, sledgerid, pricelistcode, prodref, currencycode, sellingprice) values (?, 'S', 'T24KC1', '*', 'T24KB', '*', 5)", Opco)
        For Each item As AccessDimensions.AccessImportItem In {New AccessDimensions.StockAssembliesImportItem(_app, ConnectionModule.Invoicing), New AccessDimensions.SalesLedgerSpecificImportItem(_app, ConnectionModule.Invoicing)}
            Using item
                item.OperatingCompany = Opco
                item.Initialise()
                ' The settings screen's range: codes from T24KA to T24KP.
                Dim settings = DirectCast(item.GetIntegrationItemSettings(), WeldaVan.Import.FromToImportItemSettings)
                settings.From = "T24KA"
                settings.To = "T24KP"
                settings.RangeType = WeldaVan.Import.RangeType.UseRange
                Dim errors As List(Of String) = RunScheduled(item)
                Assert.True(errors.Count = 0, item.GetTitle() & ": " & String.Join(vbLf, errors))
            End Using
        Next
        ' customsort joins parent and component with "|", and ordering on it puts T24KA before
        ' T24KB; T24KB is added and T24KA's quantity becomes 2.
        Assert.Equal({"T24KKIT T24KA 2.0000", "T24KKIT T24KB 1.0000"}, Rows("select parentref, componentref, quantity from dba.bom where opco = ? order by customsort"))
        ' Only T24KC1's price on T24KA is left, with type S and "*" as the price list code and the
        ' currency.
        Assert.Equal({"S T24KC1 * T24KA * 413"}, Rows("select pricelisttype, sledgerid, pricelistcode, prodref, currencycode, sellingprice from dba.pricelist where opco_code = ?"))
    End Sub
End Class
