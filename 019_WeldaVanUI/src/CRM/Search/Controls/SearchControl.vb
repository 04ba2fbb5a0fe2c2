' Hosts a searchable results view: a combo of search items supplied by the assigned search, an
' operating-company combo, a text box with search history kept in the registry, and a panel that
' holds the selected search type's control. SetSearch supplies the search; once Load has fired,
' LoadSearchControl fills the combos and picks the remembered item. That item's
' SelectedIndexChanged handler builds the SearchType, wires its drill-down service and trigger
' event, and docks its control in the panel. PerformSearch runs the search on a worker thread
' while _searching is set; SearchFinished, marshalled back to the UI thread, reports an error or
' the row count, saves history and restores the search icon. Export, print and send-to are passed
' to the selected search type.
Imports Sybase.DataWindow
Imports WeldaVan.UI.Resources
Imports WeldaVan.Configuration
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.DataWindow.DrillDownService
Imports Microsoft.Win32
Imports System.Threading
Imports System.ComponentModel
Imports System.IO
Imports WeldaVan.UI.ErrorHandler

Namespace CRM.Search.Controls
''' <summary>
''' The three GUIDs here must stay identical to the ClassId, InterfaceId and EventsId constants
''' below.
''' </summary>
<ComClass("4a27705a-3312-4cc0-936a-9ab1dac36ae1", "5916c9ee-ded4-495c-9e15-ba6256e84c09", "0cc0ea08-419b-42f7-b010-8e8f40451160")> _
Public Class SearchControl
    Inherits WeldaVan.UI.CRM.Controls.ContainerWithTitleBarControl

#Region "ComClass Code and Properties"
    Public Const ClassId As String = "4a27705a-3312-4cc0-936a-9ab1dac36ae1"
    Public Const InterfaceId As String = "5916c9ee-ded4-495c-9e15-ba6256e84c09"
    Public Const EventsId As String = "0cc0ea08-419b-42f7-b010-8e8f40451160"

#End Region
    ''' <summary>
    ''' Raised only through OnSelectedRecordChanged, which passes on the caller's sender rather than
    ''' this control.
    ''' </summary>
    Public Event SelectedRecordChanged As EventHandler(Of SelectedRecordChangedEventArgs)
    Public Event MultiSelectChanged As EventHandler

    ''' <summary>
    ''' Re-raised from the selected search type's drill-down service, with this control as sender.
    ''' </summary>
    Public Event DrillDown As EventHandler(Of DrillDownEventArgs)

    ''' <summary>
    ''' Per-user registry root. The chosen combo index is stored under \Search\&lt;object type&gt;,
    ''' and the text history under \Search\&lt;object type&gt;\&lt;search id&gt;.
    ''' </summary>
    Private Const _registrySection As String = "HKEY_CURRENT_USER\Software\WeldaVan\WeldaVan CRM 7"
    ''' <summary>
    ''' Maximum number of history entries kept in _autoCompleteSource and read back as PastSearch0
    ''' to PastSearch49.
    ''' </summary>
    Private Const AUTOCOMPLETE_COUNT As Integer = 50
    Private _search As SearchBase
    Private _controlLoaded As Boolean
    Private _customSearchFactory As SearchItemFactory
    ''' <summary>
    ''' Search type built from the selected combo item; the public row and value queries return 0 or
    ''' Nothing while it is unset.
    ''' </summary>
    Private WithEvents _selectedSearchType As SearchType
    Private _currentSearchControl As SearchTypeControl
    Private _autoCompleteSource As AutoCompleteStringCollection

    ''' <summary>
    ''' Newest history entry, put back into the text box whenever a search item is selected.
    ''' </summary>
    Private _lastSearch As String
    ''' <summary>
    ''' Retrieval arguments given to every search item on selection; a non-empty array hides the
    ''' search text box.
    ''' </summary>
    Private _defaultarguments() As Object

    ''' <summary>
    ''' Code given to SetOperatingCompany; an empty code leaves the operating-company combo enabled
    ''' for the user.
    ''' </summary>
    Private _opco As String

    ''' <summary>
    ''' True while a worker search runs, so that a second PerformSearch call aborts it instead of
    ''' starting another.
    ''' </summary>
    Private _searching As Boolean = False
    Private _basicSearchButton As WeldaVan.UI.CRM.Controls.TitleBarControl.TitleBarButton

    ''' <summary>
    ''' Set at the end of the constructor, so OnSizeChanged lays out child controls only after
    ''' InitializeComponent has created them.
    ''' </summary>
    Private ReadOnly _instanceHasInitialised As Boolean = False
    ''' <summary>
    ''' Optional service from SetService; when set, it replaces the search type's own service on
    ''' each selection.
    ''' </summary>
    Private _service As SearchService

    Private _globalArgs() As Object
    Private _multiSelect As Boolean

    ''' <summary>
    ''' Written by the search thread through SetErrorLoading and read by SearchFinished on the UI
    ''' thread; cleared at the start of each search.
    ''' </summary>
    Private _loadingError As Exception

    ''' <summary>
    ''' Adds a title-bar button captioned "Search". It leads to PerformSearch, as the magnifier
    ''' image and the Enter key do.
    ''' </summary>
    Public Sub New()
        IsBaseControl = True
        InitializeComponent()
        _instanceHasInitialised = True

        pbSearch.Image = PSCRM16.icons_dialog_search_16_search_png
        tbMain.pbElement.Image = Nothing
        txtSearch.CompatibilityName = "uo_criteria.sle_quicksearchcriteria"
        ' The caption "Search" is also the key that SetButtonVisible uses later to show or hide
        ' this button.
        _basicSearchButton = TitleBar.AddButton(New WeldaVan.UI.CRM.Controls.TitleBarControl.TitleBarButton(-1, "Search", PSCRM28.icons_dialog_search_28_search_padded_png, 1))

        AddHandler _basicSearchButton.Control.Click, AddressOf BasicSearch_Click

    End Sub

    ''' <summary>
    ''' A call with no arguments stores an empty array, not Nothing.
    ''' </summary>
    Public Sub SetGlobalArgs(ParamArray args() As Object)
        _globalArgs = args
    End Sub

    Public Function GetGlobalsArgs() As Object()
        Return _globalArgs
    End Function

    ''' <summary>
    ''' Has no effect unless multi-select is on and a search type control has been loaded;
    ''' PerformSelectNone follows the same rule.
    ''' </summary>
    Public Sub PerformSelectAll()
        If (_currentSearchControl IsNot Nothing) Then
            If (MultiSelect) Then
                _currentSearchControl.PerformSelectAll()
            End If
        End If
    End Sub

    Public Sub PerformSelectNone()
        If (_currentSearchControl IsNot Nothing) Then
            If (MultiSelect) Then
                _currentSearchControl.PerformSelectNone()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Window handle of the CRM window the control is hosted for; 0 for none (023's designer sets it).
    ''' </summary>
    Public Property ParentHandle As Integer

    ''' <summary>
    ''' The setter raises MultiSelectChanged only on a real change. The value reaches the search
    ''' type control only when a search item is next selected.
    ''' </summary>
    Public Property MultiSelect() As Boolean
        Get
            Return _multiSelect
        End Get
        Set(ByVal value As Boolean)

            If (value = _multiSelect) Then Exit Property
            _multiSelect = value
            RaiseEvent MultiSelectChanged(Me, EventArgs.Empty)
        End Set
    End Property


    ''' <summary>
    ''' Public, so search type code can bubble record changes up through this control.
    ''' </summary>
    Public Sub OnSelectedRecordChanged(ByVal sender As Object, ByVal e As SelectedRecordChangedEventArgs)
        RaiseEvent SelectedRecordChanged(sender, e)
    End Sub


    Protected Overridable Sub OnDrillDown(sender As Object, e As DrillDownEventArgs)
        RaiseEvent DrillDown(Me, e)
    End Sub

    ''' <summary>
    ''' Right-aligns the search combo and lays the text box and its border over the combo's text
    ''' area, so the magnifier and drop-down arrow stay visible. Example: Width 600 and combo width
    ''' 200 give Left 355. A combo height 22 gives a 20×20 magnifier at 555 - 17 - 20 = 518 when the
    ''' scroll bar width is 17. The text box width is then 200 - 20 - 17 + 1 = 164.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        MyBase.OnSizeChanged(e)

        If Not _instanceHasInitialised Then Exit Sub
        cmbSearches.Left = Me.Width - cmbSearches.Width - 45
        pbSearch.Width = cmbSearches.Height - 2
        pbSearch.Height = cmbSearches.Height - 2
        pbSearch.Left = cmbSearches.Right - SystemInformation.VerticalScrollBarWidth - pbSearch.Width


        txtSearch.Left = cmbSearches.Left
        txtSearch.Top = cmbSearches.Top
        txtSearch.Width = cmbSearches.Width - pbSearch.Width - SystemInformation.VerticalScrollBarWidth + 1

        cmbOpCode.Left = cmbSearches.Left - cmbOpCode.Width - 6

        pnlSearchBorder.Left = cmbSearches.Left
        pnlSearchBorder.Top = cmbSearches.Top
    End Sub

    ''' <summary>
    ''' _controlLoaded is set first so that a later SetSearch loads the control itself. If SetSearch
    ''' already ran with a non-empty object type, the control loads here. Any failure is reported
    ''' and closes the control.
    ''' </summary>
    Private Sub SearchControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            _controlLoaded = True
            If Not _search Is Nothing Then
                If _search.GetObjectType <> "" Then
                    LoadSearchControl()
                End If
            End If

            Me.BackColor = Config.ActiveTheme.BackgroundColour

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Me.OnCloseRequested(Nothing)
            Return
        End Try

    End Sub


    ''' <summary>
    ''' While the text box hides the combo, only the magnifier area is hovered, so it stays white.
    ''' With the text box hidden, the whole combo is the trigger and is highlighted.
    ''' </summary>
    Private Sub cmbSearches_MouseEnter(sender As Object, e As EventArgs) Handles cmbSearches.MouseEnter
        If txtSearch.Visible Then
            pbSearch.BackColor = Color.White
        Else
            pbSearch.BackColor = Color.FromArgb(190, 230, 253)
        End If
    End Sub

    Private Sub cmbSearches_MouseLeave(sender As Object, e As EventArgs) Handles cmbSearches.MouseLeave
        pbSearch.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Skips even the base handler in the designer. Moving into a ReportDialog initialises the
    ''' current search type's service with that dialog; the selection handler does the same for
    ''' later selections.
    ''' </summary>
    Protected Overrides Sub OnParentChanged(e As EventArgs)
        If Not Me.DesignMode Then
            MyBase.OnParentChanged(e)
            If TypeOf FindForm() Is ReportDialog Then
                If Not _selectedSearchType Is Nothing Then
                    _selectedSearchType.SearchService.Initialise(CType(FindForm(), WeldaVan.UI.CRM.Search.ReportDialog))
                End If
            End If
        End If
    End Sub

    Public Function GetOperatingCompany() As String
        Return _opco
    End Function


    ''' <summary>
    ''' Builds and activates the search type for the chosen item. The order of steps matters here.
    ''' Default arguments are applied before GetSearchType. The injected service is assigned before
    ''' Initialise. History is loaded before _lastSearch fills the text box. The drill-down service
    ''' is set before its DrillDown event is subscribed. Any failure is reported and closes the
    ''' control.
    ''' </summary>
    Private Sub cmbSearches_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSearches.SelectedIndexChanged

        Try
            Dim item As SearchItem
            item = cmbSearches.SelectedItem
            item.SetDefaultArguments(_defaultarguments)
            Dim objType As SearchType
            objType = item.GetSearchType(Me)

            _selectedSearchType = objType
            If Not _service Is Nothing Then
                objType.SearchService = _service
            End If
            objType.Initialise()

            If TypeOf FindForm() Is ReportDialog Then
                objType.SearchService.Initialise(CType(FindForm(), WeldaVan.UI.CRM.Search.ReportDialog))
            End If


            LoadSearchHistory()


            ' A new drill-down service of the search's configured type is created on every
            ' selection.
            objType.SetDrilldownService(CType(Activator.CreateInstance(_search.DrillDownServiceType), WeldaVan.UI.DataWindow.DrillDownService))

            Dim c As SearchTypeControl = objType.GetSearchTypeControl(True)
            c.Reset()
            c.SetOperatingCompany(CType(cmbOpCode.SelectedValue, Char))

            ' Removing before adding keeps a single subscription when the same control or service
            ' is selected again.
            RemoveHandler c.SearchTriggered, AddressOf pbSearch_Click
            AddHandler c.SearchTriggered, AddressOf pbSearch_Click
            _currentSearchControl = c
            _currentSearchControl.SetMultiSelect(MultiSelect)

            ' Each control is added to the panel once and kept there; switching items brings the
            ' chosen one to the front.
            If Not pnlMain.Controls.Contains(c) Then
                pnlMain.Controls.Add(c)
                c.Dock = DockStyle.Fill
            End If

            c.BringToFront()
            c.Initialise()

            RemoveHandler objType.GetDrilldownService.DrillDown, AddressOf OnDrillDown
            AddHandler objType.GetDrilldownService.DrillDown, AddressOf OnDrillDown

            ' Preset retrieval arguments hide the text box. The magnifier shows while the combo or
            ' the text box is visible, and the title-bar button only when the magnifier is hidden,
            ' so exactly one of the two triggers is on screen.
            Dim showSearchBar As Boolean = objType.ShowSearchTextBox

            If Not _defaultarguments Is Nothing Then
                If _defaultarguments.Length > 0 Then
                    showSearchBar = False
                End If
            End If

            txtSearch.Visible = showSearchBar
            pnlSearchBorder.Visible = showSearchBar
            pbSearch.Visible = cmbSearches.Visible OrElse txtSearch.Visible

            TitleBar.SetButtonVisible("Search", Not pbSearch.Visible)

            ' Report items read "Report". Other items read "<display name> - Search for a record"
            ' when a display name exists, and otherwise keep the previous subtext.
            If (item.ObjectType = "report") Then
                tbMain.SetSubText("Report")
            Else
                If (objType.GetCustomSearch().DisplayName <> "") Then
                    tbMain.SetSubText(objType.GetCustomSearch().DisplayName + " - Search for a record")
                End If
            End If

            pbSearch.BackColor = Color.White
            If _selectedSearchType.ShowSearchTextBox Then

                txtSearch.Text = _lastSearch

                txtSearch.Select()
                txtSearch.SelectAll()
            End If

            ' Searches that are not quick searches show the Advanced element icon in the title
            ' bar.
            If _selectedSearchType.GetCustomSearch().QuickSearch Then
                tbMain.pbElement.Image = Nothing
            Else
                tbMain.pbElement.Image = Resources.ResourceManager.GetImage("system:Icons\Elements\Advanced\Advanced.png", Resources.ResourceManager.ImageSize.Medium)
            End If
            ' Remembers the index so that LoadSearchControl reselects it next time for this object
            ' type.
            Microsoft.Win32.Registry.SetValue(_registrySection & "\Search\" + _search.GetObjectType(), "SelectedIndex", cmbSearches.SelectedIndex)

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Me.OnCloseRequested(Nothing)
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Enter runs the search; Down or Tab moves focus to the results.
    ''' </summary>
    Private Sub txtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearch.KeyDown
        If e.KeyCode = Keys.Return Then
            e.Handled = True
            PerformSearch()
        ElseIf e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Tab Then
            e.Handled = True
            _selectedSearchType.SetFocusOnResults()
        End If
    End Sub

    ''' <summary>
    ''' When the text box has focus, Tab in either direction ends on the results. The base is asked
    ''' to move backward, then focus is placed on the results.
    ''' </summary>
    Protected Overrides Function ProcessTabKey(ByVal forward As Boolean) As Boolean
        If txtSearch.Focused Then
            Dim result As Boolean = MyBase.ProcessTabKey(False)
            _selectedSearchType.SetFocusOnResults()
            Return result
        End If


        Return MyBase.ProcessTabKey(forward)

    End Function
    ''' <summary>
    ''' Marking Return as handled stops the text box from processing that character. Any newline
    ''' sequences already in the text are removed on each key press.
    ''' </summary>
    Private Sub txtSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch.KeyPress
        If e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True
        End If
        txtSearch.Text = Replace(txtSearch.Text, Environment.NewLine, String.Empty)
    End Sub

    Private Sub SearchControl_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Focus()

        If Not _selectedSearchType Is Nothing Then
            If _selectedSearchType.ShowSearchTextBox Then
                txtSearch.Select()
                txtSearch.SelectAll()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Also subscribed to each search type control's SearchTriggered event, so those controls start
    ''' searches through this handler.
    ''' </summary>
    Private Sub pbSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbSearch.Click
        Try
            PerformSearch()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub pbSearch_MouseEnter(sender As Object, e As EventArgs) Handles pbSearch.MouseEnter
        pbSearch.BackColor = Color.FromArgb(190, 230, 253)
    End Sub

    Private Sub pbSearch_MouseLeave(sender As Object, e As EventArgs) Handles pbSearch.MouseLeave
        If txtSearch.Visible Then
            pbSearch.BackColor = Color.White
        Else
            pbSearch.BackColor = Color.FromArgb(190, 230, 253)
        End If
    End Sub

    Private Sub BasicSearch_Click(sender As Object, e As EventArgs)
        PerformSearch()
    End Sub
    ''' <summary>
    ''' Hover handlers hand the sender to the title bar, which does the highlighting.
    ''' </summary>
    Private Sub pbBasicSearch_MouseEnter(sender As Object, e As EventArgs)
        TitleBar.OnControlMouseEnter(CType(sender, Control))
    End Sub

    Private Sub pbBasicSearch_MouseLeave(sender As Object, e As EventArgs)
        TitleBar.OnControlMouseLeave(CType(sender, Control))
    End Sub


    ''' <summary>
    ''' Takes effect only for search items selected after this call.
    ''' </summary>
    Public Sub SetService(ByVal service As SearchService)
        _service = service
    End Sub

    ''' <summary>
    ''' Rebuilds the autocomplete list from up to 50 registry values, trimming each one and skipping
    ''' duplicates. After each read, _lastSearch is set to the list's final element. Because saving
    ''' writes the list in order with the newest entry at the end, that element is the most recent
    ''' search.
    ''' </summary>
    Private Sub LoadSearchHistory()
        _autoCompleteSource = New AutoCompleteStringCollection()

        If Not _selectedSearchType Is Nothing Then
            Dim searchId As String = _selectedSearchType.GetCustomSearch().SearchId
            If searchId = "" Then searchId = "quicksearch"
            For index As Integer = 0 To AUTOCOMPLETE_COUNT - 1
                Dim nextSearchItem As String = Trim(CType(Microsoft.Win32.Registry.GetValue(_registrySection & "\Search\" + _search.GetObjectType & "\" + searchId, "PastSearch" & index, ""), String))
                If Not _autoCompleteSource.Contains(nextSearchItem) Then
                    _autoCompleteSource.Add(nextSearchItem)
                End If

                If _autoCompleteSource.Count > 0 Then
                    _lastSearch = _autoCompleteSource(_autoCompleteSource.Count - 1)
                Else
                    _lastSearch = ""
                End If
            Next
        End If

        txtSearch.AutoCompleteCustomSource = _autoCompleteSource

    End Sub

    ''' <summary>
    ''' Writes the list by position, so PastSearchN follows list order; registry values beyond the
    ''' current count are left unchanged.
    ''' </summary>
    Private Sub SaveSearchHistory()
        Dim searchId As String = _selectedSearchType.GetCustomSearch().SearchId
        If searchId = "" Then searchId = "quicksearch"
        Dim index As Integer
        For index = 0 To _autoCompleteSource.Count - 1
            Microsoft.Win32.Registry.SetValue(_registrySection & "\Search\" + _search.GetObjectType & "\" + searchId, "PastSearch" & index, _autoCompleteSource(index))
        Next
    End Sub

    ''' <summary>
    ''' A repeated search moves to the end as the newest entry. Once the list exceeds 50, the oldest
    ''' entry at index 0 is dropped: 50 entries plus a new one makes 51, then index 0 goes.
    ''' </summary>
    Private Sub SetSearchHistoryItem(ByVal item As String)
        item = Trim(item)
        If _autoCompleteSource.Contains(item) Then
            _autoCompleteSource.Remove(item)
        End If

        _autoCompleteSource.Add(item)

        _lastSearch = item
        If _autoCompleteSource.Count > AUTOCOMPLETE_COUNT Then
            _autoCompleteSource.RemoveAt(0)
        End If


    End Sub

    ''' <summary>
    ''' Selects the combo entry whose Code matches. LoadSearchControl calls this again after
    ''' refilling the combo, so a code set earlier still applies.
    ''' </summary>
    Public Sub SetOperatingCompany(ByVal opco As String)
        _opco = opco
        For Each item As OperatingCompany In cmbOpCode.Items
            If item.Code = opco Then
                cmbOpCode.SelectedItem = item
            End If
        Next

        If opco = "" Then
            cmbOpCode.Enabled = True
        Else
            cmbOpCode.Enabled = False
        End If

    End Sub
    Public Function GetSelectedSearchType() As SearchType
        Return _selectedSearchType
    End Function

    Private Function GetCustomSearchFactory() As SearchItemFactory
        If _customSearchFactory Is Nothing Then
            _customSearchFactory = New SearchItemFactory()
        End If

        Return _customSearchFactory
    End Function

    Private Function GetSearch() As SearchBase
        Return _search
    End Function

    ''' <summary>
    ''' Sets the title and compatibility name. If Load has already fired, the control loads now;
    ''' otherwise Load does it.
    ''' </summary>
    Public Sub SetSearch(ByVal search As SearchBase)
        _search = search
        tbMain.SetTitleImage(_search.GetMainImage())
        tbMain.SetTitleText(_search.GetTitleText(), "Search")


        If (_search.GetObjectType() = "report") Then
            Me.CompatibilityName = "w_sheet_report"
        Else
            Me.CompatibilityName = "w_sheet_list_" & _search.GetObjectType()
        End If


        If _controlLoaded Then
            LoadSearchControl()
        End If

    End Sub

    ''' <summary>
    ''' The operating-company combo shows only with more than two entries and only when the search
    ''' allows it. The search combo is hidden when it has a single item. The remembered index is
    ''' used if it is in range, otherwise 0. Setting SelectedIndex raises SelectedIndexChanged,
    ''' which builds the search type.
    ''' </summary>
    Private Sub LoadSearchControl()

        cmbOpCode.Items.Clear()

        cmbOpCode.Items.AddRange(_search.GetOpCoItems().ToArray())

        If cmbOpCode.Items.Count > 2 Then
            cmbOpCode.Visible = _search.ShowOperatingCompany()

        Else
            cmbOpCode.Visible = False
        End If

        SetOperatingCompany(_opco)

        cmbSearches.Items.AddRange(_search.GetSearchItems().ToArray())

        Dim index As Integer = CType(Microsoft.Win32.Registry.GetValue(_registrySection & "\Search\" + _search.GetObjectType(), "SelectedIndex", 0), Integer)
        If cmbSearches.Items.Count = 1 Then
            cmbSearches.Visible = False
        Else
            cmbSearches.Visible = True
        End If

        If index < cmbSearches.Items.Count Then
            cmbSearches.SelectedIndex = index
        Else
            cmbSearches.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Hook called on the UI thread just before the worker search thread starts.
    ''' </summary>
    Public Overridable Sub PrepareForSearchOffload()

    End Sub

    ''' <summary>
    ''' Works as a toggle. While a search runs, a call aborts it instead of starting a new one. The
    ''' DbCancel message shown is ignored, and any other abort error goes to the outer handler.
    ''' </summary>
    Public Sub PerformSearch()
        Try

            If (_searching) Then
                Try
                    _selectedSearchType.AbortSearch()

                Catch ex As Exception
                    If Not ex.Message.StartsWith("DbCancel was called when no transaction was connected") Then
                        Throw
                    End If
                End Try
                Return
            End If

            ' The stop icon goes on whichever trigger is visible; SearchFinished puts the search
            ' icon back.
            If Not _selectedSearchType Is Nothing Then
                _searching = True
                If _basicSearchButton.Control.Visible Then
                    _basicSearchButton.Control.Image = PSCRM28.icons_dialog_stop_28_stop_padded_png
                Else
                    pbSearch.Image = PSCRM16.icons_dialog_stop_16_stop_png
                End If

                PrepareForSearchOffload()

                ' Control values are read here on the UI thread, because the worker thread must
                ' not touch controls.
                Dim opco As Object = cmbOpCode.SelectedItem
                Dim searchText As String = txtSearch.Text
                ' The worker runs the search and then focuses the results through Invoke. On
                ' failure it logs the error and stores it for SearchFinished. _searching and the
                ' icon are reset only in SearchFinished.
                Dim t As New Thread(Sub()
                                        Try
                                            _loadingError = Nothing
                                            _selectedSearchType.PerformSearch(searchText, CType(opco, OperatingCompany).Code)
                                            Me.Invoke(Sub()
                                                          _selectedSearchType.SetFocusOnResults()
                                                      End Sub)
                                        Catch exc As Exception

                                            Config.GetDataWindowFactory().AppObject.GetLogger().WriteLine(exc.ToString())
                                            Me.SetErrorLoading(exc)
                                        End Try
                                    End Sub)
                t.Name = "Search - Perform Search"
                t.Start()


            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the drill-down value for the loaded control's current row.
    ''' </summary>
    Public Function GetSelectedValue() As DrillDownValue
        If GetSelectedSearchType() Is Nothing Then Return Nothing
        Return GetSelectedSearchType.GetDrilldownService.GetDrillDownValue(GetSelectedSearchType.GetSearchTypeControl(False).GetCurrentRow())
    End Function

    Public Function GetRowCount() As Integer
        If GetSelectedSearchType() Is Nothing Then Return 0
        Return GetSelectedSearchType.GetResultCount()
    End Function

    Public Function CurrentRow() As Integer
        If GetSelectedSearchType() Is Nothing Then Return 0
        Return GetSelectedSearchType.GetSearchTypeControl(False).GetCurrentRow
    End Function

    Public Sub SelectRow(ByVal row As Integer, ByVal selected As Boolean)
        If GetSelectedSearchType() Is Nothing Then Return
        GetSelectedSearchType.GetSearchTypeControl(False).SelectRow(row, selected)
    End Sub

    Public Sub SetSearchText(ByVal text As String)
        txtSearch.Text = text
        txtSearch.SelectAll()
    End Sub

    Public Sub SetRetrievalArguments(args() As Object)
        _defaultarguments = args
    End Sub

    ''' <summary>
    ''' Passes the zoom to the base and to the selected search type.
    ''' </summary>
    Public Overrides Sub SetZoomPercent(zoom As Integer)
        MyBase.SetZoomPercent(zoom)
        _selectedSearchType.SetZoomPercent(zoom)
    End Sub


    ''' <summary>
    ''' Calls itself again on the UI thread when reached from the worker. On success the title shows
    ''' the row count: for example, "Accounts" with 12 rows becomes "Accounts (12)". The text is
    ''' added to history and saved even when an error is reported.
    ''' </summary>
    Friend Sub SearchFinished()
        If Me.InvokeRequired Then
            Me.Invoke(Sub()
                          Me.SearchFinished()
                      End Sub)
            Return
        End If

        If _loadingError IsNot Nothing Then
            ExceptionManager.HandleError(_loadingError)
        Else
            Dim count As Integer = _selectedSearchType.GetResultCount()
            If count > 0 Then
                Me.Text = _search.GetTitleText() + " (" + CStr(_selectedSearchType.GetResultCount()) + ")"
            Else
                Me.Text = _search.GetTitleText()
            End If
        End If
        SetSearchHistoryItem(txtSearch.Text)
        SaveSearchHistory()
        If _selectedSearchType.ShowSearchTextBox Then
            txtSearch.Focus()
            txtSearch.SelectAll()
        End If

        _searching = False
        If _basicSearchButton.Control.Visible Then
            _basicSearchButton.Control.Image = PSCRM28.icons_dialog_search_28_search_padded_png
        Else
            pbSearch.Image = PSCRM16.icons_dialog_search_16_search_png
        End If
    End Sub

    Public Overrides Sub Export(fileName As String, fileType As Sybase.DataWindow.FileSaveAsType, showDialog As Boolean)
        _selectedSearchType.Export(fileName, fileType, showDialog)
    End Sub


    ''' <summary>
    ''' Only HTML and Excel types are accepted; any other type throws before a file is written. The
    ''' temporary file name joins the title, the current time on a 12-hour clock with AM/PM, and the
    ''' suffix. The file is marked read-only after export, and only Excel is launched.
    ''' </summary>
    Public Overrides Sub SendTo(title As String, fileType As FileSaveAsType, application As Enumerations.SendToApplication)
        Dim suff As String = ""

        Select Case (fileType)
            Case FileSaveAsType.HTML, FileSaveAsType.HTML40Table
                suff = ".html"
            Case FileSaveAsType.Excel
                suff = ".xls"
            Case Else
                Throw New NotSupportedException()
        End Select

        Dim fileName As String = String.Format("{0}-{1:yyyy-MM-dd_hh-mm-ss-tt}{2}", title, DateTime.Now, suff)
        fileName = Path.Combine(Path.GetTempPath(), fileName)

        Export(fileName, fileType, False)

        Dim info As New FileInfo(fileName)
        info.Attributes = FileAttributes.ReadOnly Or info.Attributes

        Select Case (application)
            Case Enumerations.SendToApplication.Excel
                Process.Start("excel", """" & fileName & """")
        End Select

    End Sub

    Public Overrides Sub Print()
        _selectedSearchType.Print()
    End Sub

    Public Overrides Sub Reload()
        PerformSearch()
    End Sub

    Friend Sub SetErrorLoading(ex As Exception)
        _loadingError = ex
    End Sub

    Public Sub FocusTextBox()
        txtSearch.Focus()
    End Sub

    ''' <summary>
    ''' Uses the search's main image at small size as the form icon, and shows a message when that
    ''' resource is missing.
    ''' </summary>
    Public Overrides Sub Initialise(ai_handle As Integer)
        MyBase.Initialise(ai_handle)
        Dim icon As System.Drawing.Bitmap = CType(Resources.ResourceManager.GetImage(_search.GetMainImage(), Resources.ResourceManager.ImageSize.Small), System.Drawing.Bitmap)
        If icon Is Nothing Then
            MsgBox("Cannot set form icon because resource " & _search.GetMainImage & " is not found")
        Else
            Me.Icon = icon
        End If
    End Sub

    ''' <summary>
    ''' These overrides pass straight through to the base class.
    ''' </summary>
    Public Overrides Sub RedrawControl()
        MyBase.RedrawControl()
    End Sub

    Public Overrides Sub TriggerShown()
        MyBase.TriggerShown()
    End Sub

    Public Overloads Overrides Sub SendMessage(messageId As Integer, Optional wparam As Integer = 0)
        MyBase.SendMessage(messageId, wparam)
    End Sub

    Public Overrides Function AllowClose() As Boolean
        Return MyBase.AllowClose()
    End Function

    Public Overrides Sub TriggerClose()
        MyBase.TriggerClose()
    End Sub

    Public Overrides Sub TriggerActivate()
        MyBase.TriggerActivate()
    End Sub

    Public Overrides Sub TriggerDeactivate()
        MyBase.TriggerDeactivate()
    End Sub
End Class
End Namespace
