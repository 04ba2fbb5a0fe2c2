' Lets the user choose which report columns are shown and in what order by moving items between an
' available list and a visible list, using buttons or drag and drop. SetDataWindow must run before
' the form loads, because Load reads the live data window and report name to fill both lists. OK
' applies the visible list to the data window with hide/show Modify calls and saves the layout
' through DwGridStyleService, while Restore Original clears the saved layout and copies visibility
' back from the cached report. Closing saves the always-popup checkbox only in advanced-search
' mode. The file also reads table and column details from the database for the report's SQL.
Option Explicit On

Imports WeldaVan.UI.Forms
Imports WeldaVan.DataWindow
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.Configuration
Imports WeldaVan.UI.DataWindow.Styles
Imports System.ComponentModel

Namespace DataWindow
Public Class ChooseMoveColumns
    Inherits BaseForm

    ''' <summary>
    ''' List box entry for one column; the ListBox shows it through ToString, so DisplayName is the
    ''' text the user sees and ColumnName is what gets passed to Modify.
    ''' </summary>
    Private Class DisplayColumnItem

        Public DisplayName As String
        Public ColumnName As String
        Public Column As DbColumn

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    ''' <summary>
    ''' Groups the columns found in the report's SQL under one owner and table; ToString gives the
    ''' dictionary key, for example owner "dbo" and table "orders" give "dbo.orders".
    ''' </summary>
    Private Class DbTable

        Property Owner As String
        Property TableName As String
        Property Columns As Dictionary(Of String, DbColumn)

        Public Sub New()
            MyBase.New()

            ' Created here so callers can add columns without a null check.
            Me.Columns = New Dictionary(Of String, DbColumn)
        End Sub

        Public Overrides Function ToString() As String
            Return Me.Owner & "." & Me.TableName
        End Function
    End Class

    ''' <summary>
    ''' ToString calls Table.ToString, so Table must be assigned first; for example "dbo.orders"
    ''' plus "id" gives "dbo.orders.id".
    ''' </summary>
    Private Class DbColumn
        Property Table As DbTable
        Property ColumnName As String
        Property DataType As Type
        Property Width As Integer
        Property Ordinal As Integer

        Public Overrides Function ToString() As String
            Return Me.Table.ToString & "." & Me.ColumnName
        End Function
    End Class

    ''' <summary>
    ''' These three are set by SetDataWindow. They load the report definition from the library list
    ''' and key the saved layout by report name and context.
    ''' </summary>
    Private _dwName As String
    Private _libraryList As String
    Private _context As String
    ''' <summary>
    ''' The list box where the current drag started; DragDrop removes the dropped item from it.
    ''' </summary>
    Private _fromListBox As ListBox
    Private _dw As IDataWindow
    ''' <summary>
    ''' Created on first use by GetOriginalReport and reused for the rest of the form's life.
    ''' </summary>
    Private _originalDw As DataStore
    ''' <summary>
    ''' Decides whether the always-popup checkbox is shown on Load and saved on Closing.
    ''' </summary>
    Private _isAdvancedSearch As Boolean

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Must run before the form is shown. The query-mode test ignores case and can only set the
    ''' flag, so an earlier SetAdvancedSearch call is never undone here.
    ''' </summary>
    Public Sub SetDataWindow(ao_dataWindow As IDataWindow, ByVal dwName As String, ByVal libraryList As String, ByVal context As String)
        _dw = ao_dataWindow
        _dwName = dwName
        _libraryList = libraryList
        _context = context

        If LCase(_dw.Describe("datawindow.querymode")) = "yes" Then
            _isAdvancedSearch = True
        End If
    End Sub
    Public Sub SetAdvancedSearch()
        _isAdvancedSearch = True
    End Sub
    ''' <summary>
    ''' Applies the visible list to _dw, then saves the design order of the original report and the
    ''' user's chosen order under _dwName and _context.
    ''' </summary>
    Private Sub UpdateDisplayedColumns()
        Dim lo_newVisibleColumns As New List(Of String)
        Dim ls_visibleColumnsString As String = ""

        For Each item As DisplayColumnItem In Me.lstVisibleItems.Items
            lo_newVisibleColumns.Add(item.ColumnName)

            If ls_visibleColumnsString = "" Then
                ls_visibleColumnsString = item.ColumnName
            Else
                ls_visibleColumnsString &= ", " & item.ColumnName
            End If
        Next

        ' Redraw is paused only when _dw is an on-screen control, so the many Modify calls repaint
        ' once.
        If TypeOf (_dw) Is DataWindowControl Then
            DirectCast(_dw, DataWindowControl).SetRedrawOff()
        End If

        ' Every column in the available list is hidden first.
        For Each item In Me.lstAvailableItems.Items
            _dw.Modify(item.ColumnName & ".visible=0")
        Next


        ' Each chosen column is hidden and shown again, including columns that were already
        ' visible, so all of them get the same two Modify calls in list order.
        For Each item In Me.lstVisibleItems.Items
            _dw.Modify(item.ColumnName & ".visible=0")
            _dw.Modify(item.ColumnName & ".visible=1")
        Next

        If TypeOf (_dw) Is DataWindowControl Then
            DirectCast(_dw, DataWindowControl).SetRedrawOn()
        End If

        ' Both maps go from column name to position. For example, original design order a, b, c
        ' gives a=0, b=1, c=2, and a visible list of c, a gives c=0, a=1. Dictionary.Add throws if
        ' a name appears twice.
        Dim loColumnDisplayIndexes As New Dictionary(Of String, Integer)
        Dim loVisibleColumns As New Dictionary(Of String, Integer)
        Dim index As Integer, item2 As DisplayColumnItem

        index = 0
        For Each item2 In Me.GetColumnsInReport(True)
            loColumnDisplayIndexes.Add(item2.ColumnName, index)
            index += 1
        Next

        index = 0
        For Each item2 In Me.lstVisibleItems.Items
            loVisibleColumns.Add(item2.ColumnName, index)
            index += 1
        Next

        DwGridStyleService.SaveVisibleColumns(App.SharedInstance, _dwName, _context, loColumnDisplayIndexes, loVisibleColumns)

    End Sub

    Private Sub cbCancel_Click(sender As System.Object, e As System.EventArgs) Handles cbCancel.Click
        Try

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' An empty visible list shows a message and leaves the dialog open. Otherwise the changes are
    ''' applied before the dialog closes with OK.
    ''' </summary>
    Private Sub cbOK_Click(sender As System.Object, e As System.EventArgs) Handles cbOK.Click
        Try


            If Me.lstVisibleItems.Items.Count = 0 Then
                MsgBox("Please select atleast 1 column to display", MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
                Return
            Else
                UpdateDisplayedColumns()
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the saved layout, loads the report from the cache without forcing a reload, and walks
    ''' its columns from left to right. Only columns whose cached Visible value is not "0" are
    ''' changed in _dw, and that value is copied as it stands.
    ''' </summary>
    Private Sub cbRestoreOriginal_Click(sender As System.Object, e As System.EventArgs) Handles cbRestoreOriginal.Click
        Try
            ''revert to default
            ' Clear all customized column information
            DwGridStyleService.ResetVisibleColumns(App.SharedInstance, _dwName, _context)

            Dim tLoadRptParms As New CacheManager.LoadCachedReportParameters
            With tLoadRptParms
                .ReportName = _dwName
                .Context = _context
            End With
            ' With ForceReload removed, the cache manager may return a copy it already holds.
            tLoadRptParms.RemoveFlag(CacheManager.LoadCachedReportFlags.ForceReload)
            Dim loReportStore As DataStore = App.SharedInstance.GetCacheManager.LoadCachedReport(tLoadRptParms)

            If TypeOf (_dw) Is DataWindowControl Then
                DirectCast(_dw, DataWindowControl).SetRedrawOff()
            End If

            For Each item As KeyValuePair(Of String, BaseDataWindowChild) In loReportStore.GetControlObjects(ControlType.Column).OrderBy(Function(x) x.Value.Location.X)
                Dim oldColumnVisible As String = loReportStore.Describe(item.Key & ".Visible")
                If oldColumnVisible <> "0" Then
                    _dw.Modify(item.Key & ".Visible=0")
                    _dw.Modify(item.Key & ".Visible=" & oldColumnVisible)
                End If
            Next

            If TypeOf (_dw) Is DataWindowControl Then
                DirectCast(_dw, DataWindowControl).SetRedrawOn()
            End If

            ' For a form shown with ShowDialog, setting DialogResult ends the dialog, so no Close
            ' call is needed.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the report's SELECT, puts null in place of each retrieval argument, and runs it with
    ''' KeyInfo so the schema table carries base-table details. Columns are then grouped by owner
    ''' and table.
    ''' </summary>
    Private Function GetTablesInReport() As Dictionary(Of String, DbTable)
        Dim msg As String

        Using loDw As New DataStore(_dwName, _libraryList, App.SharedInstance)

            msg = CType(loDw, Sybase.DataWindow.DataStore).GetSqlSelect

            ' SQL that starts with PBSELECT gets an UpdateData call and is then read again,
            ' whether or not that call throws.
            If msg Like "PBSELECT*" Then
                Try
                    loDw.UpdateData()
                Catch ex As Exception

                End Try
                msg = CType(loDw, Sybase.DataWindow.DataStore).GetSqlSelect
            End If

            Using loDwFactory As New DataStoreFactory(App.SharedInstance)
                Dim arguments = loDwFactory.GetRetrievalArgumentsDefinition(loDw)

                For Each keyValue In arguments
                    ' Each ":name" argument becomes null. The (?!\w) lookahead stops ":id" from
                    ' matching inside ":idx", so "a = :id and b = :idx" becomes "a = null and b =
                    ' :idx". Escape keeps any regex characters in the name literal.
                    msg = System.Text.RegularExpressions.Regex.Replace(msg, System.Text.RegularExpressions.Regex.Escape(":" & keyValue.Key) & "(?!\w)", "null")
                Next
            End Using

            Dim loConn As IDbConnection = App.SharedInstance.GetConnectionFactory.GetConnectionManager.GetConnectionAndSetInUse(False)
            Dim loCmd As IDbCommand = loConn.CreateCommand
            loCmd.CommandText = msg

            Dim loReader As IDataReader = loCmd.ExecuteReader(CommandBehavior.KeyInfo)
            Dim schemaTable As DataTable = loReader.GetSchemaTable
            Dim loHeader As DataRow = schemaTable.Rows(0)
            Dim loColType As DataRow = schemaTable.Rows(1)
            Dim ls_owner As Object, ls_table As Object
            Dim lsTable As DbTable
            Dim tables As New Dictionary(Of String, DbTable)
            Dim loColumn As DbColumn
            ' There is one schema row per result column. Fields 14 and 16 are read as owner and
            ' table, and rows where either is DBNull are skipped. Field 0 gives the column name
            ' and field 5 the data type.
            For p = 0 To schemaTable.Rows.Count - 1
                ls_owner = schemaTable.Rows(p)(14)
                ls_table = schemaTable.Rows(p)(16)

                If IsDBNull(ls_table) OrElse IsDBNull(ls_owner) Then
                    Continue For
                End If
                Console.WriteLine(p & "-" & ls_owner & "." & ls_table & "." & schemaTable.Rows(p)(0))

                Dim column As New DbColumn()
                column.ColumnName = schemaTable.Rows(p)(0)
                column.DataType = schemaTable.Rows(p)(5)
                loColumn = column

                lsTable = New DbTable()
                lsTable.Owner = ls_owner
                lsTable.TableName = ls_table
                ' Tables are deduplicated by their owner.table key. The lookup below builds that
                ' same key, so later columns attach to the first DbTable stored for the table.
                If Not tables.ContainsKey(lsTable.ToString()) Then
                    tables.Add(lsTable.ToString(), lsTable)
                End If

                lsTable = tables(ls_owner & "." & ls_table)
                loColumn.Table = lsTable

                ' If a table has a duplicate column name, the first column found is kept.
                If Not lsTable.Columns.ContainsKey(loColumn.ColumnName) Then
                    lsTable.Columns.Add(loColumn.ColumnName, loColumn)
                Else
                    ' Do nothing
                End If

            Next

            Return tables

        End Using


    End Function
    ''' <summary>
    ''' A fresh DataStore built from the library shows the design-time definition, which Modify
    ''' calls on _dw do not affect.
    ''' </summary>
    Private Function GetOriginalReport() As DataStore
        If _originalDw Is Nothing Then
            _originalDw = New DataStore(_dwName, _libraryList, App.SharedInstance)
        End If

        Return _originalDw
    End Function

    ''' <summary>
    ''' Returns the visible column controls sorted by X position. original selects the design
    ''' definition instead of the live _dw. A column with no text label shows its own name. For
    ''' example, b at X 300 and a at X 100 return a, b.
    ''' </summary>
    Private Function GetColumnsInReport(ByVal original As Boolean) As List(Of DisplayColumnItem)
        Dim loDw As IDataWindow

        If original Then
            loDw = Me.GetOriginalReport()
        Else
            loDw = _dw
        End If

        Dim items As New List(Of DisplayColumnItem), item As DisplayColumnItem
        For Each loColumn As KeyValuePair(Of String, BaseDataWindowChild) In loDw.GetControlObjects(ControlType.Column).Where(Function(x) x.Value.Visible).OrderBy(Function(x) x.Value.Location.X)
            item = New DisplayColumnItem()
            item.ColumnName = loColumn.Key

            If loColumn.Value.GetTextLabel Is Nothing Then
                item.DisplayName = item.ColumnName
            Else
                item.DisplayName = loColumn.Value.GetTextLabel.Text
            End If

            items.Add(item)
        Next

        Return items
    End Function

    ''' <summary>
    ''' Queries columns for each table in key order using the owner and table name. Result fields 0,
    ''' 1 and 3 give the table name, column name and display text, and ColumnName is built as
    ''' "table.column". A table with no rows is skipped; Continue For still runs Finally, so the
    ''' DataTable is disposed.
    ''' </summary>
    Private Function GetAvilableColumn(ByVal tables As Dictionary(Of String, DbTable)) As List(Of DisplayColumnItem)
        Dim items As New List(Of DisplayColumnItem), item As DisplayColumnItem


        For Each table As KeyValuePair(Of String, DbTable) In tables.OrderBy(Function(x) x.Key)
            Dim loDt As New DataTable("columns")
            Dim ls_owner As String = table.Value.Owner
            Dim ls_tableName As String = table.Value.TableName
            Try
                Dim loReader As IDataReader = App.SharedInstance.GetConnectionFactory().GetConnectionManager.ExecuteReader(My.Resources.SQL_GETCOLUMNS_BY_TABLE, ls_owner, ls_tableName)
                loDt.Load(loReader)
                If loDt.Rows.Count < 1 Then
                    Continue For
                End If
                ls_tableName = loDt.Rows(0)(0)
                For a = 0 To loDt.Rows.Count - 1
                    Dim ls_columnName As String = loDt.Rows(a)(1)
                    Dim ls_descriptionn As String = loDt.Rows(a)(3)

                    item = New DisplayColumnItem()
                    item.DisplayName = ls_descriptionn
                    item.ColumnName = ls_tableName & "." & ls_columnName
                    items.Add(item)
                Next

            Finally
                If Not loDt Is Nothing Then
                    loDt.Dispose()
                End If
            End Try
        Next



        Return items
    End Function

    Private Sub ChooseMoveColumns_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Skipped in the designer, since no data window is set there.
            If Not DesignMode Then
                Dim selectedColumnList As New List(Of String)
                Dim originalColumns As New List(Of DisplayColumnItem)

                originalColumns.AddRange(Me.GetColumnsInReport(True))
                Dim currentSelectedColumn As DisplayColumnItem
                ' The visible list mirrors _dw's current visible columns in X order. Each one is
                ' removed by name from the original set; if no match exists, Find returns Nothing
                ' and Remove just returns False.
                For Each column As DisplayColumnItem In GetColumnsInReport(False)
                    currentSelectedColumn = column
                    Me.lstVisibleItems.Items.Add(currentSelectedColumn)
                    originalColumns.Remove(originalColumns.Find(Function(x) x.ColumnName = currentSelectedColumn.ColumnName))
                Next

                Dim itemNotSelected As String
                ' Columns visible in the design definition but hidden now become the available
                ' choices.
                For Each column As DisplayColumnItem In originalColumns
                    itemNotSelected = column.ColumnName & "_t"
                    Me.lstAvailableItems.Items.Add(column)
                Next


                ' The checkbox is shown only in advanced search. When no profile value is stored,
                ' the default "1" leaves it checked.
                If _isAdvancedSearch Then
                    chkAlwaysPopup.Visible = True
                    Dim as_alwaysPopup As String
                    Using loProfile = New AppProfile(App.SharedInstance)
                        as_alwaysPopup = loProfile.GetProfileSetting("ChooseMoveColumns", "AlwaysPopupOnAdvancedSearch", "1")
                    End Using
                    chkAlwaysPopup.Checked = as_alwaysPopup = "1"
                End If
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Records which list the drag came from, then starts dragging the selected item. DoDragDrop
    ''' returns only when the drag ends.
    ''' </summary>
    Private Sub ListBox_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles lstVisibleItems.MouseDown, lstAvailableItems.MouseDown
        Try

            Dim lb As ListBox = TryCast(sender, ListBox)
            _fromListBox = lb
            If lb.SelectedItem IsNot Nothing Then
                lb.DoDragDrop(lb.SelectedItem, DragDropEffects.All)
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The drop point is converted from screen to client coordinates. IndexFromPoint returns -1
    ''' below the last item, and then the item is appended. Dropping an item onto its own place in
    ''' the same list does nothing. Otherwise the item is inserted, then removed from the source
    ''' list at its SelectedIndex.
    ''' </summary>
    Private Sub ListBox_DragDrop(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles lstVisibleItems.DragDrop, lstAvailableItems.DragDrop
        Try

            Dim targetListBox As ListBox = TryCast(sender, ListBox)
            Dim target As ListBox = DirectCast(sender, ListBox)
            Dim pX As Integer = target.PointToClient(New Point(e.X, e.Y)).X
            Dim pY As Integer = target.PointToClient(New Point(e.X, e.Y)).Y

            Dim index As Integer = (DirectCast(sender, ListBox)).IndexFromPoint(pX, pY)
            Dim item As Object

            ' The data format is the nested class's full type name, so only DisplayColumnItem
            ' drags are accepted.
            item = e.Data.GetData("WeldaVan.UI.DataWindow.ChooseMoveColumns+DisplayColumnItem", True)

            If e.Data.GetDataPresent("WeldaVan.UI.DataWindow.ChooseMoveColumns+DisplayColumnItem", False) Then
                If index > -1 Then
                    If targetListBox.Equals(_fromListBox) AndAlso index = targetListBox.Items.IndexOf(item) Then
                        Return
                    End If
                    targetListBox.Items.Insert(index, item)
                Else
                    targetListBox.Items.Add(item)
                End If

                _fromListBox.Items.RemoveAt(_fromListBox.SelectedIndex)
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the Move cursor only for DisplayColumnItem data and refuses anything else.
    ''' </summary>
    Private Sub ListBox_DragEnter(sender As System.Object, e As System.Windows.Forms.DragEventArgs) Handles lstVisibleItems.DragEnter, lstAvailableItems.DragEnter
        Try

            If e.Data.GetDataPresent("WeldaVan.UI.DataWindow.ChooseMoveColumns+DisplayColumnItem") Then
                e.Effect = DragDropEffects.Move
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every close, OK or Cancel. When the checkbox was never shown, nothing is
    ''' written.
    ''' </summary>
    Private Sub ChooseMoveColumns_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            If Not _isAdvancedSearch Then Return

            Dim as_alwaysPopup As String
            ' Stored as "1" or "0", which matches the comparison with "1" on Load.
            If chkAlwaysPopup.Checked Then
                as_alwaysPopup = "1"
            Else
                as_alwaysPopup = "0"
            End If
            Using loProfile = New AppProfile(App.SharedInstance)
                loProfile.SetProfileSetting("ChooseMoveColumns", "AlwaysPopupOnAdvancedSearch", as_alwaysPopup)
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Appends every available item to the end of the visible list in its current order, then
    ''' empties the available list.
    ''' </summary>
    Private Sub btnAllright_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAllright.Click
        For Each item In Me.lstAvailableItems.Items
            Me.lstVisibleItems.Items.Add(item)
        Next
        Me.lstAvailableItems.Items.Clear()
    End Sub

    ''' <summary>
    ''' Walks the selection backwards, so selected a, b, c are appended as c, b, a. Selection then
    ''' returns to the first selected index, or to the last item if the list has become shorter; for
    ''' example, picking indices 3 and 4 of 5 leaves 3 items and selects index 2.
    ''' </summary>
    Private Sub btnRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRight.Click
        Dim currentSelectedIndex As Integer

        If Me.lstAvailableItems.SelectedItems.Count > 0 Then
            currentSelectedIndex = Me.lstAvailableItems.SelectedIndices(0)

            Dim selectedItems As ListBox.SelectedObjectCollection = Me.lstAvailableItems.SelectedItems
            For i = selectedItems.Count - 1 To 0 Step -1
                Me.lstVisibleItems.Items.Add(selectedItems(i))
                Me.lstAvailableItems.Items.Remove(selectedItems(i))
            Next

            If Me.lstAvailableItems.Items.Count > 0 Then
                If Me.lstAvailableItems.Items.Count > currentSelectedIndex Then
                    Me.lstAvailableItems.SelectedIndex = currentSelectedIndex
                Else
                    Me.lstAvailableItems.SelectedIndex = Me.lstAvailableItems.Items.Count - 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of btnRight_Click, moving selected items from the visible list back to the available
    ''' list with the same reverse order and the same way of restoring the selection.
    ''' </summary>
    Private Sub btnLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLeft.Click
        Dim currentSelectedIndex As Integer

        If Me.lstVisibleItems.SelectedItems.Count > 0 Then
            currentSelectedIndex = Me.lstVisibleItems.SelectedIndices(0)

            Dim selectedItems As ListBox.SelectedObjectCollection = Me.lstVisibleItems.SelectedItems
            For i = selectedItems.Count - 1 To 0 Step -1
                Me.lstAvailableItems.Items.Add(selectedItems(i))
                Me.lstVisibleItems.Items.Remove(selectedItems(i))
            Next

            If Me.lstVisibleItems.Items.Count > 0 Then
                If Me.lstVisibleItems.Items.Count > currentSelectedIndex Then
                    Me.lstVisibleItems.SelectedIndex = currentSelectedIndex
                Else
                    Me.lstVisibleItems.SelectedIndex = Me.lstVisibleItems.Items.Count - 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends every visible item to the available list, then empties the visible list; OK will
    ''' then refuse to close until something is moved back.
    ''' </summary>
    Private Sub btnAllLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAllLeft.Click
        For Each item In Me.lstVisibleItems.Items
            Me.lstAvailableItems.Items.Add(item)
        Next
        Me.lstVisibleItems.Items.Clear()
    End Sub

End Class
End Namespace
