' Tests the DataWindow wrapper against dba.system_dbsystem. Each instance draws a prefix, inserts
' rows with codes prefix_a, prefix_b and so on, and retrieves with the LIKE argument prefix%, so a
' test sees only its own rows. Dispose deletes every code that begins with the prefix and then
' disposes the App. Most tests build a DataStore from SystemsSyntax and two build a DataStoreLite
' from SystemsLiteDefinition. WithControl shows a store's rows in a DataWindowControl on an STA
' thread, to test how the grid displays and edits them.
Imports System.Threading
Imports System.Windows.Forms
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports Xunit

''' <summary>
''' The DataWindow wrapper (WeldaVan.DataWindow.DataStore, DataStoreFactory, DataStoreLite) on the DataWindow
''' stand-in, against the CRM database (database/setup): retrieve, edit and save rows of dba.system_dbsystem.
''' </summary>
Public Class DataStoreTests
    Implements IDisposable

    ''' <summary>The systems table as a painted DataWindow: PBSELECT with a LIKE argument, updatable, key systemcode.</summary>
    Private Const SystemsSyntax As String =
        "release 12;" & vbCrLf &
        "datawindow(units=0 processing=1 )" & vbCrLf &
        "header(height=80 )" & vbCrLf &
        "detail(height=84 )" & vbCrLf &
        "table(column=(type=char(30) update=yes updatewhereclause=yes key=yes name=systemcode dbname=""system_dbsystem.systemcode"" )" & vbCrLf &
        " column=(type=char(128) update=yes updatewhereclause=yes name=description dbname=""system_dbsystem.description"" )" & vbCrLf &
        " retrieve=""PBSELECT( VERSION(400) TABLE(NAME=~""dba.system_dbsystem~"" ) COLUMN(NAME=~""dba.system_dbsystem.systemcode~"") COLUMN(NAME=~""dba.system_dbsystem.description~"")" &
        " WHERE( EXP1 =~""dba.system_dbsystem.systemcode~"" OP =~""like~"" EXP2 =~"":as_prefix~"" ) ORDER(NAME=~""dba.system_dbsystem.systemcode~"" ASC=yes)) ARG(NAME = ~""as_prefix~"" TYPE = string)""" &
        " update=""dba.system_dbsystem"" updatewhere=0 updatekeyinplace=no arguments=((""as_prefix"", string)) )" & vbCrLf &
        "text(band=header text=""Code"" name=systemcode_t x=""9"" )" & vbCrLf &
        "text(band=header text=""Description"" name=description_t x=""400"" )" & vbCrLf &
        "column(band=detail id=1 x=""9"" width=""380"" name=systemcode edit.limit=30 )" & vbCrLf &
        "column(band=detail id=2 x=""400"" width=""900"" name=description edit.limit=128 )" & vbCrLf

    ''' <summary>The systems table as a DataStoreLite definition: key systemcode, both columns updateable.</summary>
    Private Const SystemsLiteDefinition As String =
        "<?xml version=""1.0""?><report><retrieve><select>SELECT systemcode, description FROM dba.system_dbsystem WHERE systemcode LIKE :as_prefix</select>" &
        "<arguments><argument name=""as_prefix"" type=""string"" /></arguments></retrieve><updates><update tablename=""dba.system_dbsystem"">" &
        "<field columnname=""systemcode"" pk=""true"" updateable=""true"" /><field columnname=""description"" updateable=""true"" /></update></updates></report>"

    Private ReadOnly _app As App
    Private ReadOnly _manager As ConnectionManager
    ''' <summary>
    ''' The prefix is "dw" plus 8 hex digits, 10 characters, so codes such as prefix_a stay well
    ''' within the char(30) systemcode column.
    ''' </summary>
    Private ReadOnly _prefix As String = "dw" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        _app = TestApp.Create()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
    End Sub

    ''' <summary>
    ''' xUnit creates a new instance for each test and disposes it afterwards, so this cleanup runs
    ''' after every test, including tests that fail part way.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.system_dbsystem where systemcode like ?", _prefix & "%")
        _app.Dispose()
    End Sub

    ''' <summary>
    ''' Rows are written directly through the manager rather than through a DataStore, so they
    ''' already exist before the store under test retrieves.
    ''' </summary>
    Private Sub AddSystem(code As String, description As String)
        _manager.ExecuteNonQuery("insert into dba.system_dbsystem (systemcode, description) values (?, ?)", code, description)
    End Sub

    ''' <summary>
    ''' Each call returns a new store created from SystemsSyntax; the caller owns it and disposes
    ''' it.
    ''' </summary>
    Private Function NewSystemsStore() As WeldaVan.DataWindow.DataStore
        Dim ds As New WeldaVan.DataWindow.DataStore(_app)
        ds.Create(SystemsSyntax)
        Return ds
    End Function

    <Fact>
    Public Sub Save_InsertsUpdatesAndDeletesTheEditedRows()
        AddSystem(_prefix & "_a", "first")
        Using ds = NewSystemsStore()
            ' The argument fills :as_prefix, and prefix% matches only this instance's single row.
            Assert.Equal(1, ds.Retrieve(_prefix & "%"))
            Assert.Equal("first", ds.GetItem(1, "description"))

            ds.SetItem(1, "description", "first, edited")
            Dim row As Integer = ds.InsertRow()
            ds.SetItem(row, "systemcode", _prefix & "_b")
            ds.SetItem(row, "description", "second")
            ' This one Save writes both the update of prefix_a and the insert of prefix_b.
            ds.Save()
        End Using
        Assert.Equal("first, edited", _manager.ExecuteScalar("select description from dba.system_dbsystem where systemcode = ?", _prefix & "_a"))
        Assert.Equal("second", _manager.ExecuteScalar("select description from dba.system_dbsystem where systemcode = ?", _prefix & "_b"))

        Using ds = NewSystemsStore()
            Assert.Equal(2, ds.Retrieve(_prefix & "%"))
            ' DeleteRow returns 1 on success, and the deleted row then counts as the single
            ' pending change.
            Assert.Equal(1, ds.DeleteRow(1))
            Assert.Equal(1, ds.GetNumOfChanges())
            ds.Save()
            ' Once Save has succeeded, the store no longer holds any pending change.
            Assert.False(ds.HasChanged)
        End Using
        ' Only the deleted row prefix_a is gone; prefix_b, inserted by the first Save, remains.
        Assert.Equal(0, CInt(_manager.ExecuteScalar("select count(*) from dba.system_dbsystem where systemcode = ?", _prefix & "_a")))
        Assert.Equal(1, CInt(_manager.ExecuteScalar("select count(*) from dba.system_dbsystem where systemcode = ?", _prefix & "_b")))
    End Sub

    <Fact>
    Public Sub Save_DuplicateKey_RaisesDbErrorAndRollsBack()
        AddSystem(_prefix & "_a", "first")
        Using ds = NewSystemsStore()
            ds.Retrieve(_prefix & "%")
            ds.SetItem(1, "description", "changed before the failing insert")
            Dim row As Integer = ds.InsertRow()
            ' The new row repeats row 1's key, so the update of row 1 succeeds and the insert
            ' after it fails within the same Save.
            ds.SetItem(row, "systemcode", _prefix & "_a")

            ' The exception carries the database's error code and the number of the row whose
            ' statement failed; row 2 is the inserted row.
            Dim ex = Assert.Throws(Of Sybase.DataWindow.DbErrorException)(Sub() ds.Save())
            Assert.Equal(-193, ex.SqlDbCode)
            Assert.Equal(2, ex.RowNumber)
        End Using
        ' The update before the failing insert was rolled back, and the pool still works.
        Assert.Equal("first", _manager.ExecuteScalar("select description from dba.system_dbsystem where systemcode = ?", _prefix & "_a"))
        ' A count of 1 shows that the duplicate was never committed and that the store can still
        ' retrieve after the failure.
        Using ds = NewSystemsStore()
            Assert.Equal(1, ds.Retrieve(_prefix & "%"))
        End Using
    End Sub

    <Fact>
    Public Sub AddSelectCriteria_NarrowsTheRetrieve()
        AddSystem(_prefix & "_a", "alpha")
        AddSystem(_prefix & "_b", "beta")
        Using ds = NewSystemsStore()
            ' The extra condition is applied together with the LIKE argument, so of prefix_a and
            ' prefix_b only the beta row is retrieved.
            ds.AddSelectCriteria("dba.system_dbsystem.description = 'beta'")
            Assert.Equal(1, ds.Retrieve(_prefix & "%"))
            Assert.Equal(_prefix & "_b", ds.GetItem(1, "systemcode"))

            ' Resetting restores the select the store was created with, so both rows come back.
            ds.ResetOriginalSqlSelectCriteria()
            Assert.Equal(2, ds.Retrieve(_prefix & "%"))
        End Using
    End Sub

    <Fact>
    Public Sub AddSelectCriteria_NarrowsEveryTermOfAnOrInTheSelect()
        AddSystem(_prefix & "_a", "alpha")
        AddSystem(_prefix & "_b", "beta")
        Using ds = NewSystemsStore()
            ' This select has two OR terms: code equals the argument, or code equals prefix_b.
            ' Without the criterion, both rows would match; with description = 'alpha' applied to
            ' each term, prefix_b drops out and only prefix_a remains.
            ds.SetSqlSelect("SELECT systemcode, description FROM dba.system_dbsystem WHERE systemcode = :as_prefix OR systemcode = '" & _prefix & "_b' ORDER BY systemcode")
            ds.AddSelectCriteria("description = 'alpha'")
            Assert.Equal(1, ds.Retrieve(_prefix & "_a"))
        End Using
    End Sub

    <Fact>
    Public Sub FilterFindAndSort_WorkOnTheRetrievedRows()
        AddSystem(_prefix & "_a", "Beta")
        AddSystem(_prefix & "_b", "alpha")
        ' A null description checks how filter, find and sort deal with missing values.
        AddSystem(_prefix & "_c", Nothing)
        Using ds = NewSystemsStore()
            Assert.Equal(3, ds.Retrieve(_prefix & "%"))

            ' FindRow searches rows 1 to RowCount and returns the first match. The rows follow the
            ' ORDER BY on systemcode, so alpha (prefix_b) is row 2; when no row matches, the
            ' result is 0.
            Assert.Equal(2, ds.FindRow("lower(description) = 'alpha'", 1, ds.RowCount))
            Assert.Equal(0, ds.FindRow("description = 'gamma'", 1, ds.RowCount))

            ' The isnull guard leaves out the null row, and lower(...) like 'b%' keeps only
            ' "Beta", so one row remains.
            ds.SetFilter("not isnull(description) and lower(description) like 'b%'")
            ds.Filter()
            Assert.Equal(1, ds.RowCount)

            ' An empty filter brings all three rows back, which is why row 3 can be read below.
            ds.SetFilter("")
            ds.Filter()
            Assert.Equal(1, ds.AddSort("description", SortDirection.Descending))
            Assert.Equal(1, ds.ApplySort())
            ' "Beta" sorts ahead of "alpha" in descending order, so the comparison is not by
            ' character code, where 'B' would come before 'a'.
            Assert.Equal("Beta", ds.GetItem(1, "description"))
            ' The null description sorts last, and GetItem returns it as an empty string.
            Assert.Equal("", ds.GetItem(3, "description"))
        End Using
    End Sub

    <Fact>
    Public Sub SetSortString_ReadsALowerCaseDirection()
        AddSystem(_prefix & "_a", "alpha")
        AddSystem(_prefix & "_b", "beta")
        Using ds = NewSystemsStore()
            Assert.Equal(2, ds.Retrieve(_prefix & "%"))
            ' A lower-case "d" counts as descending, and the sort takes effect at once, so
            ' prefix_b moves to row 1.
            ds.SetSortString("systemcode d")
            Assert.Equal(_prefix & "_b", ds.GetItem(1, "systemcode"))
        End Using
    End Sub

    <Fact>
    Public Sub GenerateDataStoreBySql_TakesItsColumnsFromTheResultSet()
        AddSystem(_prefix & "_a", "alpha")
        Dim factory As New DataStoreFactory(_app)
        ' The result set comes from a select with quoted identifiers and a join with sys.dummy;
        ' the store's columns are built from what the select returns.
        Using ds = factory.GenerateDataStoreBySql("SELECT ""system_dbsystem"".""systemcode"", ""system_dbsystem"".""description"" FROM sys.dummy, dba.system_dbsystem WHERE systemcode = '" & _prefix & "_a'")
            ' Columns are named table_column; Describe given two terms returns their answers
            ' joined by a line feed.
            Assert.Equal("system_dbsystem_systemcode" & vbLf & "system_dbsystem_description", ds.Describe("#1.Name #2.Name"))
            ' dbName keeps the table.column form of the source column.
            Assert.Equal("system_dbsystem.description", ds.Describe("system_dbsystem_description.dbName"))
            ' The generated select has no arguments, so Retrieve takes none.
            Assert.Equal(1, ds.Retrieve())
            Assert.Equal("alpha", ds.GetItem(1, "system_dbsystem_description"))
        End Using
    End Sub

    <Fact>
    Public Sub DataStoreLite_InitialisedFromADataWindow_RunsItsSelect()
        ' d_system_performislivequery comes from dba.system_reportdefs; its retrieve is a PBSELECT.
        Using lite As New DataStoreLite(_app)
            ' The name is looked up in the database's report definitions; the query returns one
            ' row whose dummy_col is 0, which GetItem gives as "0".
            lite.InitialiseUsingDataStore("d_system_performislivequery", "", _app)
            Assert.Equal(1, lite.Retrieve())
            Assert.Equal("0", lite.GetItem(1, "dummy_col"))
        End Using
    End Sub

    <Fact>
    Public Sub DataStoreLite_Save_UpdatesAnEditedKeyAndSkipsARowInsertedThenDeleted()
        AddSystem(_prefix & "_a", "alpha")
        Using lite As New DataStoreLite(_app)
            ' The XML definition is given directly; its :as_prefix argument binds the same way as
            ' in the DataWindow syntax.
            lite.Initialise("systems", SystemsLiteDefinition, _app)
            Assert.Equal(1, lite.Retrieve(_prefix & "%"))
            ' Changing the key column means Save must find the row by its old key, prefix_a, so
            ' afterwards prefix_a is gone and prefix_k holds alpha.
            lite.SetItem(1, "systemcode", _prefix & "_k")
            ' A row that is inserted and then deleted before Save is never written to the
            ' database.
            lite.DeleteRow(lite.InsertRow())
            lite.Save()
        End Using
        Assert.Equal("alpha", _manager.ExecuteScalar("select description from dba.system_dbsystem where systemcode = ?", _prefix & "_k"))
        Assert.Equal(0, CInt(_manager.ExecuteScalar("select count(*) from dba.system_dbsystem where systemcode = ?", _prefix & "_a")))
    End Sub

    <Fact>
    Public Sub DataStoreLite_EditsThroughAFilter_StayOnceTheFilterIsCleared()
        AddSystem(_prefix & "_a", "alpha")
        AddSystem(_prefix & "_b", "beta")
        Using lite As New DataStoreLite(_app)
            lite.Initialise("systems", SystemsLiteDefinition, _app)
            lite.Retrieve(_prefix & "%")
            ' With the filter set, only the beta row is visible, so it becomes row 1 for the edit
            ' below.
            lite.SetFilter("description = 'beta'")
            lite.SetItem(1, "description", "beta, edited")
            ' The new row is added while the filter is set; once the filter is cleared, the new
            ' row, the edited row and the filtered-out alpha row give 3 rows.
            Dim row As Integer = lite.InsertRow()
            lite.SetItem(row, "systemcode", _prefix & "_c")
            lite.ClearFilter()
            Assert.Equal(3, lite.RowCount())
            ' Row numbers change when the filter is cleared, so the edited row is found by its
            ' value rather than by its former number.
            Assert.Equal(_prefix & "_b", lite.GetItem(lite.FindRow("description = 'beta, edited'", 1, 3), "systemcode"))
            lite.Save()
        End Using
        Assert.Equal("beta, edited", _manager.ExecuteScalar("select description from dba.system_dbsystem where systemcode = ?", _prefix & "_b"))
        Assert.Equal(1, CInt(_manager.ExecuteScalar("select count(*) from dba.system_dbsystem where systemcode = ?", _prefix & "_c")))
    End Sub

    <Fact>
    Public Sub RetrieveDropDown_FillsTheChildFromItsDefinitionInReportDefs()
        Using ds = NewSystemsStore()
            ' A drop-down on the code column whose DataWindow (d_system_performislivequery) only the database holds.
            ds.Modify("systemcode.dddw.name=d_system_performislivequery systemcode.dddw.datacolumn=dummy_col systemcode.dddw.displaycolumn=dummy_col")
            ' Loads the child's rows from its definition; GetChild then returns that filled child.
            ds.RetrieveDropDown("systemcode")
            Dim child As Sybase.DataWindow.DataWindowChild = ds.GetChild("systemcode")
            Assert.Equal(1, child.RowCount)
            ' The child holds the query's single row with dummy_col 0.
            Assert.Equal(0, CInt(child.GetItemDecimal(1, "dummy_col")))
        End Using
    End Sub

    <Fact>
    Public Sub ColumnEnabled_LeavesAnEnabledColumnEditableAndProtectsADisabledOne()
        Using ds = NewSystemsStore()
            ' The column object's Enabled maps onto two properties, Protect and Edit.DisplayOnly,
            ' which are read back through Describe: enabled gives "0" and "no", disabled gives "1"
            ' and "yes".
            Dim column = ds.GetControlObject(Of DWColumnEdit)("description")
            column.Enabled = True
            Assert.Equal({"0", "no"}, {ds.Describe("description.Protect"), ds.Describe("description.Edit.DisplayOnly")})
            Assert.True(column.Enabled)
            column.Enabled = False
            Assert.Equal({"1", "yes"}, {ds.Describe("description.Protect"), ds.Describe("description.Edit.DisplayOnly")})
            Assert.False(column.Enabled)
        End Using
    End Sub

    ''' <summary>Runs the body on an STA thread with the DataWindowControl on a shown form (Xvfb), the DataStore's rows shared into it.</summary>
    Private Sub WithControl(ds As WeldaVan.DataWindow.DataStore, body As Action(Of Sybase.DataWindow.DataWindowControl, DataGridView))
        ' An exception on the UI thread is stored here and rethrown on the test thread after Join,
        ' so the test fails instead of the error being lost on the other thread.
        Dim failure As Exception = Nothing
        Dim ui As New Thread(
            Sub()
                Try
                    Using form As New Form(), control As New Sybase.DataWindow.DataWindowControl()
                        control.Dock = DockStyle.Fill
                        form.Controls.Add(control)
                        ' The control is built from the store's own syntax so that its columns
                        ' match; ShareData then lets it show and edit the store's rows, and edits
                        ' made in the grid show up as changes in the store.
                        control.Create(ds.Syntax)
                        ds.ShareData(control)
                        form.Show()
                        ' DoEvents handles the form's pending messages, so the grid has its
                        ' columns and rows before body reads them.
                        Application.DoEvents()
                        ' The control holds exactly one DataGridView, and body gets it for direct
                        ' access to cells and editing.
                        body(control, control.Controls.OfType(Of DataGridView)().Single())
                        form.Close()
                    End Using
                Catch ex As Exception
                    failure = ex
                End Try
            End Sub)
        ' Windows Forms controls need a single-threaded apartment; Join waits until body has
        ' finished, before the caller goes on to save or dispose the store.
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ui.Join()
        If failure IsNot Nothing Then Throw New Exception("UI thread failed", failure)
    End Sub

    <Fact>
    Public Sub DataWindowControl_ShowsTheRowsOfTheDataStore()
        AddSystem(_prefix & "_a", "alpha")
        AddSystem(_prefix & "_b", "beta")
        Dim shown As New List(Of String)
        Using ds = NewSystemsStore()
            ds.Retrieve(_prefix & "%")
            WithControl(ds,
                Sub(control, grid)
                    ' Column 1 shows the header text "Description" from the syntax's header band.
                    shown.Add(grid.Columns(1).HeaderText)
                    For Each gridRow As DataGridViewRow In grid.Rows
                        shown.Add(CStr(gridRow.Cells(0).FormattedValue) & "=" & CStr(gridRow.Cells(1).FormattedValue))
                    Next
                End Sub)
        End Using
        ' The grid rows follow the select's ORDER BY on systemcode.
        Assert.Equal({"Description", _prefix & "_a=alpha", _prefix & "_b=beta"}, shown)
    End Sub

    <Fact>
    Public Sub DataWindowControl_EditInTheGrid_IsSavedAndARejectedEditIsNot()
        AddSystem(_prefix & "_a", "alpha")
        AddSystem(_prefix & "_b", "beta")
        Using ds = NewSystemsStore()
            ds.Retrieve(_prefix & "%")
            WithControl(ds,
                Sub(control, grid)
                    AddHandler control.ItemChanged,
                        Sub(sender, e)
                            ' The handler rejects empty input, so the blank typed into row 0 later
                            ' is refused.
                            If e.Data = "" Then e.Action = Sybase.DataWindow.ItemChangedAction.RejectChange
                        End Sub
                    ' Row 1 is prefix_b because of the code order; cell 1 is the description.
                    grid.CurrentCell = grid.Rows(1).Cells(1)
                    grid.BeginEdit(False)
                    grid.EditingControl.Text = "beta, typed"
                    ' AcceptText passes the editor's text to the DataWindow, which raises
                    ' ItemChanged before keeping the value.
                    control.AcceptText()
                    grid.CurrentCell = grid.Rows(0).Cells(1)
                    grid.BeginEdit(False)
                    grid.EditingControl.Text = ""
                    control.AcceptText()
                End Sub)
            ' Only the accepted edit counts as a change; the rejected blank left row 0 as it was.
            Assert.Equal(1, ds.GetNumOfChanges())
            ds.Save()
        End Using
        Assert.Equal("beta, typed", _manager.ExecuteScalar("select description from dba.system_dbsystem where systemcode = ?", _prefix & "_b"))
        ' The rejected edit was never saved, so prefix_a keeps alpha.
        Assert.Equal("alpha", _manager.ExecuteScalar("select description from dba.system_dbsystem where systemcode = ?", _prefix & "_a"))
    End Sub
End Class
