' Tests that ten special pricing import items each copy one Access table from dbo into the
' company's dba.dimensions_ table of the same name. The table names are listed once and drive both
' Cleanup and the test, which builds each SQL statement by concatenation. For every table, the
' test puts two Access rows and one CRM row that Access does not have. It then runs the matching
' item and expects exactly the two Access rows in the CRM copy.
Imports WeldaVan.Database

''' <summary>
''' 024's special pricing: the ten Access special pricing tables (price lists, their customers and settings, the
''' advanced price matrix with its details, sub-analysis and WOD records, the stock matrix, the second stock table)
''' copied into the CRM's dimensions_* tables of the company.
''' </summary>
Public Class SpecialPricingTests
    Implements IDisposable

    Private Const Opco As String = "T24S"
    ''' <summary>
    ''' The list order matches the order of the import items in the test, and each name must exist
    ''' both as dbo.&lt;name&gt; and as dba.dimensions_&lt;name&gt;.
    ''' </summary>
    Private Shared ReadOnly Tables As String() = {"stk_price_list_cust", "stk_price_list_settings", "stk_price_lists", "stk_price_matrix_adv", "stk_price_matrix_det",
                                                  "stk_price_matrix_subana", "stk_price_matrix_wod", "stk_price_matrix_wod_det", "stk_matrix", "stk_stock_2"}
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' The company's CRM module (name '') is on the Access Dimensions data system.
        PushTests.EnsureAccessConnection(_app)
        ' This company's module '' is added next to the shared registration for the other modules.
        _manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('', ?, 'T24DIM') on conflict do nothing", Opco)
        Cleanup()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cleanup()
    End Sub

    Private Sub Cleanup()
        For Each table As String In Tables
            ' The Access side is cleaned by the T24S code prefix and the CRM side by company, for
            ' each table.
            _manager.ExecuteNonQuery("delete from dbo." & table & " where code like 'T24S%'")
            _manager.ExecuteNonQuery("delete from dba.dimensions_" & table & " where opco = ?", Opco)
        Next
    End Sub

    <Fact>
    Public Sub SpecialPricing_CopiesEachTableIntoTheCompanysCopyAndDropsRemovedRows()
        For Each table As String In Tables
            ' The first row's description is the table's own name, so each table's expected rows
            ' can be told apart.
            _manager.ExecuteNonQuery("insert into dbo." & table & " (code, line, description, value) values ('T24S1', 0, ?, 1.5), ('T24S1', 1, 'Second', 2)", table)
            ' A CRM row for code T24S9, which Access does not have. Its customsort is the
            ' space-padded code, a bar and the ten-digit line number.
            _manager.ExecuteNonQuery("insert into dba.dimensions_" & table & " (opco, customsort, code, line, description, value) values (?, 'T24S9                         |0000000000', 'T24S9', 0, 'Gone', 9)", Opco)
        Next
        For Each item As AccessDimensions.AccessImportItem In {New AccessDimensions.PriceListCustImportItem(_app, ConnectionModule.CRM), New AccessDimensions.PriceListSettingsImportItem(_app, ConnectionModule.CRM),
                                                             New AccessDimensions.PriceListsImportItem(_app, ConnectionModule.CRM), New AccessDimensions.PriceMatrixAdvImportItem(_app, ConnectionModule.CRM),
                                                             New AccessDimensions.PriceMatrixDetImportItem(_app, ConnectionModule.CRM), New AccessDimensions.PriceMatrixSubAnaImportItem(_app, ConnectionModule.CRM),
                                                             New AccessDimensions.PriceMatrixWodImportItem(_app, ConnectionModule.CRM), New AccessDimensions.PriceMatrixWodDetImportItem(_app, ConnectionModule.CRM),
                                                             New AccessDimensions.MatrixImportItem(_app, ConnectionModule.CRM), New AccessDimensions.StkStock2ImportItem(_app, ConnectionModule.CRM)}
            Using item
                item.OperatingCompany = Opco
                ' Each item must finish with no errors; its title identifies it in the failure
                ' message.
                Dim errors As List(Of String) = RunScheduled(item)
                Assert.True(errors.Count = 0, item.GetTitle() & ": " & String.Join(vbLf, errors))
            End Using
        Next
        For Each table As String In Tables
            Dim rows As New List(Of String)
            Using reader = _manager.ExecuteReader("select code, line, description, value::text from dba.dimensions_" & table & " where opco = ? order by customsort", Opco)
                While reader.Read()
                    rows.Add(String.Join(" ", Enumerable.Range(0, 4).Select(Function(i) reader.GetValue(i).ToString())))
                End While
            End Using
            Assert.Equal({"T24S1 0 " & table & " 1.5000", "T24S1 1 Second 2.0000"}, rows)
        Next
    End Sub
End Class
