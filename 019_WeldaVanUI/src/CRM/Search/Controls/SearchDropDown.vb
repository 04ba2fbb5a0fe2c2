' A custom-drawn search box that combines a text box, a drop-down list of search items and a
' button that switches between search and stop. Selecting an item decides whether free-text entry
' is shown, loads that item's search history from the registry into auto-complete, and stores the
' index in the registry. SearchClicked and StopClicked can be cancelled by handlers; otherwise
' StartSearch and StopSearch toggle the _searching flag, which blocks the drop-down and swaps the
' button image. Selecting an item relies on SetSearch having been called first, because registry
' paths use _search. Progress is drawn as a bar along the bottom edge.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Microsoft.Win32

Namespace CRM.Search.Controls
<Designer(GetType(SearchDropDownDesigner))>
<DefaultEvent("SearchClicked")>
Public Class SearchDropDown

#Region " Members "

    ''' <summary>
    ''' Most recent history term; set by LoadSearchHistory and SetSearchHistoryItem, and copied into
    ''' the text box when a free-text item is selected.
    ''' </summary>
    Private _lastSearch As String
    ''' <summary>
    ''' Auto-complete list that doubles as the search history, ordered oldest first; Nothing when
    ''' the selected item does not allow free text, which is how StartSearch knows to skip saving
    ''' history.
    ''' </summary>
    Private _autoCompleteSource As AutoCompleteStringCollection
    ''' <summary>
    ''' Cap on stored history entries, and also the number of registry values LoadSearchHistory
    ''' reads.
    ''' </summary>
    Private Const AUTOCOMPLETE_COUNT As Integer = 50
    ''' <summary>
    ''' Base registry path; the object type and then the search id (or "quicksearch") are appended
    ''' to form per-search subkeys.
    ''' </summary>
    Private Const REGISTRY_SECTION As String = "HKEY_CURRENT_USER\Software\WeldaVan\WeldaVan CRM 7\Search\"

    Private _dropDownVisible As Boolean
    ''' <summary>
    ''' Created lazily through DropDownForm and reset to Nothing when the form closes, so the next
    ''' access builds a fresh form.
    ''' </summary>
    Private _dropDown As SearchDropDownForm
    ''' <summary>
    ''' True between StartSearch and StopSearch; it decides whether the button starts or stops a
    ''' search, and it blocks ShowDropDown.
    ''' </summary>
    Private _searching As Boolean
    Private _searchItems As New List(Of SearchItem)
    Private _search As SearchBase
    ''' <summary>
    ''' Index into _searchItems, or -1 when SelectedIndex was given a value past the end of the
    ''' list.
    ''' </summary>
    Private _selectedIndex As Integer
    ''' <summary>
    ''' Kept within MIN_PROGRESS..MAX_PROGRESS by the Progress setter.
    ''' </summary>
    Private _progress As Integer

    Private Const MIN_PROGRESS As Integer = 0
    Private Const MAX_PROGRESS As Integer = 100
    ''' <summary>
    ''' Pixel height of the progress bar drawn along the bottom edge.
    ''' </summary>
    Private Const PROGBAR_HEIGHT As Integer = 4

    Private _borderPen As Pen
    Private _progressBrush As Brush
    Private _textBrush As Brush

#Region " Public Events "

    Public Event SearchClicked As EventHandler(Of CancelEventArgs)
    Public Event StopClicked As EventHandler(Of CancelEventArgs)
    Public Event SelectedSearchItemChanged As EventHandler

#End Region

#End Region

#Region " Methods "

#Region " Constructor "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.BorderStyle = BorderStyle.None

        ' Full custom painting with double buffering, plus a repaint on resize so the border and
        ' the progress bar follow the size.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)

        _borderPen = New Pen(Color.FromKnownColor(KnownColor.ActiveBorder))
        _progressBrush = New SolidBrush(Color.LimeGreen)
        _textBrush = New SolidBrush(Color.Black)

        pctSearchStop.Image = WeldaVan.UI.Resources.PSCRM16.icons_dialog_search_16_search_png

    End Sub

#End Region

#Region " Raise Events "

    ''' <summary>
    ''' A handler can set e.Cancel to keep the search from starting; otherwise StartSearch runs
    ''' after the event.
    ''' </summary>
    Protected Overridable Sub OnSearchClicked(e As CancelEventArgs)
        RaiseEvent SearchClicked(Me, e)
        If Not e.Cancel Then StartSearch()
    End Sub

    ''' <summary>
    ''' A handler can set e.Cancel to keep the search running; otherwise StopSearch runs after the
    ''' event.
    ''' </summary>
    Protected Overridable Sub OnStopClicked(e As CancelEventArgs)
        RaiseEvent StopClicked(Me, e)
        If Not e.Cancel Then StopSearch()
    End Sub

    Protected Overridable Sub OnSelectedSearchItemChanged(e As EventArgs)
        RaiseEvent SelectedSearchItemChanged(Me, e)
    End Sub

#End Region

#Region " Event Handlers "

    Protected Overrides Sub OnBackColorChanged(e As EventArgs)
        Try
            MyBase.OnBackColorChanged(e)
            txtSearch.BackColor = BackColor
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The text box is made read-only rather than disabled; while disabled, the child backgrounds
    ''' use the system Control colour, matching the background OnPaint clears to.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(e As EventArgs)
        Try
            MyBase.OnEnabledChanged(e)
            txtSearch.ReadOnly = Not Enabled
            If Not Enabled Then
                txtSearch.BackColor = Color.FromKnownColor(KnownColor.Control)
                pctDropDown.BackColor = Color.FromKnownColor(KnownColor.Control)
                pctSearchStop.BackColor = Color.FromKnownColor(KnownColor.Control)
            Else
                txtSearch.BackColor = BackColor
                pctDropDown.BackColor = BackColor
                pctSearchStop.BackColor = BackColor
            End If

            Me.Invalidate()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Try
            MyBase.OnPaint(e)

            e.Graphics.Clear(If(Enabled, BackColor, Color.FromKnownColor(KnownColor.Control)))

            ' When the text box is hidden because the item does not allow free text, the item's
            ' display name is drawn at the same position instead.
            If Not txtSearch.Visible AndAlso SelectedSearch IsNot Nothing Then
                e.Graphics.DrawString(SelectedSearch.DisplayName, Font, _textBrush, txtSearch.Location)
            End If

            If Progress > MIN_PROGRESS Then
                ' The bar spans the width not taken by the two picture boxes. For example, Width
                ' 200, pictures 20 each and Progress 50 give 50/100*160 = 80 pixels.
                Dim totalWidth As Integer = Width - pctDropDown.Width - pctSearchStop.Width
                e.Graphics.FillRectangle(_progressBrush, 0, Height - PROGBAR_HEIGHT, CInt(Progress / MAX_PROGRESS * totalWidth), PROGBAR_HEIGHT)
            End If
            ' The border is drawn last so it sits over the bar; 1 is subtracted so the right and
            ' bottom edges fall inside the client area.
            e.Graphics.DrawRectangle(_borderPen, 0, 0, ClientRectangle.Width - 1, ClientRectangle.Height - 1)

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        Try
            MyBase.OnClick(e)
            ShowDropDown()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The drop-down is closed before base Leave processing, so it does not stay open once focus
    ''' moves elsewhere.
    ''' </summary>
    Protected Overrides Sub OnLeave(e As EventArgs)
        Try
            HideDropDown()
            MyBase.OnLeave(e)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnFontChanged(e As EventArgs)
        Try
            MyBase.OnFontChanged(e)
            txtSearch.Font = Font
            AdjustHeight()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        Try
            MyBase.OnHandleCreated(e)
            AdjustHeight()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnPaddingChanged(e As EventArgs)
        Try
            MyBase.OnPaddingChanged(e)
            AdjustHeight()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub DropDown_Shown(sender As Object, e As EventArgs)
        Try
            _dropDownVisible = True
            pctDropDown.Focus()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs both when the user closes the list and when HideDropDown closes it. The index and
    ''' result are read before the reference is cleared, and the index is applied only for an OK
    ''' result.
    ''' </summary>
    Private Sub DropDown_FormClosed(sender As Object, e As EventArgs)
        Try
            If _dropDown Is Nothing Then Exit Sub

            SyncLock _dropDown
                ' Store SelectedIndex and DialogResult for later
                Dim newIndex As Integer = _dropDown.SelectedIndex
                Dim result As DialogResult = _dropDown.DialogResult

                ' With the field cleared, DropDownForm builds a new form on its next use.
                _dropDown = Nothing
                _dropDownVisible = False

                ' Get data from form based on DialogResult
                If result = DialogResult.OK Then SelectedIndex = newIndex
            End SyncLock
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub pctDropDown_Click(sender As Object, e As EventArgs) Handles pctDropDown.Click
        Try
            If DropDownVisible Then
                HideDropDown()
            Else
                ShowDropDown()
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub pctSearchStop_Click(sender As Object, e As EventArgs) Handles pctSearchStop.Click
        Try
            Dim args As New CancelEventArgs(False)
            ' While searching, the button acts as stop, otherwise as search; a cancelled event
            ' leaves the state unchanged.
            If _searching Then
                OnStopClicked(args)
                If Not args.Cancel Then StopSearch()
            Else
                OnSearchClicked(args)
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub txtSearchText_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                ' Enter is kept from reaching the text box and does the same as clicking the
                ' button.
                e.SuppressKeyPress = True
                If _searching Then
                    OnStopClicked(New CancelEventArgs())
                Else
                    OnSearchClicked(New CancelEventArgs())
                End If
            End If
            ' Every key from the text box is forwarded to the control's own KeyDown, so
            ' subscribers also see keys typed into the box.
            OnKeyDown(e)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
    End Sub

#End Region

#Region " Public "

    ''' <summary>
    ''' AddRange appends, so a second call adds the new items after the existing ones.
    ''' </summary>
    Public Sub SetSearch(search As SearchBase)
        _search = search
        _searchItems.AddRange(_search.GetSearchItems())
    End Sub

    Public Sub ShowDropDown()
        ' If DropDownForm isn't disposed, show it.
        ' If DropDownForm is being closed, reshow it.
        SyncLock DropDownForm
            ' No drop-down while a search runs; StartSearch also hides any open one.
            If _searching Then Exit Sub

            ' The form is shown first, then sized and placed in screen coordinates just below the
            ' control's bottom edge.
            DropDownForm.Show()
            DropDownForm.Width = Width
            DropDownForm.Location = PointToScreen(New Point(0, Height))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Close raises FormClosed, which reads the form's choice and clears _dropDown. The local
    ''' variable still lets Dispose reach the form. Exceptions from closing are swallowed.
    ''' </summary>
    Public Sub HideDropDown()
        If _dropDown Is Nothing Then Exit Sub

        SyncLock _dropDown
            Try
                Dim form As SearchDropDownForm = _dropDown
                form.Close()
                form.Dispose()
                _dropDown = Nothing
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' The drop-down stays closed and disabled while searching; when free text is allowed, the term
    ''' is recorded and written to the registry as the search starts.
    ''' </summary>
    Public Sub StartSearch()
        ' Repeated starts are ignored until StopSearch runs.
        If _searching Then Exit Sub
        HideDropDown()
        pctSearchStop.Image = WeldaVan.UI.Resources.PSCRM16.icons_dialog_stop_16_stop_png
        pctDropDown.Enabled = False
        _searching = True
        ' History is kept only when the selected item allows free text, because
        ' _autoCompleteSource is Nothing otherwise.
        If _autoCompleteSource IsNot Nothing Then
            SetSearchHistoryItem(txtSearch.Text)
            SaveSearchHistory()
        End If
    End Sub

    ''' <summary>
    ''' Unlike StartSearch there is no guard, so calling it while idle just resets the same state.
    ''' </summary>
    Public Sub StopSearch()
        _searching = False
        pctDropDown.Enabled = True
        pctSearchStop.Image = WeldaVan.UI.Resources.PSCRM16.icons_dialog_search_16_search_png
    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' Free text (result True) requires an index of 0 or more, an item not in query mode, no
    ''' retrieval-arguments report, and either a quick search or a main report taking exactly one
    ''' retrieval argument. For example, a non-quick item whose report takes two arguments hides the
    ''' text box and clears the history.
    ''' </summary>
    Private Sub SetSelectedSearchItem(index As Integer)

        _selectedIndex = index

        Dim result As Boolean = False

        If index >= 0 AndAlso Not SelectedSearch.QueryMode AndAlso
           String.IsNullOrWhiteSpace(SelectedSearch.RetrievalArgumentsReport) Then

            ' Check if QuickSearch
            If SelectedSearch.QuickSearch Then
                result = True
            Else
                ' If Not QuickSearch, grab retrieval arguments,
                ' and look to see if there's only one source column.
                Using ds As New WeldaVan.DataWindow.DataStore(SelectedSearch.MainReport, App.SharedInstance)
                    Dim args As IList(Of Object) = ds.GetRetrievalArguments()
                    If args IsNot Nothing AndAlso args.Count = 1 Then
                        result = True
                    End If
                End Using
            End If
        End If
        SetTextBoxVisible(result)
        If result Then
            ' History is loaded first so _lastSearch is filled before it goes into the text box.
            LoadSearchHistory()
            txtSearch.Text = _lastSearch
        Else
            _autoCompleteSource = Nothing
        End If

        ' The index is remembered per object type, and is written even when it is -1.
        Registry.SetValue(REGISTRY_SECTION & _search.GetObjectType(), "SelectedIndex", _selectedIndex)

        OnSelectedSearchItemChanged(EventArgs.Empty)
    End Sub

    Private Sub SetTextBoxVisible(visible As Boolean)
        txtSearch.Visible = visible
        If visible Then
            txtSearch.Focus()
            txtSearch.SelectAll()
        End If
        Invalidate()
    End Sub

    Private Sub AdjustHeight()
        ' Height comes from the font line height plus four border widths, 3 pixels and the
        ' vertical padding. For example, font height 15, border 1 and padding 2+2 give 15+4+3+4 =
        ' 26.
        Height = Font.GetHeight + SystemInformation.BorderSize.Height * 4 + 3 + Padding.Top + Padding.Bottom
        ' Centres the text box vertically; the result is converted to an Integer when assigned.
        txtSearch.Top = Height / 2 - txtSearch.Height / 2
    End Sub

    Private Sub LoadSearchHistory()
        _autoCompleteSource = New AutoCompleteStringCollection
        If SelectedSearch IsNot Nothing Then
            Dim tmp As String = SelectedSearch.SearchId
            ' Items with an empty search id share the "quicksearch" subkey.
            If tmp = String.Empty Then tmp = "quicksearch"
            Dim itemStr As String

            For i As Integer = 0 To AUTOCOMPLETE_COUNT - 1
                ' A missing value comes back as an empty string, which the Contains check admits
                ' only once. _lastSearch is set after each read to whichever entry was added last.
                itemStr = Trim(Registry.GetValue(REGISTRY_SECTION & _search.GetObjectType() & "\" & tmp, "PastSearch" & i.ToString(), ""))
                If Not _autoCompleteSource.Contains(itemStr) Then _autoCompleteSource.Add(itemStr)
                If _autoCompleteSource.Count > 0 Then
                    _lastSearch = _autoCompleteSource(_autoCompleteSource.Count - 1)
                Else
                    _lastSearch = String.Empty
                End If
            Next
        End If

        txtSearch.AutoCompleteCustomSource = _autoCompleteSource
    End Sub

    Private Sub SaveSearchHistory()
        Dim tmp As String = SelectedSearch.SearchId
        If tmp = String.Empty Then tmp = "quicksearch"

        ' Writes entries in list order, oldest first; registry values beyond the current count are
        ' left as they are.
        For i As Integer = 0 To _autoCompleteSource.Count - 1
            Registry.SetValue(REGISTRY_SECTION & _search.GetObjectType() & "\" & tmp, "PastSearch" & i.ToString(), _autoCompleteSource(i))
        Next
    End Sub

    ''' <summary>
    ''' An existing term is moved to the end, so the list stays ordered oldest to newest without
    ''' duplicates. Past AUTOCOMPLETE_COUNT, the oldest entry at index 0 is dropped; for example, 50
    ''' entries plus a new term make 51, and the first is removed.
    ''' </summary>
    Private Sub SetSearchHistoryItem(item As String)
        item = Trim(item)

        If _autoCompleteSource.Contains(item) Then _autoCompleteSource.Remove(item)
        _autoCompleteSource.Add(item)

        _lastSearch = item

        If _autoCompleteSource.Count > AUTOCOMPLETE_COUNT Then
            _autoCompleteSource.RemoveAt(0)
        End If
    End Sub

#End Region

#End Region

#Region " Properties "

    Public ReadOnly Property DropDownVisible As Boolean
        Get
            Return _dropDownVisible
        End Get
    End Property

    ''' <summary>
    ''' Builds a new form when there is none or the last one was disposed, attaching the Shown and
    ''' FormClosed handlers each time.
    ''' </summary>
    Private ReadOnly Property DropDownForm As SearchDropDownForm
        Get
            If _dropDown Is Nothing OrElse _dropDown.IsDisposed Then
                _dropDown = New SearchDropDownForm(Me)
                AddHandler _dropDown.Shown, AddressOf DropDown_Shown
                AddHandler _dropDown.FormClosed, AddressOf DropDown_FormClosed
            End If
            Return _dropDown
        End Get
    End Property

    Public ReadOnly Property SearchItems As List(Of SearchItem)
        Get
            Return _searchItems
        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <System.ComponentModel.Browsable(False)>
    Public Property SelectedSearch As SearchItem
        Get
            ' Reads straight from the list, so _selectedIndex must be a valid index when this is
            ' read.
            Return _searchItems(_selectedIndex)
        End Get
        Set(value As SearchItem)
            ' Setting this skips SetSelectedSearchItem, so there is no registry write, no history
            ' load and no change event; an item not in the list gives -1.
            _selectedIndex = _searchItems.IndexOf(value)
        End Set
    End Property

    Public Property Progress As Integer
        Get
            Return _progress
        End Get
        Set(value As Integer)
            If value < MIN_PROGRESS Then value = MIN_PROGRESS
            If value > MAX_PROGRESS Then value = MAX_PROGRESS
            _progress = value
            Invalidate()
        End Set
    End Property

    Public Property SearchText As String
        Get
            Return txtSearch.Text
        End Get
        Set(value As String)
            txtSearch.Text = value
            txtSearch.SelectAll()
        End Set
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectedIndex As Integer
        Get
            Return _selectedIndex
        End Get
        Set(value As Integer)
            ' Values at or past the count become -1; negative values pass through unchanged.
            If _searchItems.Count <= value Then value = -1
            SetSelectedSearchItem(value)
        End Set
    End Property

    Public ReadOnly Property [TextBox] As TextBox
        Get
            Return txtSearch
        End Get
    End Property

#End Region

End Class
End Namespace
