' Wraps the Sybase DataWindow control around a WeldaVan DataStore, which is either built on demand
' or handed in. On attach the control takes the store's syntax and shares its rows. Most data
' calls (items, retrieval, criteria, sorts, saves, state) go to the store, while display calls go
' to the base control. After an attach, a context change or a retrieve, ApplyServices sets up the
' style service and its context menu at most once per DataWindow name, context and styles flag.
' Row selection is mirrored in a sorted set so drill-down can open several records, and the child
' objects are cached until a Modify or a new definition clears them.
Imports Sybase.DataWindow
Imports WeldaVan.DataWindow
Imports WeldaVan.Database

Namespace DataWindow
    ''' <summary>
    ''' Lets a ReportViewer route the rows its grid inserts through its own (overridable) InsertRow.
    ''' </summary>
    Public Delegate Function InsertRowDelegate(ai_rowNumber As Integer) As Integer

    ''' <summary>
    ''' The CRM's DataWindow control: a view over a WeldaVan DataStore. The control shows the rows
    ''' of its DataStore (the two share their data), and the DataStore does the CRM's work on them:
    ''' retrieval through the CRM's connections, select criteria, sorts, saving and the full state.
    ''' On top the control adds the CRM's grid services: the style service (grid or detail layout,
    ''' filter and sort from the context menu), the context menu, tooltip tags, query mode, row
    ''' selection and drill-down to a record.
    ''' </summary>
    Partial Public Class DataWindowControl
        Inherits Sybase.DataWindow.DataWindowControl
        Implements ReportViewer.IDataWindow

        ''' <summary>
        ''' Raised only when OnDrillDown is called with True, as double-click and Enter do; the
        ''' parameterless OnDrillDown never raises it.
        ''' </summary>
        Public Event DrillDown As EventHandler
        Public Event FailedRetrieve As EventHandler(Of IO.ErrorEventArgs)
        ''' <summary>
        ''' Raised for every key after the base handling and before the Enter drill-down, so a
        ''' handler that sets e.Handled stops that drill-down.
        ''' </summary>
        Public Event DataWindowKeyDown As KeyEventHandler

        Private _dataStore As WeldaVan.DataWindow.DataStore
        Private _styleService As Styles.DwStyleService
        Private _contextMenuService As DWContextMenuService
        Private ReadOnly _contextMenu As New DWContextMenu()
        Private ReadOnly _tooltipTagService As New TooltipTagService()
        Private _drillDownService As DrillDownService
        Private _queryModeService As DWQueryModeService
        ''' <summary>
        ''' When set, InsertRow(n) calls it instead of inserting; _InsertRow stays reachable for the
        ''' plain insert.
        ''' </summary>
        Private _insertRowDelegate As InsertRowDelegate
        ''' <summary>
        ''' Set by SetReadOnly; while True, the string overload of SetItem refuses the change with
        ''' -1.
        ''' </summary>
        Private _readOnly As Boolean
        Private _retrieveOffload As Boolean
        Private _context As String = ""
        ''' <summary>
        ''' The "name|context|styles" key the services were last applied for; Nothing makes the next
        ''' ApplyServices run in full.
        ''' </summary>
        Private _styledFor As String
        ''' <summary>
        ''' Child objects by name, built by LoadControlObjects; cleared by Modify, by a new
        ''' definition and by attaching a store.
        ''' </summary>
        Private _controlObjects As Dictionary(Of String, Object)
        ''' <summary>
        ''' Object names from Describe("DataWindow.Objects"), or the list given to SetControls.
        ''' </summary>
        Private _controls As String()
        Private _table As Table
        ''' <summary>
        ''' Selected row numbers in ascending order, kept in step with SelectRow; cleared when a
        ''' store is attached and at each retrieve.
        ''' </summary>
        Private ReadOnly _selectedRows As New SortedSet(Of Integer)

        Public Sub New()
            MyBase.New()
            ' The control owns this single menu for its lifetime and disposes it in Dispose.
            ContextMenuStrip = _contextMenu
            _tooltipTagService.SetDataWindow(Me)
        End Sub

        ''' <summary>
        ''' The default comes from configuration; the flag is part of the ApplyServices key, so the
        ''' next ApplyServices after a change sets the services up again.
        ''' </summary>
        Public Property StylesEnabled As Boolean = Config.StylesEnabled
        Public Property DrillDownEnabled As Boolean Implements ReportViewer.IDataWindow.DrillDownEnabled
        Public Property DrillDownOnEnterKeyPress As Boolean = True
        Public Property AllowFullRowSelect As Boolean Implements ReportViewer.IDataWindow.AllowFullRowSelect
        Public Property AllowSelectMultipleRows As Boolean

        Public Property FullStateDwName As String
            Get
                ' Reading or setting this builds the DataStore if the control has none yet.
                Return EnsureDataStore().FullStateDwName
            End Get
            Set(value As String)
                EnsureDataStore().FullStateDwName = value
            End Set
        End Property

#Region "The DataStore behind the control"
        ''' <summary>True once a DataStore was handed to the control (SetDataStore).</summary>
        Public ReadOnly Property DataStoreSet As Boolean

        ''' <summary>
        ''' The DataStore whose rows the control shows; Nothing while none was handed in and the
        ''' control has no DataWindow object or definition of its own.
        ''' </summary>
        Public Function GetDataStore() As WeldaVan.DataWindow.DataStore Implements ReportViewer.IDataWindow.GetDataStore
            ' With no store handed in, no DataWindow object name and no created definition, there
            ' is nothing to build a store from, so none is made.
            If _dataStore Is Nothing AndAlso Trim(DataWindowObject) = "" AndAlso Not IsCreated Then Return Nothing
            Return EnsureDataStore()
        End Function

        ''' <summary>
        ''' The control's DataStore; without one handed in, the control makes one for its
        ''' DataWindowObject (or definition) and shares its data.
        ''' </summary>
        Private Function EnsureDataStore() As WeldaVan.DataWindow.DataStore
            ' The store is built once, and later calls return it. With a DataWindowObject it gets
            ' the library list and object name; with only a created definition it is made from the
            ' control's Syntax; with neither it stays uncreated.
            If _dataStore Is Nothing Then
                Dim store As New WeldaVan.DataWindow.DataStore(App.SharedInstance)
                If Trim(DataWindowObject) <> "" Then
                    store.LibraryList = LibraryList
                    store.DataWindowObject = DataWindowObject
                ElseIf IsCreated Then
                    store.Create(Syntax)
                End If
                ' Passes the current context on now; after this, SetContext updates the store
                ' directly.
                store.SetContext(_context)
                AttachDataStore(store)
            End If
            Return _dataStore
        End Function

        ''' <summary>
        ''' Shows the given DataStore: with shareData the control works on the store's own rows;
        ''' without it the control takes a copy (the store's full state).
        ''' </summary>
        Public Sub SetDataStore(ao_report As WeldaVan.DataWindow.DataStore, shareData As Boolean) Implements ReportViewer.IDataWindow.SetDataStore
            If shareData Then
                AttachDataStore(ao_report)
            Else
                ' The copy is created from the source's syntax, named after the source's
                ' DataWindow, and then loaded with the source's full state, so the control's rows
                ' are separate from ao_report's.
                Dim copy As New WeldaVan.DataWindow.DataStore(ao_report.GetAppObject())
                copy.Create(ao_report.Describe("DataWindow.Syntax"))
                copy.FullStateDwName = ao_report.GetDataWindowName()
                copy.SetFullState(ao_report.GetFullState())
                AttachDataStore(copy)
            End If
            ' Set in both branches, after attaching; no shown code sets it back to False.
            _DataStoreSet = True
        End Sub

        Private Sub AttachDataStore(store As WeldaVan.DataWindow.DataStore)
            ' The previous store stops sharing its rows before the new one takes over. A failure
            ' there is ignored, so the new store is still attached. Attaching the same store again
            ' skips this step.
            If _dataStore IsNot Nothing AndAlso _dataStore IsNot store Then
                Try
                    _dataStore.ShareDataOff()
                Catch ex As Exception
                End Try
            End If
            _dataStore = store
            ' These caches describe the old definition and rows, so they are dropped and rebuilt
            ' on demand.
            _controls = Nothing
            _controlObjects = Nothing
            _table = Nothing
            _selectedRows.Clear()
            ' A store without a definition leaves the control's definition as it is; only the
            ' services are re-applied.
            If store.IsCreated Then
                ' The control is re-created from the store's syntax before sharing, so both have
                ' the same columns.
                MyBase.Create(store.Describe("DataWindow.Syntax"))
                store.ShareData(Me)
                ' Sharing leaves the drop-downs out: the control's drop-downs show the rows of the store's.
                For Each column As String In store.GetControlObjects(WeldaVan.DataWindow.ControlType.Column).Keys
                    ' Only drop-down DataWindow columns whose child in the store already holds
                    ' rows are handled. For example, a dddw column whose store child has 12 rows
                    ' copies those 12 rows into the control's child, and the store child then
                    ' shares them with it.
                    If store.Describe(column & ".Edit.Style") = "dddw" AndAlso store.GetChild(column).RowCount > 0 Then
                        MyBase.GetChild(column).SetFullState(store.GetChild(column).GetFullState())
                        store.GetChild(column).ShareData(MyBase.GetChild(column))
                    End If
                Next
            End If
            ' Runs on every attach; ApplyServices skips the work when the name, context and styles
            ' flag are unchanged.
            ApplyServices()
        End Sub

        ''' <summary>Keeps the DataStore when the control gets a new definition of its own.</summary>
        Protected Overrides Sub OnDataWindowCreated(e As DataWindowCreatedEventArgs)
            ' Only the name and object caches are dropped; _table and the row selection are kept.
            MyBase.OnDataWindowCreated(e)
            _controls = Nothing
            _controlObjects = Nothing
        End Sub

        ''' <summary>True when the DataStore was made from syntax rather than a DataWindow object.</summary>
        Public ReadOnly Property CreatedFromSyntax As Boolean
            Get
                Return EnsureDataStore().CreatedFromSyntax
            End Get
        End Property

        Public Function GetDataWindowName() As String
            ' With no store yet this falls back to DataWindowObject without building a store, so
            ' ApplyServices can call it before any store exists.
            If _dataStore IsNot Nothing Then Return _dataStore.GetDataWindowName()
            Return DataWindowObject
        End Function

        Public Function GetConnectionManager() As ConnectionManager
            Return EnsureDataStore().GetConnectionManager()
        End Function

        Public Sub SetContext(context As String)
            ' Nothing becomes an empty string. Clearing _styledFor makes the next ApplyServices
            ' rebuild the services even when the key would match.
            _context = If(context, "")
            ' Only an existing store is updated; a store built later gets the context in
            ' EnsureDataStore.
            _dataStore?.SetContext(_context)
            _styledFor = Nothing
            ApplyServices()
        End Sub

        Public Function GetContext() As String
            Return _context
        End Function
#End Region

#Region "Services: styles, context menu, drill-down, query mode"
        ''' <summary>
        ''' Chooses the style service for the current DataWindow (grid, detail or none) and the
        ''' context menu it brings, once per DataWindow and context.
        ''' </summary>
        Private Sub ApplyServices()
            ' Without a definition there is nothing to style, and _styledFor is left alone, so a
            ' call after Create does the work.
            If Not IsCreated Then Return
            ' For example, DataWindow d_contacts in context "search" with styles on gives
            ' "d_contacts|search|True"; a second call with the same key returns at once.
            Dim key = GetDataWindowName() & "|" & _context & "|" & StylesEnabled
            If key = _styledFor Then Return
            ' The key is stored before the work, so a failure further down is not retried for the
            ' same key.
            _styledFor = key

            _styleService = DataWindowFactory.GetStyleService(Me)
            _styleService.SetDataWindow(Me, GetDataWindowName(), _context)
            ' With styles off the service is still set up, for its context menu; only Initialise
            ' is skipped. An Initialise failure is logged and the control carries on.
            If StylesEnabled Then
                Try
                    _styleService.Initialise()
                Catch ex As Exception
                    App.SharedInstance.GetLogger().WriteLine("Styles not applied to " & GetDataWindowName() & ": " & ex.Message)
                End Try
            End If
            _contextMenuService = _styleService.GetNewContextMenu()
            ' A drill-down service that is already set is bound to the control again after the
            ' services change.
            If _drillDownService IsNot Nothing Then _drillDownService.SetDataWindowControl(Me)
        End Sub

        Public Function GetStyleService() As Styles.DwStyleService
            Return _styleService
        End Function

        Public Function GetContextMenu() As DWContextMenu
            Return _contextMenu
        End Function

        ''' <summary>The service that runs the tags of the DataWindow's columns when they are clicked.</summary>
        Public Function GetTooltipTagService() As TooltipTagService
            Return _tooltipTagService
        End Function

        Public Sub SetDrillDownService(ao_drillDownService As DrillDownService)
            _drillDownService = ao_drillDownService
            ' Binding waits for a definition; once the control is created, ApplyServices binds the
            ' service.
            If _drillDownService IsNot Nothing AndAlso IsCreated Then _drillDownService.SetDataWindowControl(Me)
        End Sub

        ''' <summary>The drill-down service; the configured default one when none was set.</summary>
        Public Function DrillDownService() As DrillDownService
            If _drillDownService Is Nothing Then SetDrillDownService(Config.GetNewDrillDownService())
            Return _drillDownService
        End Function

        ''' <summary>
        ''' Opens the record of the current row (the selected rows' records when several are selected).
        ''' The viewer around the control calls this after raising its own DrillDown, so no event here.
        ''' </summary>
        Public Function OnDrillDown() As Long Implements ReportViewer.IDataWindow.OnDrillDown
            Return OnDrillDown(False)
        End Function

        Public Function OnDrillDown(ib_raiseDataWindowEvent As Object) As Long Implements ReportViewer.IDataWindow.OnDrillDown
            ' CBool accepts a Boolean or anything convertible to one. The event is raised before
            ' the checks, so listeners hear of the request even when no row is current.
            If CBool(ib_raiseDataWindowEvent) Then RaiseEvent DrillDown(Me, EventArgs.Empty)
            ' Returns 0 when nothing is opened and 1 when the service was asked to open records.
            If Not DrillDownEnabled OrElse CurrentRow < 1 Then Return 0
            ' For example, with multi-select on and rows 7, 2 and 5 selected, DoDrillDown gets {2,
            ' 5, 7} in ascending order. With one selected row or none, only the current row is
            ' opened.
            If AllowSelectMultipleRows AndAlso _selectedRows.Count > 1 Then
                DrillDownService().DoDrillDown(_selectedRows.ToArray())
            Else
                DrillDownService().DoDrillDown(CurrentRow)
            End If
            Return 1
        End Function

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            ' Only a double-click on an object with a row number above 0 drills down.
            If DrillDownEnabled AndAlso ObjectUnderMouse.RowNumber > 0 Then OnDrillDown(True)
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            RaiseEvent DataWindowKeyDown(Me, e)
            ' A DataWindowKeyDown handler that set e.Handled blocks this. Marking the key handled
            ' here keeps the Enter from being processed further.
            If e.KeyCode = Keys.Enter AndAlso DrillDownOnEnterKeyPress AndAlso DrillDownEnabled AndAlso Not e.Handled Then
                e.Handled = True
                OnDrillDown(True)
            End If
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            Dim target = ObjectUnderMouse
            If target.RowNumber > 0 Then
                ' When multi-select is on, Ctrl+click toggles only the clicked row. A plain click
                ' clears every selection and selects the clicked row. With neither selection
                ' option on, clicks select nothing.
                If AllowSelectMultipleRows AndAlso (ModifierKeys And Keys.Control) = Keys.Control Then
                    SelectRow(target.RowNumber, Not IsSelected(target.RowNumber))
                ElseIf AllowFullRowSelect OrElse AllowSelectMultipleRows Then
                    SelectRow(0, False)
                    SelectRow(target.RowNumber, True)
                End If
            End If
        End Sub

        Public ReadOnly Property QueryMode As Boolean
            Get
                ' The answer is lower-cased, so "Yes" and "yes" both count.
                Return LCase(Describe("DataWindow.QueryMode")) = "yes"
            End Get
        End Property

        Friend Function GetQueryModeService() As DWQueryModeService
            ' Created on first use and then kept for the control's life.
            If _queryModeService Is Nothing Then _queryModeService = New DWQueryModeService(Me)
            Return _queryModeService
        End Function

        ''' <summary>The horizontal scroll position in DataWindow units.</summary>
        Public ReadOnly Property ScrollOffset As Integer
            Get
                Dim position As Integer
                ' A non-numeric answer leaves position at 0.
                Integer.TryParse(Describe("DataWindow.HorizontalScrollPosition"), position)
                Return position
            End Get
        End Property
#End Region

#Region "Rows and selection"
        Public Shadows Sub SelectRow(ai_rowNumber As Integer, ab_select As Boolean) Implements ReportViewer.IDataWindow.SelectRow
            ' The base control's highlight and _selectedRows change together, so GetSelectedRows
            ' and drill-down match what is shown.
            MyBase.SelectRow(ai_rowNumber, ab_select)
            ' Row 0 means all rows: deselecting clears the set, and selecting adds 1 to RowCount.
            ' For example, with 4 rows, SelectRow(0, True) leaves {1, 2, 3, 4}.
            If ai_rowNumber = 0 Then
                _selectedRows.Clear()
                If ab_select Then
                    For row = 1 To RowCount
                        _selectedRows.Add(row)
                    Next
                End If
            ElseIf ab_select Then
                _selectedRows.Add(ai_rowNumber)
            Else
                _selectedRows.Remove(ai_rowNumber)
            End If
        End Sub

        ''' <summary>The selected rows, in row order; the current row when none is selected.</summary>
        Public Function GetSelectedRows() As List(Of Integer)
            ' Row numbers above RowCount are dropped, since fewer rows may exist than when they
            ' were selected. For example, the set {2, 9} with 5 rows gives [2]. An empty result
            ' falls back to the current row, or stays empty when no row is current.
            Dim rows = _selectedRows.Where(Function(r) r <= RowCount).ToList()
            If rows.Count = 0 AndAlso CurrentRow > 0 Then rows.Add(CurrentRow)
            Return rows
        End Function

        Public Sub SetInsertRowDelegate(ao_delegate As InsertRowDelegate)
            _insertRowDelegate = ao_delegate
        End Sub

        ''' <summary>Appends a row.</summary>
        Public Shadows Function InsertRow() As Integer
            Return InsertRow(0)
        End Function

        ''' <summary>Inserts through the viewer's InsertRow when one is set.</summary>
        Public Shadows Function InsertRow(ai_rowNumber As Integer) As Integer Implements ReportViewer.IDataWindow.InsertRow
            ' Without a delegate the row goes straight to _InsertRow.
            If _insertRowDelegate IsNot Nothing Then Return _insertRowDelegate(ai_rowNumber)
            Return _InsertRow(ai_rowNumber)
        End Function

        ''' <summary>The insert itself (the DataStore fills its automatic fields).</summary>
        Public Function _InsertRow(ai_rowNumber As Integer) As Integer
            ' The insert happens in the store, and the control sees the row through the shared
            ' data.
            Return EnsureDataStore().InsertRow(ai_rowNumber)
        End Function

        Public Shadows Function DeleteRow(rowNumber As Integer) As Integer Implements ReportViewer.IDataWindow.DeleteRow
            Return EnsureDataStore().DeleteRow(rowNumber)
        End Function

        Public Shadows Function GetItem(ai_row As Integer, as_columnName As String) As String Implements ReportViewer.IDataWindow.GetItem
            Return EnsureDataStore().GetItem(ai_row, as_columnName)
        End Function

        Public Shadows Function SetItem(ai_row As Integer, as_columnName As String, as_value As String) As Long Implements ReportViewer.IDataWindow.SetItem
            ' In read-only mode the store is never touched, and the change is refused with -1.
            If _readOnly Then Return -1
            Return EnsureDataStore().SetItem(ai_row, as_columnName, as_value)
        End Function

        ''' <summary>
        ''' Writes straight to the base control, not through the DataStore's SetItem.
        ''' </summary>
        Public Shadows Sub SetItem(ai_row As Integer, as_columnName As String, ao_value As Object)
            MyBase.SetItem(ai_row, as_columnName, ao_value)
        End Sub

        ''' <summary>
        ''' The typed getters here and below read the base control directly rather than the
        ''' DataStore.
        ''' </summary>
        Public Shadows Function GetItemDate(ai_row As Integer, ash_column As Short) As Date Implements ReportViewer.IDataWindow.GetItemDate
            Return MyBase.GetItemDate(ai_row, ash_column)
        End Function

        Public Shadows Function GetItemDate(ai_row As Integer, as_column As String) As Date Implements ReportViewer.IDataWindow.GetItemDate
            Return MyBase.GetItemDate(ai_row, as_column)
        End Function

        Public Shadows Function GetItemDecimal(ai_row As Integer, ash_column As Short) As Decimal Implements ReportViewer.IDataWindow.GetItemDecimal
            Return MyBase.GetItemDecimal(ai_row, ash_column)
        End Function

        Public Shadows Function GetItemDecimal(ai_row As Integer, as_column As String) As Decimal Implements ReportViewer.IDataWindow.GetItemDecimal
            Return MyBase.GetItemDecimal(ai_row, as_column)
        End Function

        Public Shadows Function GetItemDateTime(ai_row As Integer, ash_column As Short) As DateTime Implements ReportViewer.IDataWindow.GetItemDateTime
            Return MyBase.GetItemDateTime(ai_row, ash_column)
        End Function

        Public Shadows Function GetItemDateTime(ai_row As Integer, as_column As String) As DateTime Implements ReportViewer.IDataWindow.GetItemDateTime
            Return MyBase.GetItemDateTime(ai_row, as_column)
        End Function

        Public Shadows Function GetItemTime(ai_row As Integer, ash_column As Short) As DateTime Implements ReportViewer.IDataWindow.GetItemTime
            Return MyBase.GetItemTime(ai_row, ash_column)
        End Function

        Public Shadows Function GetItemTime(ai_row As Integer, as_column As String) As DateTime Implements ReportViewer.IDataWindow.GetItemTime
            Return MyBase.GetItemTime(ai_row, as_column)
        End Function

        Public Shadows Function IsItemNull(ai_row As Integer, as_columnName As String) As Boolean Implements ReportViewer.IDataWindow.IsItemNull
            Return MyBase.IsItemNull(ai_row, as_columnName)
        End Function

        Public Shadows ReadOnly Property CurrentRow As Integer Implements ReportViewer.IDataWindow.CurrentRow
            Get
                Return MyBase.CurrentRow
            End Get
        End Property

        ''' <summary>Takes the text being edited into the row; True when it was accepted.</summary>
        Public Shadows Function AcceptText() As Boolean
            ' Only a result of 1 from the base AcceptText gives True; any other result gives
            ' False.
            Return MyBase.AcceptText() = 1
        End Function

        ''' <summary>
        ''' Implements the interface's Sub form of AcceptText by discarding the Boolean result.
        ''' </summary>
        Private Sub AcceptTextOfDataWindow() Implements ReportViewer.IDataWindow.AcceptText
            AcceptText()
        End Sub

        Public Shadows Sub SetRedrawOff() Implements ReportViewer.IDataWindow.SetRedrawOff
            MyBase.SetRedrawOff()
        End Sub

        Public Shadows Sub SetRedrawOn() Implements ReportViewer.IDataWindow.SetRedrawOn
            MyBase.SetRedrawOn()
        End Sub

        Public Function GetReadOnly() As Boolean Implements ReportViewer.IDataWindow.GetReadonly
            Return _readOnly
        End Function

        ''' <summary>A read-only control takes no edits: every column's tab order is switched off.</summary>
        Public Sub SetReadOnly(value As Boolean) Implements ReportViewer.IDataWindow.SetReadOnly
            _readOnly = value
            ' _readOnly is the flag SetItem checks; the Modify sets the DataWindow's own ReadOnly
            ' property and also clears the object cache.
            Modify("DataWindow.ReadOnly=" & If(value, "Yes", "No"))
        End Sub

        ''' <summary>Makes the columns editable (tab order by position); 1 when done.</summary>
        Public Function ShowEditColumns() As Long Implements ReportViewer.IDataWindow.ShowEditColumns
            ' For example, columns at X positions 300, 40 and 120 get tab orders 30, 10 and 20, so
            ' tabbing goes left to right. Each Modify clears the object cache, but the loop walks
            ' a dictionary built before it started.
            Dim tab = 0
            For Each kvp In GetControlObjects(ControlType.Column).OrderBy(Function(k) k.Value.Location.X)
                tab += 10
                Modify(kvp.Key & ".TabSequence=" & tab)
            Next
            Return 1
        End Function

        Public Function HideEditColumns() As Long Implements ReportViewer.IDataWindow.HideEditColumns
            For Each kvp In GetControlObjects(ControlType.Column)
                ' Tab order 0 takes each column out of tabbing.
                Modify(kvp.Key & ".TabSequence=0")
            Next
            Return 1
        End Function

        Public ReadOnly Property HasChanged As Boolean
            Get
                Return EnsureDataStore().HasChanged
            End Get
        End Property

        Public Function GetNumOfChanges() As Integer
            Return EnsureDataStore().GetNumOfChanges()
        End Function

        Public Function Save() As Integer
            ' The text still being edited is taken into the row first, so the save includes it.
            AcceptText()
            Return EnsureDataStore().Save()
        End Function

        Public Function Save(autoCommit As Boolean) As Integer
            AcceptText()
            Return EnsureDataStore().Save(autoCommit)
        End Function

        Public Function GetMissingRequiredFields() As List(Of DWColumn)
            Return EnsureDataStore().GetMissingRequiredFields()
        End Function

        ''' <summary>Tells the user which required fields are empty and puts the cursor on the first.</summary>
        Public Sub ShowMissingRequiredFieldsMessage(fields As List(Of DWColumn))
            ' Nothing or an empty list shows no message.
            If fields Is Nothing OrElse fields.Count = 0 Then Return
            Dim names = fields.Select(Function(f) f.Name).ToList()
            MessageBox.Show(Me, "Please fill in the required fields:" & vbCrLf & String.Join(vbCrLf, names), Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' The move to the first field comes after the message; if the column cannot be set or
            ' focused, the error is swallowed.
            Try
                SetColumn(names(0))
                Focus()
            Catch ex As Exception
            End Try
        End Sub

        Public ReadOnly Property XML As String
            Get
                Return EnsureDataStore().XML
            End Get
        End Property

        Public ReadOnly Property XMLDefinition As String
            Get
                Return EnsureDataStore().XMLDefinition
            End Get
        End Property

        ''' <summary>The control's DataStore takes the state (definition and rows) and the control shows its rows.</summary>
        Public Shadows Sub SetFullState(state As DataWindowFullState)
            ' The state goes to the store first. Attaching then re-creates the control from the
            ' store's new syntax and shares its rows again.
            Dim store = EnsureDataStore()
            store.SetFullState(state)
            AttachDataStore(store)
        End Sub

        ''' <summary>The control and its DataStore both take the new definition and share its rows.</summary>
        Public Shadows Function Create(syntax As String) As Integer Implements ReportViewer.IDataWindow.Create
            ' The definition goes through the store and then to the control on attach, so both
            ' keep the same definition; the result is 1 in every case.
            Dim store = EnsureDataStore()
            store.Create(syntax)
            AttachDataStore(store)
            Return 1
        End Function

        Public Shadows ReadOnly Property Syntax As String Implements ReportViewer.IDataWindow.Syntax
            Get
                Return MyBase.Syntax
            End Get
        End Property

        ''' <summary>Saves the rows to a file in the given format, with headings.</summary>
        Public Overloads Function SaveAs(fileName As String, fileType As FileSaveAsType) As Integer
            Return EnsureDataStore().SaveAs(fileName, fileType, True)
        End Function

        ''' <summary>Asks where to save (starting at fileName) and saves there; 1 saved, 0 cancelled.</summary>
        Public Overloads Function ShowSaveAsDialog(fileName As String, fileType As FileSaveAsType) As Integer
            Using dialog As New SaveFileDialog()
                dialog.FileName = fileName
                ' Only CSV gets its own filter entry; other formats offer just All files.
                dialog.Filter = If(fileType = FileSaveAsType.CSV, "CSV files|*.csv|All files|*.*", "All files|*.*")
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return 0
                ' Any SaveAs result other than 1 becomes -1, which keeps it apart from the 0 for a
                ' cancelled dialog.
                Return If(SaveAs(dialog.FileName, fileType) = 1, 1, -1)
            End Using
        End Function
#End Region

#Region "Retrieval"
        ''' <summary>When set, retrieval runs off the UI thread and the rows are shown when it ends.</summary>
        Public Sub SetRetrieveOffload(value As Boolean)
            _retrieveOffload = value
        End Sub

        Public Shadows Function Retrieve(ParamArray values() As Object) As Integer Implements ReportViewer.IDataWindow.Retrieve
            Return RetrieveArgsByArray(values)
        End Function

        ''' <summary>
        ''' Retrieves through the DataStore and raises EndRetrieve. A failure raises FailedRetrieve and gives -1.
        ''' </summary>
        Public Function RetrieveArgsByArray(ao_retArgs() As Object) As Integer Implements ReportViewer.IDataWindow.RetrieveArgsByArray
            Dim store = EnsureDataStore()
            ' Selection is cleared before the retrieve because row numbers refer to the old rows;
            ' it stays cleared if the retrieve fails.
            _selectedRows.Clear()
            Try
                Dim rows = store.RetrieveArgsByArray(ao_retArgs)
                ' ApplyServices runs only after a retrieve that succeeded, and does real work only
                ' if its key changed.
                ApplyServices()
                ' EndRetrieve is raised here with the store's row count, since the rows came
                ' through the store rather than the base control's own Retrieve.
                OnEndRetrieve(New EndRetrieveEventArgs(rows))
                Return rows
            Catch ex As Exception
                RaiseEvent FailedRetrieve(Me, New IO.ErrorEventArgs(ex))
                Return -1
            End Try
        End Function

        Public Sub RetrieveDropDown(dddwColumn As String, ParamArray args() As Object)
            EnsureDataStore().RetrieveDropDown(dddwColumn, args)
        End Sub

        ''' <summary>
        ''' Both overloads hand the array to the store's SetRetrievalArgsByArray.
        ''' </summary>
        Public Sub SetRetrievalArgs(ParamArray ao_retArgs() As Object) Implements ReportViewer.IDataWindow.SetRetrievalArgs
            EnsureDataStore().SetRetrievalArgsByArray(ao_retArgs)
        End Sub

        Public Sub SetRetrievalArgsByArray(ao_retArgs() As Object) Implements ReportViewer.IDataWindow.SetRetrievalArgsByArray
            EnsureDataStore().SetRetrievalArgsByArray(ao_retArgs)
        End Sub

        Public Function GetRetrievalArgs() As Object() Implements ReportViewer.IDataWindow.GetRetrievalArgs
            Return EnsureDataStore().GetRetrievalArgs()
        End Function

        Public Function GetRetrievalArguments() As IList(Of Object)
            Return EnsureDataStore().GetRetrievalArguments()
        End Function

        Public Function AddSelectCriteria(as_column As String, as_value As String, ao_searchType As CriteriaMatchType) As Long Implements ReportViewer.IDataWindow.AddSelectCriteria
            Return EnsureDataStore().AddSelectCriteria(as_column, as_value, ao_searchType)
        End Function

        Public Function AddSelectCriteria(as_whereClause As String) As Long Implements ReportViewer.IDataWindow.AddSelectCriteria
            Return EnsureDataStore().AddSelectCriteria(as_whereClause)
        End Function

        Public Function AddSelectCriteria(ao_whereClause As WhereClause) As Long Implements ReportViewer.IDataWindow.AddSelectCriteria
            Return EnsureDataStore().AddSelectCriteria(ao_whereClause)
        End Function

        Public Function ResetOriginalSqlSelectCriteria() As Long Implements ReportViewer.IDataWindow.ResetOriginalSqlSelectCriteria
            Return EnsureDataStore().ResetOriginalSqlSelectCriteria()
        End Function
#End Region

#Region "Sorting"
        Public Function AddSort(as_column As String, ao_direction As SortDirection) As Integer
            Return EnsureDataStore().AddSort(as_column, ao_direction)
        End Function

        Public Function ClearSort() As Integer
            Return EnsureDataStore().ClearSort()
        End Function

        Public Function ApplySort() As Integer
            Return EnsureDataStore().ApplySort()
        End Function

        Public Function GetSort() As List(Of DWSort)
            Return EnsureDataStore().GetSort()
        End Function

        Public Function GetSort(as_sortString As String) As List(Of DWSort)
            Return EnsureDataStore().GetSort(as_sortString)
        End Function

        Public Sub SetSortString(sortString As String) Implements ReportViewer.IDataWindow.SetSortString
            EnsureDataStore().SetSortString(sortString)
        End Sub
#End Region

#Region "Objects of the DataWindow"
        Public Shadows Function Describe(syntax As String) As String Implements ReportViewer.IDataWindow.Describe
            Return MyBase.Describe(syntax)
        End Function

        ''' <summary>
        ''' Any Modify can add, remove or change objects, so the object cache is dropped; the name
        ''' list in _controls is kept.
        ''' </summary>
        Public Shadows Sub Modify(syntax As String) Implements ReportViewer.IDataWindow.Modify
            MyBase.Modify(syntax)
            _controlObjects = Nothing
        End Sub

        Public Function GetControls() As String() Implements ReportViewer.IDataWindow.GetControls
            ' An empty list, or one holding a single empty string, is fetched again. For example,
            ' the tab-separated answer "name_t", "name", "city" splits into three names.
            If _controls Is Nothing OrElse (_controls.Length = 1 AndAlso _controls(0) = "") Then _controls = Split(Describe("DataWindow.Objects"), vbTab)
            Return _controls
        End Function

        Public Sub SetControls(controls() As String) Implements ReportViewer.IDataWindow.SetControls
            _controls = controls
        End Sub

        Private Function LoadControlObjects() As Dictionary(Of String, Object)
            If _controlObjects Is Nothing Then
                _controlObjects = New Dictionary(Of String, Object)
                For Each objName In GetControls()
                    ' Empty names are skipped. A child the factory returns as Nothing is left out,
                    ' and for a repeated name the first child wins.
                    If objName = "" Then Continue For
                    Dim child = DWControlFactory.InitialiseControl(Me, objName)
                    If child IsNot Nothing AndAlso Not _controlObjects.ContainsKey(child.Name) Then _controlObjects.Add(child.Name, child)
                Next
            End If
            Return _controlObjects
        End Function

        Public Function GetControlObject(Of T)(objectName As String) As T Implements ReportViewer.IDataWindow.GetControlObject
            ' An unknown name throws KeyNotFoundException, and a cast to the wrong type throws
            ' InvalidCastException.
            Return CType(LoadControlObjects()(objectName), T)
        End Function

        Public Function GetChildControls() As Dictionary(Of String, Object) Implements ReportViewer.IDataWindow.GetChildControls
            Return LoadControlObjects()
        End Function

        Public Function GetControlObjects(flag As ControlType) As Dictionary(Of String, BaseDataWindowChild) Implements ReportViewer.IDataWindow.GetControlObjects
            Dim result As New Dictionary(Of String, BaseDataWindowChild)
            For Each kvp In LoadControlObjects()
                Dim child = CType(kvp.Value, BaseDataWindowChild)
                ' ControlType is treated as bit flags: a child is kept when its type shares any
                ' bit with flag, so combined flags return every matching kind.
                If (child.GetControlType() And flag) <> 0 Then result.Add(kvp.Key, child)
            Next
            Return result
        End Function

        Public Function GetControlType(columnName As String) As ControlType Implements ReportViewer.IDataWindow.GetControlType
            ' The answer is lower-cased, so the match ignores case; any unlisted answer gives
            ' Unknown.
            Select Case LCase(Describe(columnName & ".Type"))
                Case "button" : Return ControlType.Button
                Case "bitmap" : Return ControlType.Bitmap
                Case "column" : Return ControlType.Column
                Case "compute" : Return ControlType.Compute
                Case "graph" : Return ControlType.Graph
                Case "groupbox" : Return ControlType.Groupbox
                Case "line" : Return ControlType.Line
                Case "ellipse" : Return ControlType.Ellipse
                Case "rectangle" : Return ControlType.Rectangle
                Case "report" : Return ControlType.Report
                Case "roundrectangle" : Return ControlType.RoundRectangle
                Case "tableblob" : Return ControlType.TableBlob
                Case "text" : Return ControlType.Text
                Case "datawindow" : Return ControlType.Datawindow
            End Select
            Return ControlType.Unknown
        End Function

        Public ReadOnly Property Table As Table Implements ReportViewer.IDataWindow.Table
            Get
                ' Built on first use and cleared when another store is attached.
                If _table Is Nothing Then _table = New Table(Me)
                Return _table
            End Get
        End Property

        ''' <summary>
        ''' Reachable only through ReportViewer.IDataWindow, where it returns this control.
        ''' </summary>
        Private ReadOnly Property DataWindowControlSelf As DataWindowControl Implements ReportViewer.IDataWindow.DataWindowControl
            Get
                Return Me
            End Get
        End Property
#End Region

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                ' Releases the context menu created with the control and the current style
                ' service, if there is one.
                _contextMenu.Dispose()
                _styleService?.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
