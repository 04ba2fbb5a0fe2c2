' Tests the warehouse and stock level import items for company T24V, set through the option "use
' sub-analysis as warehouse in access". The warehouse test sets the option to 1 and checks that
' warehouses follow Access's stock sub-analyses, with MAIN made obsolete. The stock test sets it
' to 2 and checks that stock levels come from the stock held per sub-analysis. Each test sets the
' option, seeds Access and CRM rows, runs one import item through RunScheduled and compares the
' resulting rows as text.
Imports WeldaVan.Database

''' <summary>
''' 024's warehouses and stock levels when the company's option "use sub-analysis as warehouse in access" is 1 or 2:
''' Access's stock sub-analyses (dbo.stk_sub_analysis, dbo.stk_sub_stock) are the warehouses, not the one MAIN.
''' </summary>
Public Class SubAnalysisWarehouseTests
    Implements IDisposable

    Private Const Opco As String = "T24V"
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Clears rows left by an earlier run before a test seeds its own.
        Cleanup()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        ' The option row is deleted so that each test sets its own value.
        _manager.ExecuteNonQuery("delete from dba.options_homecurrency where option = 'use sub-analysis as warehouse in access' and opco_code = ?", Opco)
        _manager.ExecuteNonQuery("delete from dbo.stk_sub_analysis where sa_code like 'T24V%'")
        _manager.ExecuteNonQuery("delete from dbo.stk_sub_stock where ss_stkcode like 'T24V%'")
        _manager.ExecuteNonQuery("delete from dba.warehouse where opco = ?", Opco)
        _manager.ExecuteNonQuery("delete from dba.stockbywarehouse where opco = ?", Opco)
    End Sub

    ''' <summary>
    ''' Joins each row's columns with spaces using their default ToString; the SQL must have exactly
    ''' one placeholder, which is bound to Opco.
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
    Public Sub Warehouses_AreTheSubAnalysesAndMainBecomesObsolete()
        _manager.ExecuteNonQuery("insert into dba.options_homecurrency (option, opco_code, value) values ('use sub-analysis as warehouse in access', ?, '1')", Opco)
        ' sa_do_not_use 1 on South is expected to become obsolete 1 on its warehouse.
        _manager.ExecuteNonQuery("insert into dbo.stk_sub_analysis (sa_code, sa_description, sa_do_not_use) values ('T24VN', 'North', 0), ('T24VS', 'South', 1)")
        ' MAIN exists as an active warehouse, and T24VN exists under the old name Old.
        _manager.ExecuteNonQuery("insert into dba.warehouse (opco, warehousecode, warehousename, obsolete) values (?, 'MAIN', 'Main Warehouse', 0), (?, 'T24VN', 'Old', 0)", Opco, Opco)
        Using item As New AccessDimensions.WarehousesImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' MAIN stays but becomes obsolete, T24VN takes the name North, and T24VS is added as
        ' obsolete.
        Assert.Equal({"MAIN Main Warehouse 1", "T24VN North 0", "T24VS South 1"}, Rows("select warehousecode, warehousename, obsolete from dba.warehouse where opco = ? order by warehousecode"))
    End Sub

    <Fact>
    Public Sub StockLevels_AreTheStockOfEachSubAnalysis()
        _manager.ExecuteNonQuery("insert into dba.options_homecurrency (option, opco_code, value) values ('use sub-analysis as warehouse in access', ?, '2')", Opco)
        ' Physical and allocated stock per sub-analysis, expected to become physicalstock and
        ' salesorders.
        _manager.ExecuteNonQuery("insert into dbo.stk_sub_stock (ss_stkcode, ss_sub_analysis, ss_physical, ss_allocated) values ('T24V1', 'T24VN', 7, 2), ('T24V1', 'T24VS', 3, 0)")
        ' The existing row of 1 and 1 for T24VN is expected to be overwritten with 7 and 2.
        _manager.ExecuteNonQuery("insert into dba.stockbywarehouse (opco, stockref, warehousecode, physicalstock, salesorders, cataloguecode) values (?, 'T24V1', 'T24VN', 1, 1, 'SYSTEM')", Opco)
        Using item As New AccessDimensions.StockLevelsImportItem(_app, ConnectionModule.CRM) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunScheduled(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' Both sub-analyses give a row: T24VN with 7 and 2, and T24VS with 3 and 0. The ::text
        ' casts show four decimals.
        Assert.Equal({"T24V1 T24VN 7.0000 2.0000", "T24V1 T24VS 3.0000 0.0000"}, Rows("select stockref, warehousecode, physicalstock::text, salesorders::text from dba.stockbywarehouse where opco = ? order by warehousecode"))
    End Sub
End Class
