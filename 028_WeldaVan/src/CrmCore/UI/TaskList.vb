' Shows up to 25 recall rows from a report as a docked, sortable list of item controls, optionally
' grouped into Overdue, Today and Upcoming sections. RefreshList queries the report under a lock,
' builds a fresh set of TaskListItem controls and hands them to Populate, which swaps them into
' the panel in the chosen order; the sort menu handlers call Populate again without querying. Auto
' refresh starts only when Initialise or the menu turns it on, and its background thread then
' calls RefreshList on the UI thread about once a minute. Sort field, direction, upcoming
' visibility, due time display and auto refresh are read from and saved to the user profile under
' the TaskList section. Clicks on items become event messages for the host's event manager, and a
' double click opens the underlying record.
Imports System.Threading
Imports System.ComponentModel

Namespace CrmCore.UI
Public Class TaskList
    ''' <summary>
    ''' Member names must match the Tag text of the sort menu items and the saved SortBy profile
    ''' value, because both are converted with Enum.Parse.
    ''' </summary>
    Private Enum SortByField
        Forename
        Surname
        DivisionName
        Description
        ObjectType
        Due
    End Enum

    ''' <summary>
    ''' Lock object held for the whole of RefreshList so two refreshes never interleave.
    ''' </summary>
    Private _syncRoot As New Object
    ''' <summary>
    ''' Created on the first refresh and reused afterwards; TriggerEvent and the double click
    ''' handler read its name, XML and state, so they expect a refresh to have run first.
    ''' </summary>
    Private _report As DataWindow.DataStore
    ''' <summary>
    ''' Time of the last completed retrieve; MinValue lets the first call pass the 500 ms throttle.
    ''' </summary>
    Private _lastRefresh As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Currently selected item, cleared in Populate when that control is disposed.
    ''' </summary>
    Private _lastSelected As TaskListItem
    ''' <summary>
    ''' Item controls built by the latest RefreshList; Populate and the menu handlers work from this
    ''' list, so it is Nothing until the first refresh.
    ''' </summary>
    Private _items As List(Of TaskListItem)
    Private _sortBy As SortByField = SortByField.DivisionName
    Private _sortByDirection As ListSortDirection
    Private _appProfile As AppProfile
    Private _autoRefresh As Boolean
    ''' <summary>
    ''' Set before the refresh thread starts and cleared when it exits, so a new thread is started
    ''' only when the previous one has finished.
    ''' </summary>
    Private _threadRunning As Boolean = False
    Private _showUpcoming As Boolean

    Public Property AutoRefresh As Boolean
        Get
            Return _autoRefresh
        End Get
        Set(value As Boolean)
            ' Only a change acts; switching off just clears the flag, and the running thread sees
            ' it within a second and leaves its loop.
            If _autoRefresh <> value Then
                _autoRefresh = value
                If value Then
                    If Not _threadRunning Then
                        _threadRunning = True
                        ' A background thread does not keep the process alive when the application
                        ' exits.
                        Dim refreshThread As New Thread(AddressOf RefreshThreadProc) With {.Name = "Task List Auto Refresh", .IsBackground = True}
                        refreshThread.Start()
                    End If
                End If
            End If
        End Set
    End Property

    Public Property ShowUpcoming As Boolean
        Get
            Return _showUpcoming
        End Get
        Set(value As Boolean)
            If value <> _showUpcoming Then
                _showUpcoming = value
                ' Compares the full date and time with Now, so an item due later today is hidden
                ' or shown too, while items already past are untouched.
                For Each item In pnlList.Controls.OfType(Of TaskListItem).Where(Function(t) t.Due > Now())
                    item.Visible = _showUpcoming
                Next

                ' The Upcoming separator exists only when Populate grouped by due date, and it is
                ' found by its caption, so the text passed to AddSeparator must stay the same.
                If _sortBy = SortByField.Due Then
                    Dim upcomingLbl = pnlList.Controls.OfType(Of Label).FirstOrDefault(Function(lbl) lbl.Text = "Upcoming")
                    If upcomingLbl IsNot Nothing Then
                        upcomingLbl.Visible = _showUpcoming
                    End If
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property CustomContextMenu As ContextMenuStrip
        Get
            Return ctxMenu
        End Get
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _appProfile = New AppProfile(App.SharedInstance)

        'Sort By
        Dim sortBySetting As String = _appProfile.GetProfileSetting("TaskList", "SortBy", Nothing)
        ' A missing saved value falls back to sorting by due date; Enum.Parse throws on an unknown
        ' name, and the Catch turns that into the same default.
        Try
            If String.IsNullOrWhiteSpace(sortBySetting) Then
                _sortBy = SortByField.Due
            Else
                _sortBy = CType([Enum].Parse(GetType(SortByField), sortBySetting), SortByField)
            End If
        Catch ex As Exception

            _sortBy = SortByField.Due
        End Try

        'Sort Direction
        Dim sortDirectionSetting As String = _appProfile.GetProfileSetting("TaskList", "Sort", Nothing)
        ' Same fallback scheme for the direction, defaulting to Descending.
        Try
            If String.IsNullOrWhiteSpace(sortDirectionSetting) Then
                _sortByDirection = ListSortDirection.Descending
            Else
                _sortByDirection = CType([Enum].Parse(GetType(ListSortDirection), sortDirectionSetting), ListSortDirection)
            End If
        Catch ex As Exception
            _sortByDirection = ListSortDirection.Descending
        End Try

        ' Checks the menu item whose Tag equals the enum name; every item in this drop-down needs
        ' a non-null Tag or ToString throws here.
        For Each sortItem As ToolStripMenuItem In SortByToolStripMenuItem.DropDownItems
            If sortItem.Tag.ToString() = _sortBy.ToString() Then
                sortItem.Checked = True
            End If
        Next

        If _sortByDirection = ListSortDirection.Ascending Then
            AscendingToolStripMenuItem.Checked = True
        Else
            DescendingToolStripMenuItem.Checked = True
        End If

        ' Defaults to showing upcoming items; RefreshList reads the resulting flag later to create
        ' future items hidden.
        ShowUpcoming = "1".Equals(_appProfile.GetProfileSetting("TaskList", "ShowUpcoming", "1"))
        ShowUpcomingToolStripMenuItem.Checked = _showUpcoming

        llblShowAllRecalls.LinkColor = WeldaVan.UI.Config.ActiveTheme.TitleForegroundColour
    End Sub

    ''' <summary>
    ''' Turns auto refresh on from the saved profile value, default on, which starts the refresh
    ''' thread; the constructor does not do this.
    ''' </summary>
    Public Sub Initialise()
        AutoRefresh = "1".Equals(_appProfile.GetProfileSetting("TaskList", "AutoRefresh", "1"))
        AutoRefreshToolStripMenuItem.Checked = _autoRefresh
    End Sub

    ''' <summary>
    ''' Runs on the background thread: waits for the cache manager to exist, then counts one-second
    ''' sleeps and refreshes on every 60th, stopping when a stop is requested or auto refresh is
    ''' turned off.
    ''' </summary>
    Private Sub RefreshThreadProc()
        Try

            Dim i As Integer = 0
            ' Polls once a second until the cache manager is set, because the loop below reads its
            ' StopRequested flag.
            While Globals.CacheManager Is Nothing AndAlso _autoRefresh
                Thread.Sleep(1000) ' Avoid race condition.
            End While

            While Not Globals.CacheManager.StopRequested AndAlso _autoRefresh
                i += 1
                ' Sixty one-second sleeps give roughly a one-minute interval, plus the time each
                ' refresh takes.
                If i >= 60 Then
                    ' The control may have been disposed by this point.
                    If Me.FindForm() IsNot Nothing Then
                        ' Invoke runs RefreshList on the UI thread and waits for it, as it creates
                        ' and adds controls.
                        Me.Invoke(New MethodInvoker(AddressOf RefreshList))
                    End If

                    i = 0
                End If

                Thread.Sleep(1000)
            End While
        Catch ex As Exception
            ' Any failure ends the thread; the error is logged rather than shown, and the running
            ' flag below is still cleared.
            App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
        End Try

        _threadRunning = False
    End Sub

    ''' <summary>
    ''' Requeries the report and rebuilds the item list, then calls Populate; a call within 500 ms
    ''' of the last completed retrieve returns at once, e.g. a call 0.2 s after one is skipped.
    ''' </summary>
    Public Sub RefreshList()
        Try
            SyncLock _syncRoot
                If (DateTime.Now - _lastRefresh).TotalMilliseconds < 500 Then
                    Return
                End If

                Dim useInstalledReport As Boolean

                ' On the first call only, picks the report: the last entry of the semicolon
                ' separated library list is searched for a custom recall list object, otherwise
                ' the built-in overdue list is used.
                If _report Is Nothing Then
                    Using Installation As New WeldaVan.Configuration.Installation(App.SharedInstance)
                        Dim libs As String = Installation.GetCrmLibraryList()
                        Dim customLib As String = Split(libs, ";").LastOrDefault()

                        ' An empty library list gives an empty last entry, which skips the search.
                        If customLib <> "" Then
                            Dim entries = Sybase.DataWindow.Utility.GetDataWindowObjectEntries(customLib)
                            If entries.FirstOrDefault(Function(x) x.Name = "br_system_recall_list") IsNot Nothing Then
                                _report = New DataWindow.DataStore("br_system_recall_list", App.SharedInstance)
                                useInstalledReport = True
                            End If
                        End If
                    End Using

                    If _report Is Nothing Then
                        _report = New DataWindow.DataStore("d_list_recall_overdue", App.SharedInstance)
                    End If
                End If

                _report.Retrieve()

                If useInstalledReport Then
                    _report.ClearSort()
                    _report.AddSort("recalldate", Database.SortDirection.Descending)
                    _report.ApplySort()
                End If

                ' Stamped before the items are built, so the throttle counts from the retrieve.
                _lastRefresh = DateTime.Now
                _items = New List(Of TaskListItem)

                ' Report rows are 1-based; at most 25 become items, and Populate compares RowCount
                ' with the item count to show the "+" and the show-all link.
                For i As Integer = 1 To Math.Min(_report.RowCount, 25)
                    ' Each row has its own Try, so a bad row is reported and left out while the
                    ' rest still load.
                    Try
                        Dim item As New TaskListItem

                        Dim surname As String = _report.GetItem(i, "surname")
                        Dim forename As String = _report.GetItem(i, "forename")

                        item.Surname = surname
                        item.Forename = forename

                        ' ContactInfo is assembled as "surname, forename of division", dropping
                        ' each separator whose neighbour is blank; e.g. a blank surname with
                        ' forename F and division D gives "F of D", and both names blank gives
                        ' just "D".
                        If Not String.IsNullOrWhiteSpace(surname) Then
                            item.ContactInfo = surname
                        End If

                        If Not String.IsNullOrWhiteSpace(forename) Then
                            If Not String.IsNullOrWhiteSpace(item.ContactInfo) Then
                                item.ContactInfo += ", "
                            End If
                            item.ContactInfo += forename
                        End If

                        item.DivisionName = _report.GetItem(i, "divname")
                        If Not String.IsNullOrWhiteSpace(item.ContactInfo) Then item.ContactInfo += " of "
                        item.ContactInfo += item.DivisionName

                        item.RowNumber = i
                        item.Description = _report.GetItem(i, "lead_desc")
                        Try
                            ' Colour comes from the row's red, green and blue columns; a null,
                            ' non-numeric or out-of-range value makes the conversion or FromArgb
                            ' throw, and the item falls back to Transparent.
                            item.Highlight = Drawing.Color.FromArgb(CInt(_report.GetItem(i, "red")), CInt(_report.GetItem(i, "green")), CInt(_report.GetItem(i, "blue")))
                        Catch ex As Exception
                            item.Highlight = Drawing.Color.Transparent
                        End Try
                        Try
                            ' A missing image is logged and the item is kept without one.
                            item.Image = WeldaVan.UI.Resources.ResourceManager.GetImage(_report.GetItem(i, "objectimage"))
                        Catch ex As Exception
                            App.SharedInstance.GetLogger().WriteLine(ex.ToString())
                        End Try
                        item.DueDate = _report.GetItemDate(i, "recalldate")
                        item.ObjectId = _report.GetItem(i, "objectid")
                        item.ObjectType = _report.GetItem(i, "objecttype")
                        ' The time is set only when the column is not null, so items without one
                        ' leave DueTime unset.
                        If Not _report.IsItemNull(i, "recalltime") Then item.DueTime = CType(_report.GetItemTime(i, "recalltime"), Date?)
                        ' Dock Top stacks the items vertically, and Populate's ordering depends on
                        ' it.
                        item.Dock = DockStyle.Top
                        ' The ShowTime setting is reread for every row, and the menu check mark is
                        ' synced to it each time.
                        If _appProfile.GetProfileSetting("TaskList", "ShowTime", "0") = "1" Then
                            item.ShowTime = True
                            ShowDueTimeToolStripMenuItem.Checked = True
                        Else
                            ShowDueTimeToolStripMenuItem.Checked = False
                        End If

                        ' With upcoming hidden, an item due after the current moment is created
                        ' invisible, matching what the ShowUpcoming setter does.
                        If Not _showUpcoming Then
                            If item.Due > Now() Then
                                item.Visible = False
                            End If
                        End If

                        _items.Add(item)

                        ' Handlers attach only after the item is in the list, so an item whose
                        ' setup throws is never wired.
                        AddHandler item.Selected, AddressOf Item_Selected
                        AddHandler item.Click, AddressOf Item_Click
                        AddHandler item.DoubleClick, AddressOf Item_DoubleClick
                    Catch ex As Exception
                        WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
                    End Try
                Next

                ' Populate runs inside the lock so the list it reads cannot be replaced by another
                ' refresh midway.
                Populate()
            End SyncLock
        Catch ex As Exception
            ' Failures of the whole refresh, such as the retrieve, are logged and sent to
            ' telemetry with no message to the user.
            App.SharedInstance.GetLogger().WriteLine(ex.ToString)
            Configuration.Diagnostics.Telemetry.Value.TrackException(ex, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Swaps the panel's children for the current _items in the chosen order with painting
    ''' suspended; the sort menus also call it alone to reorder without querying.
    ''' </summary>
    Private Sub Populate()
        Try
            ' Copies the controls before clearing so those not in the new list, separators and
            ' items from the previous refresh, can be disposed; TryCast gives Nothing for labels,
            ' which Contains never finds.
            Dim oldControls = pnlList.Controls.Cast(Of Control)().ToArray()
            pnlList.Controls.Clear()
            For Each c In oldControls
                If Not _items.Contains(TryCast(c, TaskListItem)) Then
                    ' Drops the selection reference before disposing so Item_Selected never calls
                    ' Deselect on a disposed control.
                    If c Is _lastSelected Then _lastSelected = Nothing
                    c.Dispose()
                End If
            Next
            ' WM_SETREDRAW with zero stops the control repainting while children are added; the
            ' Finally block turns it back on and forces a repaint, even if sorting throws.
            WeldaVan.UI.Native.NativeMethods.SendMessage(Me.Handle, Win32.WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
            Me.SuspendLayout()

            ' Update the record count.
            Dim hasMoreRecords As Boolean = _report.RowCount > _items.Count
            Dim totalText As String = If(hasMoreRecords, "+", "")
            llblShowAllRecalls.Visible = hasMoreRecords
            ' Uses the same day count as the Due grouping, so this count matches the
            ' Overdue section.
            Dim overdueCount As Integer = _items.Where(Function(item) (item.Due.Date - Today).Days < 0).Count
            ' The overdue count gets "+" only when every shown item is overdue and rows were cut,
            ' because the rows left out may be overdue too.
            Dim overdueText As String = If(_items.Count = overdueCount AndAlso hasMoreRecords, "+", "")
            ' The label's Tag holds the format string, with {0} for the total and {1} for the
            ' overdue count.
            lblItemCount.Text = String.Format(lblItemCount.Tag.ToString(), _items.Count & totalText, overdueCount & overdueText)

            ' Dock Top places the last added control at the top, so adding in descending order
            ' shows the list ascending on screen, and the other way round.
            Select Case _sortBy
                Case SortByField.Description
                    If _sortByDirection = ListSortDirection.Ascending Then
                        pnlList.Controls.AddRange(_items.OrderByDescending(Function(i) i.Description).ToArray)
                    Else
                        pnlList.Controls.AddRange(_items.OrderBy(Function(i) i.Description).ToArray)
                    End If
                Case SortByField.DivisionName
                    If _sortByDirection = ListSortDirection.Ascending Then
                        pnlList.Controls.AddRange(_items.OrderByDescending(Function(i) i.DivisionName).ToArray)
                    Else
                        pnlList.Controls.AddRange(_items.OrderBy(Function(i) i.DivisionName).ToArray)
                    End If
                Case SortByField.Forename
                    If _sortByDirection = ListSortDirection.Ascending Then
                        pnlList.Controls.AddRange(_items.OrderByDescending(Function(i) i.Forename).ToArray)
                    Else
                        pnlList.Controls.AddRange(_items.OrderBy(Function(i) i.Forename).ToArray)
                    End If
                Case SortByField.ObjectType
                    If _sortByDirection = ListSortDirection.Ascending Then
                        pnlList.Controls.AddRange(_items.OrderByDescending(Function(i) i.ObjectType).ToArray)
                    Else
                        pnlList.Controls.AddRange(_items.OrderBy(Function(i) i.ObjectType).ToArray)
                    End If
                Case SortByField.Surname
                    If _sortByDirection = ListSortDirection.Ascending Then
                        pnlList.Controls.AddRange(_items.OrderByDescending(Function(i) i.Surname).ToArray)
                    Else
                        pnlList.Controls.AddRange(_items.OrderBy(Function(i) i.Surname).ToArray)
                    End If
                ' Due sorting splits the items into Overdue, Today and Upcoming groups, with a
                ' separator above each.
                Case SortByField.Due
                    Const TODAY_GROUP As Integer = 0
                    Const UPCOMING_GROUP As Integer = 1
                    Const OVERDUE_GROUP As Integer = -1
                    Dim orderedItems As IEnumerable(Of TaskListItem)
                    If _sortByDirection = ListSortDirection.Descending Then
                        orderedItems = _items.OrderByDescending(Function(i) i.Due)
                    Else
                        orderedItems = _items.OrderBy(Function(i) i.Due)
                    End If

                    ' Group keys are only tags; with Descending the future and past keys swap
                    ' values, and the Select Case below matches on these variables, so the
                    ' captions stay right either way.
                    Dim groupSort As Integer = TODAY_GROUP
                    Dim daysSort As Integer = UPCOMING_GROUP
                    Dim reverseDaysSort As Integer = OVERDUE_GROUP
                    If _sortByDirection = ListSortDirection.Descending Then
                        daysSort = OVERDUE_GROUP
                        reverseDaysSort = UPCOMING_GROUP
                    End If

                    ' GroupBy keeps groups in the order their first item appears, so descending
                    ' due order yields Upcoming, Today, Overdue and ascending the reverse, with
                    ' items kept in sorted order inside each group.
                    Dim orderGrouped = orderedItems.GroupBy(Function(i)
                                                                ' Compares calendar dates, so anything due later
                                                                ' today counts as today and anything due on an
                                                                ' earlier day counts as overdue.
                                                                Dim days As Integer = (i.Due.Date - Today).Days
                                                                If days = 0 Then
                                                                    Return groupSort
                                                                ElseIf days > 0 Then
                                                                    Return daysSort
                                                                Else
                                                                    Return reverseDaysSort
                                                                End If
                                                            End Function)

                    For Each group As IGrouping(Of Integer, TaskListItem) In orderGrouped
                        Select Case group.Key
                            Case reverseDaysSort
                                AddSeparator("Overdue")
                            Case groupSort
                                AddSeparator("Today")
                            Case daysSort
                                ' The Upcoming separator is hidden together with its items when
                                ' upcoming items are turned off.
                                AddSeparator("Upcoming").Visible = _showUpcoming
                        End Select

                        For Each item As TaskListItem In group
                            pnlList.Controls.Add(item)
                            ' BringToFront after each Add docks the control below everything added
                            ' before it, so here the on-screen order is the order of adding,
                            ' separator first.
                            item.BringToFront()
                        Next
                    Next
            End Select
        Finally
            Me.ResumeLayout()
            WeldaVan.UI.Native.NativeMethods.SendMessage(Me.Handle, Win32.WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
            Me.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Adds a grey, full-width caption row below the controls added so far and returns it so the
    ''' caller can change its visibility.
    ''' </summary>
    Private Function AddSeparator(text As String) As Label
        Dim lbl As New Label()
        lbl.AutoSize = False
        lbl.BackColor = Drawing.Color.FromArgb(240, 240, 240)
        lbl.ForeColor = Drawing.Color.Black
        lbl.Text = text
        lbl.Padding = New Padding(10, 0, 0, 0)
        lbl.Dock = DockStyle.Top
        lbl.TextAlign = Drawing.ContentAlignment.MiddleLeft
        lbl.Height = 35
        lbl.Font = Font

        pnlList.Controls.Add(lbl)
        lbl.BringToFront()
        Return lbl
    End Function

    ''' <summary>
    ''' Keeps a single selection: a newly selected item deselects the previous one, and reselecting
    ''' the same item does nothing.
    ''' </summary>
    Private Sub Item_Selected(sender As Object, e As EventArgs)
        Try
            If _lastSelected Is sender Then
                Return
            End If

            If _lastSelected IsNot Nothing Then
                _lastSelected.Deselect()
            End If

            _lastSelected = DirectCast(sender, TaskListItem)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an event message named from the list prefix and the given suffix, filled with the
    ''' fields a list event carries: cancel starts as "0", row and selectedrow are the item's
    ''' 1-based report row, and the report's name and XML are attached. It is processed only if the
    ''' host's event manager has that id registered, and is returned so the caller can read values
    ''' back.
    ''' </summary>
    Private Function TriggerEvent(item As TaskListItem, eventId As String) As XmlApi.EventMessage
        Dim m As New XmlApi.EventMessage()
        m.ClearData()
        m.SetEventID("w_tele2_frame.tab_summary.tabpage_todo.dw_list." & eventId)
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.cancel", "0")
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.row", item.RowNumber.ToString())
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.selectedrow", item.RowNumber.ToString())
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.object", "")
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.xpos", "0")
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.ypos", "0")
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.dataobject", _report.GetDataWindowName())
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.xml", _report.XML)
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.xmlfilename", "")
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.selectedcolumn", "")
        m.SetDataString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.updateable", "false")
        If CrmHostForm.Instance.GetEventManager.IsRegisteredEvent(m.GetEventID) Then
            CrmHostForm.Instance.GetEventManager.ProcessEvent(m.GetEventID)
        End If

        Return m
    End Function

    Private Sub Item_Click(sender As Object, e As EventArgs)
        TriggerEvent(DirectCast(sender, TaskListItem), "clicked.before")
    End Sub

    Private Sub Item_DoubleClick(sender As Object, e As EventArgs)
        Try
            TriggerEvent(DirectCast(sender, TaskListItem), "doubleclicked.before")

            Dim m As XmlApi.EventMessage = TriggerEvent(DirectCast(sender, TaskListItem), "drilldown.before")
            ' Only the drilldown message's cancel value is checked; "1" after processing stops the
            ' record from opening.
            If m.GetDataValueString("w_tele2_frame.tab_summary.tabpage_todo.dw_list.cancel") = "1" Then
                Return
            End If

            Dim item As TaskListItem = DirectCast(sender, TaskListItem)
            ' Opens the record by its type and id, passing the report's full state and the item's
            ' row with it.
            WeldaVan.UI.WindowAction.LoadRecordInWeldaVanCRM(item.ObjectType, item.ObjectId, _report.GetFullState(), item.RowNumber, Nothing)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all six sort-field items: unchecks the others, parses the clicked item's Tag into
    ''' the field, and saves and reorders only when it changed.
    ''' </summary>
    Private Sub ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ForenameToolStripMenuItem.Click, SurnameToolStripMenuItem.Click, DivisionNameToolStripMenuItem.Click, DescriptionToolStripMenuItem.Click, TypeToolStripMenuItem.Click, DueToolStripMenuItem.Click
        Try
            For Each sortItem As ToolStripMenuItem In SortByToolStripMenuItem.DropDownItems
                If sortItem IsNot sender Then
                    sortItem.Checked = False
                End If
            Next

            Dim newSortBy As SortByField = CType([Enum].Parse(GetType(SortByField), CType(sender, ToolStripMenuItem).Tag.ToString()), SortByField)
            If _sortBy <> newSortBy Then
                _sortBy = newSortBy
                _appProfile.SetProfileSetting("TaskList", "SortBy", _sortBy.ToString())
                ' Populate reorders the existing items; nothing is requeried.
                Populate()
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub AscendingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AscendingToolStripMenuItem.Click
        Try
            ' Reorders only on a real change, but always clears the opposite check so the pair
            ' stays exclusive.
            If _sortByDirection <> ListSortDirection.Ascending Then
                _sortByDirection = ListSortDirection.Ascending
                _appProfile.SetProfileSetting("TaskList", "Sort", _sortByDirection.ToString())
                Populate()
            End If

            DescendingToolStripMenuItem.Checked = False
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub DescendingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DescendingToolStripMenuItem.Click
        Try
            ' Same rule as the Ascending handler, mirrored.
            If _sortByDirection <> ListSortDirection.Descending Then
                _sortByDirection = CType(ListSortDirection.Descending, ListSortDirection)
                _appProfile.SetProfileSetting("TaskList", "Sort", _sortByDirection.ToString())
                Populate()
            End If

            AscendingToolStripMenuItem.Checked = False
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ShowDueTimeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowDueTimeToolStripMenuItem.Click
        Try
            ' Applies to the items already shown; later refreshes pick up the saved value as they
            ' build items.
            For Each item In _items
                item.ShowTime = ShowDueTimeToolStripMenuItem.Checked
            Next
            _appProfile.SetProfileSetting("TaskList", "ShowTime", If(ShowDueTimeToolStripMenuItem.Checked, "1", "0"))
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ShowUpcomingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowUpcomingToolStripMenuItem.Click
        ' Saves first, then the setter shows or hides the upcoming items and their separator at
        ' once.
        _appProfile.SetProfileSetting("TaskList", "ShowUpcoming", If(ShowUpcomingToolStripMenuItem.Checked, "1", "0"))
        ShowUpcoming = ShowUpcomingToolStripMenuItem.Checked
    End Sub

    Private Sub AutoRefreshToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AutoRefreshToolStripMenuItem.Click
        ' Turning on starts the refresh thread unless the previous one has not exited yet; turning
        ' off lets it exit within a second.
        _appProfile.SetProfileSetting("TaskList", "AutoRefresh", If(AutoRefreshToolStripMenuItem.Checked, "1", "0"))
        AutoRefresh = AutoRefreshToolStripMenuItem.Checked
    End Sub

    Private Sub llblShowAllRecalls_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblShowAllRecalls.LinkClicked
        ' Sets up the full recall report and stores it as the application's last report structure
        ' before triggering the menu action that acts on it.
        Dim s As New ReportStructure
        s.UseQueryMode = False
        s.MenuType = "REPORT"
        s.DataWindow = "d_list_userrecalls"
        s.Title = "Recalls"
        s.Parameters = ""
        s.Arg1 = vbNullString
        s.InternalReport = True
        Application.CRM.LastReportStructure = s
        Application.CRM.DoAction("menuitem", "N/A")
    End Sub
End Class
End Namespace
