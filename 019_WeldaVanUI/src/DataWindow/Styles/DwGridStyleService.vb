' Adds grid-style behaviour to a DataWindow: clicking a column header's text or its sort glyph
' changes or extends the sort, a Marlett glyph is drawn over the header of each sorted visible
' column, and the user's sort order, column widths, positions and visibility are stored as rows in
' the shared AdminLayoutDs. SetDataWindow must run first, because it snapshots the visible column
' widths and hooks MouseMove. Initialise then captures the design-time sort and filter and sizes
' is_colfilter, the per-column filter array. Each filter action rewrites one slot of that array,
' and CombineFilter ANDs the slots with the original filter before the rows are filtered and
' resorted. The shared save methods retrieve, edit and save AdminLayoutDs under
' _syncLockAdminLayout, then force a cache refresh of the DataWindow and of "d_cache_dwlayout".
Namespace DataWindow.Styles
Public Class DwGridStyleService
    Inherits DwStyleService

    ''' <summary>
    ''' Design-time sort captured in Initialise and passed ByRef to SaveSortOrder, which overwrites
    ''' it after a successful save so that clicking again with an unchanged sort does not touch the
    ''' database; ResetToOriginalSort replaces it with the sort read from a fresh DataStore.
    ''' </summary>
    Private is_original_sort As String
    Private is_sort As String
    ''' <summary>
    ''' Section name attached to every logger line that SaveSortOrder writes.
    ''' </summary>
    Const LOG_SECTION As String = "dwgridstyleservice"

#Region "Constructor"
    ''' <summary>
    ''' Runs once for the type, before its first use, so every instance shares the same GridStyles
    ''' object.
    ''' </summary>
    Shared Sub New()
        GridStyles = New DwGridStyle
    End Sub

    Public Sub New()
    End Sub
#End Region

#Region "Public Method Overrides"
    ''' <summary>
    ''' Reads _dw, so it relies on SetDataWindow having attached the control; the base class
    ''' initialises first.
    ''' </summary>
    Public Overrides Sub Initialise()
        Const lc_proc As String = "Initialise"
        Dim c As Integer

        MyBase.Initialise()

        'Getting the original sort string from the datawindow AD0588
        is_original_sort = _dw.Describe("Datawindow.Table.Sort")
        is_sort = is_original_sort

        ' An empty string or "?" from Describe leaves the sort alone; any exception while
        ' reapplying the design-time sort is swallowed, so initialisation carries on with the rows
        ' unsorted.
        If is_sort <> "" And is_sort <> "?" Then
            Try
                _dw.ClearSort()
                _dw.SetSortString(is_sort)
                _dw.ApplySort()
            Catch ex As Exception
                'Continuing, but not applying a sort this time !!
            End Try
        End If

        'Initialize Filter Array
        is_original_filter = _dw.Describe("DataWindow.Table.Filter")
        ' "?" is turned into "" because CombineFilter tests only Len, and "?" would otherwise be
        ' wrapped into the combined filter expression.
        If is_original_filter = "?" Then
            is_original_filter = ""
        End If
        ' Slot i of is_colfilter belongs to the i-th entry of this column enumeration; the filter
        ' methods count through the same enumeration to find a column number.
        c = _dw.GetControlObjects(WeldaVan.DataWindow.ControlType.Columns).Count

        ' For c = 5 this gives indices 0 to 4; with no columns, ReDim(-1) leaves an empty array,
        ' so CombineFilter and SaveFilter loop zero times.
        ReDim is_colfilter(c - 1)

    End Sub


    ''' <summary>
    ''' Handles only header clicks: any data row (ai_row &gt; 0) or the DataWindow background
    ''' returns 1 at once, and every path returns 1. A header object is recognised by its "_t"
    ''' suffix or by ARROW_SUFFIX, and stripping the suffix gives the column, so "amount_t" and
    ''' "amount_arrow" both become "amount". Any other name leaves li_suffixLen at 0 and nothing
    ''' changes.
    ''' </summary>
    Public Overrides Function OnClick(ao_location As Point, ai_row As Integer, ao_dwObject As Sybase.DataWindow.GraphicObject, ab_controlPressed As Boolean) As Long

        Dim ls_colname As String
        Dim ls_tcolname As String
        Dim li_suffixLen As Integer
        Dim li_uorgpos As Integer
        Dim li_uorgwidth As Integer
        Dim li_upos As Integer
        Dim li_tagsize As Integer
        Dim ll_row As Long
        Dim li_curSort As Integer
        Dim led_sortdir As Database.SortDirection
        Dim lb_found As Boolean = False

        ls_colname = ao_dwObject.Name
        If ai_row > 0 Or ls_colname = "datawindow" Then
            Return 1
        End If
        If Right(ls_colname, 2) = "_t" Then
            li_suffixLen = 2
        Else
            If Right(ls_colname, Len(ARROW_SUFFIX)) = ARROW_SUFFIX Then
                li_suffixLen = Len(ARROW_SUFFIX)
            End If
        End If

        li_tagsize = li_suffixLen
        ' With li_suffixLen = 0 nothing is stripped, so ls_tcolname is the whole name, but it is
        ' only used when a suffix was found.
        ls_tcolname = Left(ls_colname, Len(ls_colname) - li_suffixLen)
        If Right(ls_colname, 2) = "_t" Then
            li_suffixLen = 2
        Else
            If Right(ls_colname, Len(ARROW_SUFFIX)) = ARROW_SUFFIX Then
                li_suffixLen = Len(ARROW_SUFFIX)
            End If
        End If

        If li_suffixLen > 0 Then
            ' The pixel x of the click is converted to DataWindow units, and the horizontal scroll
            ' offset is added before comparing it with the x and width that Describe reports for
            ' the clicked header object.
            li_upos = Sybase.DataWindow.Utility.PixelsToUnits(ao_location.X, Sybase.DataWindow.Axis.X_Axis)
            li_upos = li_upos + _dw.ScrollOffset
            li_uorgpos = CType(_dw.Describe(ls_colname + ".x"), Int32)
            li_uorgwidth = CType(_dw.Describe(ls_colname + ".width"), Int32)

            ' Only the inner band of the header counts: for x = 500 and width = 300, clicks from
            ' 540 to 792 sort, and anything outside resets li_suffixLen so the click is ignored.
            If li_upos < li_uorgpos + 40 Or li_upos > li_uorgpos + li_uorgwidth - 8 Then
                li_suffixLen = 0
            End If
        End If
        ' Found the head click
        If li_suffixLen > 0 Then
            ' // loop thru the is_sort array.If found in array, reverse it, if not add it to the array with asc direction
            ' // If the CTRL key is pressed when the user clicks on a column the sort order should be maintained and the selected
            ' // column added to the list of sorted columns with a default sort of ascending.
            li_curSort = _dw.GetSort.Count
            ' With existing keys and Ctrl held, the matching key's direction is flipped in place,
            ' or the column is appended as ascending; both set lb_found so the list is kept.
            ' Without Ctrl, the new direction is descending only when this column is the first key
            ' and is ascending; otherwise it is ascending. With no sort at all, the direction is
            ' ascending.
            If li_curSort > 0 Then
                If ab_controlPressed Then
                    For Each dwSort In _dw.GetSort
                        If dwSort.Column = ls_tcolname Then
                            If dwSort.Direction = Database.SortDirection.Ascending Then
                                dwSort.Direction = Database.SortDirection.Descending
                            Else
                                dwSort.Direction = Database.SortDirection.Ascending
                            End If
                            lb_found = True
                        End If
                    Next
                    If Not lb_found Then

                        'add it with a default direction of asc
                        _dw.AddSort(ls_tcolname, Database.SortDirection.Ascending)
                        lb_found = True
                    End If
                Else
                    If _dw.GetSort()(0).Direction = Database.SortDirection.Ascending AndAlso _dw.GetSort()(0).Column = ls_tcolname Then
                        led_sortdir = Database.SortDirection.Descending
                    Else
                        led_sortdir = Database.SortDirection.Ascending
                    End If
                End If
            Else
                led_sortdir = Database.SortDirection.Ascending
            End If

            ' Every existing glyph object is destroyed here; OnClick itself creates no new ones.
            DeleteVisuals()

            'only clear sort if the sort column is not found in the array
            If Not lb_found Then
                ' Reached by a plain click or when there was no sort, so the whole sort becomes
                ' this one column; a Ctrl click keeps the edited key list.
                _dw.ClearSort()
                _dw.AddSort(ls_tcolname, led_sortdir)
            End If

            ' The sort is applied before it is saved, so GetSortString returns the new keys;
            ' SaveSortOrder updates is_original_sort through ByRef, so a later click that yields
            ' the same string skips the database.
            _dw.ApplySort()

            'The sort string only needs to be saved if the user has selected a new sort order
            SaveSortOrder(AppObject, DwName, Me.Context, is_original_sort, _dw.GetSortString())
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Programmatic counterpart of OnClick: the caller supplies the direction, and the Ctrl state
    ''' is read from the keyboard at call time. With Ctrl held and keys present, the matching key
    ''' takes the given direction, or the column is appended; otherwise the sort is replaced by this
    ''' single column. Unlike OnClick, nothing is saved to AdminLayoutDs.
    ''' </summary>
    Public Overrides Sub Sort(as_columName As String, ao_sortDirection As Database.SortDirection)
        MyBase.Sort(as_columName, ao_sortDirection)

        'Much of this logic is similar to OnClick
        Dim led_sortdir As Database.SortDirection
        Dim lb_found As Boolean = False

        If _dw.GetSort.Count > 0 Then
            'If the CTRL key is pressed when the user clicks on a column the sort order should be maintained and the selected
            'column added to the list of sorted columns with a default sort of ascending.
            If My.Computer.Keyboard.CtrlKeyDown Then
                For Each dwSort In _dw.GetSort
                    If dwSort.Column = as_columName Then
                        dwSort.Direction = ao_sortDirection
                        lb_found = True
                    End If
                Next
                If Not lb_found Then
                    _dw.AddSort(as_columName, ao_sortDirection)
                    lb_found = True
                End If
            Else
                led_sortdir = ao_sortDirection
            End If
        Else
            led_sortdir = ao_sortDirection
        End If

        ' The glyphs are cleared before the sort changes, as in OnClick.
        Me.DeleteVisuals()

        'only clear sort if the sort column is not found in the array
        If Not lb_found Then
            _dw.ClearSort()
            _dw.AddSort(as_columName, led_sortdir)
        End If

        _dw.ApplySort()

    End Sub

    ''' <summary>
    ''' Redraw is switched off around the rebuild so the glyph objects can be destroyed and
    ''' recreated without intermediate repaints; DeleteVisuals runs first because ApplySortArrow
    ''' creates objects under fixed names built from each column.
    ''' </summary>
    Public Overrides Sub RefreshStyle()
        MyBase.RefreshStyle()

        _dw.SetRedrawOff()
        DeleteVisuals()
        AddVisuals()
        _dw.SetRedrawOn()
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Walks the sort keys in order and draws a glyph for each key whose name appears among the
    ''' tab-separated DataWindow.Objects and whose column reports Visible = "1"; sort keys that are
    ''' not objects of the DataWindow, and hidden columns, get no glyph.
    ''' </summary>
    Private Sub AddVisuals()

        Dim ls_colname As String
        Dim ls_hText As String
        Dim arrColumns As String()

        arrColumns = Split(_dw.Describe("DataWindow.Objects"), vbTab)

        For Each dwSort In _dw.GetSort

            If Not arrColumns.Contains(dwSort.Column) Then Continue For

            ls_colname = dwSort.Column
            ls_hText = _dw.Describe(ls_colname + ".Visible")
            If ls_hText = "1" Then
                ApplySortArrow(ls_colname)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Creates a text object named column &amp; ARROW_SUFFIX in the header band, with the same x
    ''' and width as the column's "_t" header text and right-aligned. Ascending uses "t" and
    ''' descending uses "u", drawn in the Marlett font.
    ''' </summary>
    Protected Sub ApplySortArrow(as_colName As String)
        Dim ls_arrowName As String
        Dim ls_posx As String
        Dim ls_posy As String
        Dim ls_width As String
        Dim ls_modify As String
        Dim ls_arrow As String = ""
        ' GetSysColor's return value is written as decimal text, because the create statement
        ' takes the colour as a number string.
        Dim ls_color As String = CStr(Native.NativeMethods.GetSysColor(16))

        ls_arrowName = as_colName & ARROW_SUFFIX
        ls_posx = _dw.Describe(as_colName & "_t.x")
        ls_width = _dw.Describe(as_colName & "_t.width")

        Dim li_headerHeight As Integer

        For Each dwSort In _dw.GetSort
            If dwSort.Column = as_colName Then
                If dwSort.Direction = Database.SortDirection.Ascending Then
                    ls_arrow = "t"
                Else
                    ls_arrow = "u"
                End If
                Exit For
            End If
        Next

        ' A column with no sort key gets no object, so callers may pass any column name.
        If ls_arrow = "" Then
            Exit Sub
        End If

        li_headerHeight = CInt(_dw.Describe("DataWindow.Header.Height"))
        ' The glyph is placed 64 units above the bottom of the header: a header height of 120
        ' gives y = 56, with a fixed height of 44.
        ls_posy = CStr(li_headerHeight - 64)

        ' The name attribute is unquoted, and background.color uses the same number as the
        ' TRANSPARENT constant.
        ls_modify = "create text(band=header alignment=""1"" text=""" & ls_arrow & """ border=""0"" "
        ls_modify = ls_modify & "color=""" & ls_color & """ x=""" & ls_posx & """ y=""" & ls_posy & """ height=""44"" width=""" & ls_width & """ "
        ls_modify = ls_modify & "html.valueishtml=""0"" name=" & ls_arrowName & " visible=""1"" font.face=""Marlett"" "
        ls_modify &= "font.height=""-10"" font.weight=""400"" font.family=""0"" font.pitch=""2"" "
        ls_modify &= "font.charset=""2"" background.mode=""1"" background.color=""536870912"")"

        _dw.Modify(ls_modify)
    End Sub

    ''' <summary>
    ''' Destroys every object whose name ends with ARROW_SUFFIX, whichever column it belongs to, so
    ''' it clears the glyphs drawn by ApplySortArrow for all sort keys at once.
    ''' </summary>
    Protected Sub DeleteVisuals()
        Const LOC_PROC As String = "DeleteVisuals"
        Dim sa_percents_t() As String
        Dim sa_percents() As String
        Dim li_idx As Integer
        Dim li_idx1 As Integer

        li_idx1 = 0

        sa_percents_t = _dw.Describe("DataWindow.Objects").Split(vbTab)
        For li_idx = 0 To sa_percents_t.Length - 1
            If Right(sa_percents_t(li_idx), Len(ARROW_SUFFIX)) = ARROW_SUFFIX Then
                Dim ls_modstring As String = "destroy " + sa_percents_t(li_idx)

                _dw.Modify(ls_modstring)
            End If
        Next
    End Sub

    ''' <summary>
    ''' After any mouse-up, such as the end of a drag on a column border, the current widths are
    ''' compared with OriginalWidths. A width that differs, or a column with no recorded width,
    ''' triggers SaveColumnWidths, which replaces OriginalWidths through ByRef. Exceptions go to
    ''' ExceptionManager and are not rethrown into the event.
    ''' </summary>
    Private Sub co_dw_MouseUp(sender As Object, e As MouseEventArgs) Handles _dw.MouseUp
        Dim columns As Dictionary(Of String, Integer)
        Dim columnChanged As Boolean

        Try
            columns = GetColumnWidths()

            For Each kvp In columns
                If Not OriginalWidths.ContainsKey(kvp.Key) OrElse (OriginalWidths(kvp.Key) <> kvp.Value) Then
                    columnChanged = True
                End If
            Next

            If columnChanged Then
                SaveColumnWidths(AppObject, DwName, Context, OriginalWidths, columns)
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

#End Region

#Region "public static methods"

    ''' <summary>
    ''' Builds the per-instance width snapshot that co_dw_MouseUp and GetColumnWidths compare
    ''' against: columns whose ".visible" is "0", and widths that are not numeric, are left out. The
    ''' columns are enumerated from dw, while the properties are read through _dw.
    ''' </summary>
    Public Overrides Sub SetDataWindow(dw As DataWindowControl, dwName As String, context As String)
        MyBase.SetDataWindow(dw, dwName, context)

        OriginalWidths = New Dictionary(Of String, Integer)

        Dim value As String

        For Each kvp In dw.GetControlObjects(WeldaVan.DataWindow.ControlType.Columns)

            If _dw.Describe(kvp.Key & ".visible") = "0" Then Continue For

            value = _dw.Describe(kvp.Key & ".width")

            If IsNumeric(value) Then
                OriginalWidths.Add(kvp.Key, CInt(value))
            End If
        Next

        ' The MouseMove handler is attached here, once per call of this method.
        AddHandler _dw.MouseMove, AddressOf MouseMove
    End Sub

    ''' <summary>
    ''' Persists one user's sort order for dwName and context as the row whose objectname is
    ''' 'datawindow' and whose propertyname is 'sortorder'. A blank dwName, or a sortOrder equal to
    ''' oldSortOrder, returns before any database access. A null context is stored as "". An empty
    ''' sortOrder removes the stored row; a non-empty one inserts or updates it.
    ''' </summary>
    Public Shared Sub SaveSortOrder(
                            appobject As App,
                            dwName As String,
                            context As String,
                            ByRef oldSortOrder As String,
                            sortOrder As String
                )
        Const LC_PROC As String = "SaveSortOrder"
        Const DW_CHANGE_SORT As String = "ChangeSort"

        Dim li_found As Integer
        Dim ls_usercode As String
        Dim li_newRow As Integer

        appobject.GetLogger().WriteLine("Entering SaveSortOrder for " + dwName, LOG_SECTION)
        appobject.GetLogger().WriteLine("Context: " + context, LOG_SECTION)
        appobject.GetLogger().WriteLine("Old SortOrder: " + oldSortOrder, LOG_SECTION)
        appobject.GetLogger().WriteLine("New SortOrder: " + sortOrder, LOG_SECTION)

        If Trim(dwName) = "" Then
            Exit Sub
        End If

        If context Is Nothing Then
            context = ""
        End If

        ' This is an exact string comparison; ResetDwSortAndGetOriginalSort passes "ForceChange"
        ' as the old value so that an empty new order always gets past this check.
        If sortOrder = oldSortOrder Then
            Exit Sub
        End If

        ' AdminLayoutDs is one shared DataStore, so the retrieve, edit and save must not
        ' interleave with the other save methods, which take the same lock.
        SyncLock DwStyleService._syncLockAdminLayout

            ' Retrieve Admin Layout
            ls_usercode = appobject.GetUserID()
            appobject.GetLogger().WriteLine("Usercode: " + ls_usercode, LOG_SECTION)

            Dim rowCount As Integer = DwStyleService.AdminLayoutDs.Retrieve(dwName, context, DwStyleService.ACTIONTYPE_LOAD, DwStyleService.DICTIONARY_DEFAULT, ls_usercode)

            appobject.GetLogger().WriteLine("AdminLayouts Retrieve returns " + rowCount.ToString(), LOG_SECTION)

            If DwStyleService.AdminLayoutDs.RowCount() > 0 Then
                ' FindRow returns a row number of 1 or more on a match; -1 is set without calling
                ' FindRow when the retrieve returned no rows, and any value below 1 is treated as
                ' absent.
                li_found = DwStyleService.AdminLayoutDs.FindRow("objectname = 'datawindow' AND propertyname = 'sortorder'", 1, DwStyleService.AdminLayoutDs.RowCount())
                appobject.GetLogger().WriteLine("Attempting to Find Row: " + li_found.ToString(), LOG_SECTION)
            Else
                li_found = -1
                appobject.GetLogger().WriteLine("No rows returned", LOG_SECTION)
            End If

            If Trim(sortOrder) = "" Then
                'Don't save anything if it is the default sort order
            End If
            ' The cases: no stored row and "amount A" inserts a row and then sets its value;
            ' stored row 3 and "" deletes row 3; no stored row and "" changes nothing, but Save
            ' still runs.
            If li_found < 1 And Trim(sortOrder) <> "" Then
                appobject.GetLogger().WriteLine("Inserting a new row", LOG_SECTION)
                'Insert new AdminLayout row
                li_newRow = DwStyleService.AdminLayoutDs.InsertRow()
                DwStyleService.AdminLayoutDs.SetItem(li_newRow, "dwname", dwName)
                DwStyleService.AdminLayoutDs.SetItem(li_newRow, "actiontype", DwStyleService.ACTIONTYPE_LOAD)
                DwStyleService.AdminLayoutDs.SetItem(li_newRow, "objectname", "datawindow")
                DwStyleService.AdminLayoutDs.SetItem(li_newRow, "propertyname", "sortorder")

                'AD-XXXX.  might add a parameter to this method to get the selected dictionary.
                DwStyleService.AdminLayoutDs.SetItem(li_newRow, "dictionary", DwStyleService.DICTIONARY_DEFAULT)
                DwStyleService.AdminLayoutDs.SetItem(li_newRow, "usercode", ls_usercode)
                DwStyleService.AdminLayoutDs.SetItem(li_newRow, "context", context)
                li_found = li_newRow
            End If

            If li_found > 0 Then
                If Trim(sortOrder) = "" Then
                    appobject.GetLogger().WriteLine("Deleting the existing row", LOG_SECTION)
                    DwStyleService.AdminLayoutDs.DeleteRow(li_found)
                Else
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "propertyvalue", sortOrder)
                    appobject.GetLogger().WriteLine("Setting the sort order", LOG_SECTION)
                End If
            End If

            appobject.GetLogger().WriteLine("About to save", LOG_SECTION)
            Try
                ' A failed save is logged and rethrown while the lock is released, so oldSortOrder
                ' is not updated and no cache refresh happens.
                DwStyleService.AdminLayoutDs.Save(True)
            Catch ex As Exception
                appobject.GetLogger().WriteLine(WeldaVan.ErrorHandler.ErrorObject.GetNewErrorObject(ex).ToString(), LOG_SECTION)
                Throw
            End Try

        End SyncLock


        ' Reached only after a successful save; this updates the caller's variable, for example
        ' is_original_sort.
        oldSortOrder = sortOrder
        appobject.GetCacheManager().ForceReportRefresh(dwName, "", context)
        appobject.GetCacheManager().ForceReportRefresh("d_cache_dwlayout", "", "")
        appobject.GetLogger().WriteLine("Refresh forced", LOG_SECTION)

        Return

    End Sub

    ''' <summary>
    ''' Saves one 'ps_width' row per entry in columns, inserting a row when FindRow gives no match,
    ''' and returns without database work when columns is null or empty or dwName is blank. For
    ''' example, {"amount": 350} with no stored row inserts amount/ps_width with propertyvalue
    ''' "350". Save errors are logged and swallowed, so the merge and the cache refresh still run.
    ''' </summary>
    Public Shared Sub SaveColumnWidths(
                        appObject As App,
                        dwName As String,
                        context As String,
                        ByRef originalwidths As Dictionary(Of String, Integer),
                        columns As Dictionary(Of String, Integer)
                    )
        If columns Is Nothing OrElse columns.Count < 1 Then
            Exit Sub
        End If

        '//get usercode first, as its unit in credit sense mode varies
        '// AD0512
        If Trim(dwName) = "" Then
            Exit Sub
        End If

        If context Is Nothing Then
            context = ""
        End If

        SyncLock DwStyleService._syncLockAdminLayout

            '//get usercode first, as its unit in credit sense mode varies
            Dim userCode = appObject.GetUserID()
            ' A user ID longer than 3 characters is replaced by "_SU", so widths for those users
            ' are stored and looked up under that single code.
            If Len(userCode) > 3 Then
                'SU mode
                userCode = "_SU"
            End If

            ' retrieve all role level entries
            DwStyleService.AdminLayoutDs.Retrieve(dwName, context, DwStyleService.ACTIONTYPE_LOAD, DwStyleService.DICTIONARY_DEFAULT, userCode)
            'Retrieve Admin Level Entires
            Dim li_found As Integer
            For Each col In columns
                ' this will return the first occurrence of the entry.
                If DwStyleService.AdminLayoutDs.RowCount() > 0 Then
                    ' The lookup uses the key as given, while inserted rows store the key
                    ' lower-cased.
                    li_found = DwStyleService.AdminLayoutDs.FindRow("objectname = '" & col.Key & "' AND propertyname = 'ps_width'", 1, DwStyleService.AdminLayoutDs.RowCount())
                Else
                    li_found = -1
                End If
                If li_found < 1 Then
                    'Insert new AdminLayout row 
                    li_found = DwStyleService.AdminLayoutDs.InsertRow()
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "dwname", dwName)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "actiontype", DwStyleService.ACTIONTYPE_LOAD)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "objectname", LCase(col.Key))
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "propertyname", "ps_width")
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "dictionary", DwStyleService.DICTIONARY_DEFAULT)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "usercode", userCode)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "context", context)
                End If

                DwStyleService.AdminLayoutDs.SetItem(li_found, "propertyvalue", CStr(col.Value))
            Next

            Try
                DwStyleService.AdminLayoutDs.Save(True)
            Catch ex As Exception
                appObject.GetLogger().WriteLine(ex.ToString())
            End Try

        End SyncLock

        ' The ByRef assignment gives the caller a copy of its widths with the saved ones merged in,
        ' so the next comparison runs against every known width.
        Dim merged As New Dictionary(Of String, Integer)
        If originalwidths IsNot Nothing Then merged = New Dictionary(Of String, Integer)(originalwidths)
        For Each col In columns
            merged(col.Key) = col.Value
        Next
        originalwidths = merged

        appObject.GetCacheManager().ForceReportRefresh(dwName, "", context)
        appObject.GetCacheManager().ForceReportRefresh("d_cache_dwlayout", "", "")

    End Sub

    ''' <summary>
    ''' Deletes the stored sortorder row by passing "" as the new order with "ForceChange" as the
    ''' old one, refreshes the caches, and then reads the sort of a newly built DataStore for dwName
    ''' as a sort string. The literal is passed ByRef through a temporary, so SaveSortOrder's
    ''' assignment goes nowhere. Any exception is logged and yields "".
    ''' </summary>
    Public Shared Function ResetDwSortAndGetOriginalSort(
                                appObject As App,
                                dwName As String,
                                context As String
                            ) As String
        Dim sort As String

        Try
            SaveSortOrder(appObject, dwName, context, "ForceChange", "")
            appObject.GetCacheManager().ForceReportRefresh(dwName, "", context)
            appObject.GetCacheManager().ForceReportRefresh("d_cache_dwlayout", "", "")

            Using ds As New WeldaVan.DataWindow.DataStore(dwName, appObject)
                sort = WeldaVan.DataWindow.DWSort.GetSortStringFromSortList(ds.GetSort())
            End Using

        Catch ex As Exception
            appObject.GetLogger().WriteLine(ex.ToString())
            sort = ""
        End Try

        Return sort
    End Function

    ''' <summary>
    ''' The reset sort string is set on the control here without calling ApplySort.
    ''' </summary>
    Public Overrides Sub ResetToOriginalSort()
        MyBase.ResetToOriginalSort()

        is_original_sort = ResetDwSortAndGetOriginalSort(AppObject, DwName, Context)
        _dw.SetSortString(is_original_sort)

    End Sub


    ''' <summary>
    ''' Returns visible columns with numeric widths that are absent from OriginalWidths or differ
    ''' from the width recorded there; co_dw_MouseUp passes the result to SaveColumnWidths.
    ''' </summary>
    Private Function GetColumnWidths() As Dictionary(Of String, Integer)
        Dim value As String
        Dim columns = New Dictionary(Of String, Integer)

        For Each kvp In _dw.GetControlObjects(WeldaVan.DataWindow.ControlType.Columns)

            If _dw.Describe(kvp.Key & ".visible") = "0" Then Continue For

            value = _dw.Describe(kvp.Key & ".width")

            If IsNumeric(value) _
            AndAlso Not OriginalWidths.ContainsKey(kvp.Key) _
            OrElse (OriginalWidths(kvp.Key) <> CInt(value)) Then

                columns.Add(kvp.Key, CInt(value))

            End If
        Next

        Return columns
    End Function

    ''' <summary>
    ''' Deletes every row retrieved for this user, dwName and context, so sortorder, ps_width,
    ''' ps_pos and ps_visible entries all go, not only visibility. Row 1 is deleted on each pass
    ''' because the remaining rows move up: with 3 rows the loop runs 3 times. Save runs only when
    ''' something was deleted.
    ''' </summary>
    Public Shared Sub ResetVisibleColumns(
                        appObject As App,
                        dwName As String,
                        context As String
                   )
        SyncLock DwStyleService._syncLockAdminLayout

            Dim userCode = appObject.GetUserID()
            DwStyleService.AdminLayoutDs.Retrieve(dwName, context, DwStyleService.ACTIONTYPE_LOAD, DwStyleService.DICTIONARY_DEFAULT, userCode)

            Dim rowsDeleted As Boolean = False

            For i = 1 To DwStyleService.AdminLayoutDs.RowCount()
                DwStyleService.AdminLayoutDs.DeleteRow(1)
                rowsDeleted = True
            Next

            If rowsDeleted Then
                DwStyleService.AdminLayoutDs.Save()
            End If

        End SyncLock

        appObject.GetCacheManager().ForceReportRefresh(dwName, "", context)
        appObject.GetCacheManager().ForceReportRefresh("d_cache_dwlayout", "", "")

    End Sub

    ''' <summary>
    ''' Stores a 'ps_pos' row for every column of originalColumns and keeps a 'ps_visible' row with
    ''' value "0" only for hidden columns. Visible columns that still have a ps_visible row get it
    ''' deleted. A blank dwName returns at once, and save errors are logged and swallowed.
    ''' </summary>
    Public Shared Sub SaveVisibleColumns(
                        appObject As App,
                        dwName As String,
                        context As String,
                        ByRef originalColumns As Dictionary(Of String, Integer),
                        visibleColumns As Dictionary(Of String, Integer)
                   )

        '//get usercode first, as its unit in credit sense mode varies
        '// AD0512
        If Trim(dwName) = "" Then
            Exit Sub
        End If

        If context Is Nothing Then
            context = ""
        End If

        ' This builds a copy of the list, and adds 0 for invisible columns. the sorting algorith makes them first, in the
        ' order that they were hidden, then the visible one.
        Dim newColumns As New Dictionary(Of String, Integer)

        ' A column missing from visibleColumns is given -1, which sorts it ahead of every visible
        ' position. For example, originals {a, b, c} with visible {a: 0, c: 1} give b: -1, a: 0,
        ' c: 1, processed in the order b, a, c.
        For Each col In originalColumns
            If Not visibleColumns.ContainsKey(col.Key) Then
                newColumns.Add(col.Key, -1)
            Else
                newColumns.Add(col.Key, visibleColumns(col.Key))
            End If
        Next

        Dim insertIndex = 0
        SyncLock DwStyleService._syncLockAdminLayout

            '//get usercode first, as its unit in credit sense mode varies
            Dim userCode = appObject.GetUserID()

            ' retrieve all role level entries
            DwStyleService.AdminLayoutDs.Retrieve(dwName, context, DwStyleService.ACTIONTYPE_LOAD, DwStyleService.DICTIONARY_DEFAULT, userCode)
            'Retrieve Admin Level Entires
            Dim li_found As Integer
            Dim deleted As Integer
            For Each col In newColumns.OrderBy(Function(x) x.Value)

                ' deleted is 0 for a hidden column (value -1) and 1 for a visible one.
                deleted = If(col.Value = -1, 0, 1)

                If DwStyleService.AdminLayoutDs.RowCount() > 0 Then
                    li_found = DwStyleService.AdminLayoutDs.FindRow("objectname = '" & col.Key & "' AND propertyname = 'ps_pos'", 1, DwStyleService.AdminLayoutDs.RowCount())
                Else
                    li_found = -1
                End If
                If li_found < 1 Then
                    'Insert new AdminLayout row 
                    li_found = DwStyleService.AdminLayoutDs.InsertRow()
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "dwname", dwName)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "actiontype", DwStyleService.ACTIONTYPE_LOAD)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "objectname", LCase(col.Key))
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "propertyname", "ps_pos")
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "dictionary", DwStyleService.DICTIONARY_DEFAULT)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "usercode", userCode)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "context", context)
                End If

                ' The stored position is the dictionary value, so a hidden column is stored with
                ' "-1".
                DwStyleService.AdminLayoutDs.SetItem(li_found, "propertyvalue", CStr(col.Value))

                If DwStyleService.AdminLayoutDs.RowCount() > 0 Then
                    li_found = DwStyleService.AdminLayoutDs.FindRow("objectname = '" & LCase(col.Key) & "' AND propertyname = 'ps_visible'", 1, DwStyleService.AdminLayoutDs.RowCount())
                Else
                    li_found = -1
                End If
                If li_found < 1 AndAlso deleted = 0 Then
                    'Insert new AdminLayout row 
                    li_found = DwStyleService.AdminLayoutDs.InsertRow()
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "dwname", dwName)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "actiontype", DwStyleService.ACTIONTYPE_LOAD)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "objectname", LCase(col.Key))
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "propertyname", "ps_visible")
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "dictionary", DwStyleService.DICTIONARY_DEFAULT)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "usercode", userCode)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "context", context)
                    DwStyleService.AdminLayoutDs.SetItem(li_found, "propertyvalue", "0")
                ElseIf li_found > 0 AndAlso deleted = 1 Then
                    DwStyleService.AdminLayoutDs.DeleteRow(li_found)
                End If
            Next
            Try
                DwStyleService.AdminLayoutDs.Save(True)
            Catch ex As Exception
                appObject.GetLogger().WriteLine(ex.ToString())
            End Try

        End SyncLock

        appObject.GetCacheManager().ForceReportRefresh(dwName, "", context)
        appObject.GetCacheManager().ForceReportRefresh("d_cache_dwlayout", "", "")
    End Sub

    ''' <summary>
    ''' Tracks whether the pointer is over header text, in ib_isHeader, and switches grid lines on
    ''' while the pointer is below the header and off while it is inside it. Header height is
    ''' converted from DataWindow units to pixels to match e.Y. Modify is called only when the
    ''' current value differs, which avoids a modify on every mouse move. Errors go to
    ''' ExceptionManager.
    ''' </summary>
    Private Sub MouseMove(sender As Object, e As MouseEventArgs)
        Try
            ib_isHeader = False
            Dim li_headerHeight As Integer
            Dim ls_objectName As String = _dw.ObjectUnderMouse.Gob.Name

            If ls_objectName <> "DataWindow" AndAlso _dw.Describe(ls_objectName & ".Type") = "text" Then
                If _dw.Describe(ls_objectName & ".Band") = "header" Then
                    ib_isHeader = True
                End If
            End If

            li_headerHeight = Sybase.DataWindow.Utility.UnitsToPixels(CInt(_dw.Describe("DataWindow.Header.Height")), Sybase.DataWindow.Axis.Y_Axis)

            If e.Y > li_headerHeight Then
                If _dw.Describe("DataWindow.Grid.Lines") <> "1" Then
                    _dw.Modify("DataWindow.Grid.Lines=1")
                End If
            Else
                If _dw.Describe("DataWindow.Grid.Lines") <> "0" Then
                    _dw.Modify("DataWindow.Grid.Lines=0")
                End If
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Per-instance width snapshot: created in SetDataWindow and replaced with a merged copy by
    ''' SaveColumnWidths through ByRef.
    ''' </summary>
    Private Property OriginalWidths As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Shared across all instances; assigned only by the shared constructor.
    ''' </summary>
    Private Shared Property GridStyles As DwGridStyle


#End Region


#Region "filter methods"
    ''' <summary>
    ''' The same value is written literally as background.color in ApplySortArrow.
    ''' </summary>
    Protected Const TRANSPARENT As String = "536870912"
    ''' <summary>
    ''' Appended to a column name to name its glyph object; DeleteVisuals and OnClick recognise
    ''' glyphs by this ending.
    ''' </summary>
    Protected Const ARROW_SUFFIX As String = "_arrow"

    ''' <summary>
    ''' Written only by MouseMove.
    ''' </summary>
    Private ib_isHeader As Boolean

    ''' <summary>
    ''' One filter expression per column position; "" or Nothing in a slot means no filter for that
    ''' column.
    ''' </summary>
    Private is_colfilter As String()
    ''' <summary>
    ''' The design-time filter, which CombineFilter always keeps as the first term.
    ''' </summary>
    Private is_original_filter As String

    ''' <summary>
    ''' Shows only the records that have the same value in the column as the selected row. 
    ''' </summary>
    ''' <param name="ai_row"></param>
    ''' <param name="as_columnName"></param>
    ''' <returns></returns>
    ''' <remarks>Returns -1 if the column number can't be resolved.</remarks>
    Public Overrides Function FilterBySelection(ai_row As Integer, as_columnName As String) As Long

        ' Replaces this column's slot with an equality test on the clicked row's value:
        ' "isnull(col)" for null; "col = value" when the first five lower-cased letters of ColType
        ' are decim, numbe, long, ulong or real (so "decimal(2)" matches); otherwise string(col)
        ' compared with a quoted value. Unknown columns return -1 with redraw restored.
        Const lc_proc As String = "FilterBySelection"
        Dim li_colNumber As Integer = -1
        Dim li_index As Integer = 0
        Dim ls_filterExpression As String
        Dim ls_coltype As String
        Dim ls_value As String

        _dw.SetRedrawOff()

        ' Get column number
        If Not _dw.GetControlObjects(WeldaVan.DataWindow.ControlType.Columns).ContainsKey(as_columnName) Then
            _dw.SetRedrawOn()
            Return -1
        End If

        If _dw.IsItemNull(ai_row, as_columnName) Then
            ls_filterExpression = "isnull(" & as_columnName & ")"
        Else
            ls_value = _dw.GetItem(ai_row, as_columnName)

            ls_coltype = LCase(Left(_dw.Describe(as_columnName & ".ColType"), 5))

            If ls_coltype = "decim" _
            OrElse ls_coltype = "numbe" _
            OrElse ls_coltype = "long" _
            OrElse ls_coltype = "ulong" _
            OrElse ls_coltype = "real" Then
                ls_filterExpression = as_columnName & " = " & ls_value
            Else
                ' Tildes are escaped before quotes so that the tildes added for quotes are not
                ' doubled again: a~"b becomes "a~~~"b".
                ls_filterExpression = "string(" & as_columnName & ") = """ & Replace(Replace(ls_value, "~", "~~"), """", "~""") & """"
            End If
        End If

        ' Get column number
        For Each kvp In _dw.GetControlObjects(WeldaVan.DataWindow.ControlType.Columns)

            If kvp.Key = as_columnName Then
                li_colNumber = li_index
                Exit For
            End If

            li_index = li_index + 1
        Next

        ' There is something wrong with the way filters need to be applied to
        ' button columns. Button columns has no dddw and so no text column.
        If li_colNumber < 0 Then
            _dw.SetRedrawOn()
            Return -1
        End If

        is_colfilter(li_colNumber) = ls_filterExpression

        ls_filterExpression = CombineFilter()

        ' Filtering runs before Sort so that the remaining rows are put back into the current sort
        ' order.
        _dw.SetFilter(ls_filterExpression)
        _dw.Filter()

        SaveFilter()
        _dw.Sort()
        _dw.SetRedrawOn()
        Return MyBase.FilterBySelection(ai_row, as_columnName)
    End Function

    ''' <summary>
    ''' Builds the negated test: "not isnull(col)" for a null value, "col &lt;&gt; value" for
    ''' numeric types, and for other types a string inequality that also keeps null rows. Unlike
    ''' FilterBySelection, the new test is ANDed with the column's existing slot, so exclusions
    ''' accumulate.
    ''' </summary>
    Public Overrides Function FilterExcludingSelection(ai_row As Integer, as_columnName As String) As Long
        Const lc_proc As String = "FilterExcludingSelection"

        Dim li_colnumber As Integer = -1
        Dim li_index As Integer = 0
        Dim ls_coltype As String
        Dim ls_filterExpression As String
        Dim ls_value As String

        _dw.SetRedrawOff()

        ' Get column number
        If Not _dw.GetControlObjects(WeldaVan.DataWindow.ControlType.Columns).ContainsKey(as_columnName) Then
            _dw.SetRedrawOn()
            Return -1
        End If

        If _dw.IsItemNull(ai_row, as_columnName) Then
            ls_filterExpression = "not isnull(" & as_columnName & ")"
        Else
            ls_value = _dw.GetItem(ai_row, as_columnName)

            ls_coltype = LCase(Left(_dw.Describe(as_columnName & ".ColType"), 5))

            If ls_coltype = "decim" _
            OrElse ls_coltype = "numbe" _
            OrElse ls_coltype = "long" _
            OrElse ls_coltype = "ulong" _
            OrElse ls_coltype = "real" Then
                ls_filterExpression = as_columnName & " <> " & ls_value
            Else
                ls_filterExpression = "string(" & as_columnName & ") <> """ & Replace(Replace(ls_value, "~", "~~"), """", "~""") & """ or isnull(" & as_columnName & ")"
            End If

        End If

        ' Get column number
        For Each kvp In _dw.GetControlObjects(WeldaVan.DataWindow.ControlType.Columns)

            If kvp.Key = as_columnName Then
                li_colnumber = li_index
                Exit For
            End If

            li_index = li_index + 1
        Next

        ' There is something wrong with the way filters need to be applied to
        ' button columns. Button columns has no dddw and so no text column.
        If li_colnumber < 0 Then
            _dw.SetRedrawOn()
            Return -1
        End If

        ls_filterExpression = "(" & ls_filterExpression & ")"

        If Not is_colfilter(li_colnumber) Is Nothing AndAlso is_colfilter(li_colnumber) <> "" Then
            ' Excluding "A" and then "B" leaves the slot as (string(c) <> "B" or isnull(c)) and
            ' (string(c) <> "A" or isnull(c)).
            ls_filterExpression = ls_filterExpression & " and " & is_colfilter(li_colnumber)
        End If

        is_colfilter(li_colnumber) = ls_filterExpression

        ls_filterExpression = CombineFilter()
        _dw.SetFilter(ls_filterExpression)
        _dw.Filter()
        SaveFilter()
        _dw.Sort()
        _dw.SetRedrawOn()
        Return MyBase.FilterExcludingSelection(ai_row, as_columnName)
    End Function

    ''' <summary>
    ''' Array.Clear sets every slot to Nothing, so only is_original_filter is applied afterwards.
    ''' </summary>
    Public Overrides Function RestoreOriginalFilterSelection(ai_row As Integer, as_columnName As String) As Long
        ' Clear all filters and restore filter to is_original_filter.
        Const lc_proc As String = "RestoreOriginalFilterSelection"

        _dw.SetRedrawOff()

        Array.Clear(is_colfilter, 0, is_colfilter.Length)
        Dim ls_filterExpression As String = is_original_filter
        _dw.SetFilter(ls_filterExpression)
        _dw.Filter()
        SaveFilter()
        _dw.Sort()
        _dw.SetRedrawOn()
    End Function

    ''' <summary>
    ''' Only this column's slot is emptied; the other columns' filters and the original filter are
    ''' recombined and reapplied.
    ''' </summary>
    Public Overrides Function RemoveFilterSelection(ai_row As Integer, as_columnName As String) As Long
        ' Clear filter on selected column
        Dim li_colNumber = -1
        Dim li_index = 0

        _dw.SetRedrawOff()

        ' Get column number
        For Each kvp In _dw.GetControlObjects(WeldaVan.DataWindow.ControlType.Columns)

            If kvp.Key = as_columnName Then
                li_colNumber = li_index
                Exit For
            End If

            li_index = li_index + 1
        Next

        ' There is something wrong with the way filters need to be applied to
        ' button columns. Button columns has no dddw and so no text column.
        If li_colNumber < 0 Then
            _dw.SetRedrawOn()
            Return -1
        End If

        ' Clear that column's filter
        is_colfilter(li_colNumber) = ""

        Dim ls_filterExpression As String
        ls_filterExpression = CombineFilter()
        _dw.SetFilter(ls_filterExpression)
        _dw.Filter()
        SaveFilter()
        _dw.Sort()
        _dw.SetRedrawOn()
    End Function


    ''' <summary>
    ''' With an original filter "status = 1" and slots "", "amount &gt; 5" and Nothing, this returns
    ''' "( status = 1 ) AND ( amount &gt; 5 )"; Len returns 0 for Nothing, so unset slots are
    ''' skipped, and everything empty yields "".
    ''' </summary>
    Protected Function CombineFilter() As String
        ' Combine the column filters with original filter.
        Dim ls_combineFilter As String = ""
        Dim ll_index As Integer

        ' Add original filter to local filter
        If Len(is_original_filter) > 0 Then
            ls_combineFilter = "( " & is_original_filter & " )"
        End If

        For ll_index = 0 To is_colfilter.Length - 1
            If Len(is_colfilter(ll_index)) > 0 Then
                If Len(ls_combineFilter) > 0 Then
                    ls_combineFilter = ls_combineFilter & " AND "
                End If
                ls_combineFilter = ls_combineFilter & "( " & is_colfilter(ll_index) & " )"
            End If
        Next
        Return ls_combineFilter
    End Function

    ''' <summary>
    ''' Joins all slots with tabs, keeping empty ones so positions survive: slots "", "x" and ""
    ''' give tab, "x", tab. RestoreSavedFilter splits by position in the same layout.
    ''' </summary>
    Private Sub SaveFilter()

        Dim ls_filter As String = ""

        For ll_index As Integer = 0 To is_colfilter.Length - 1
            If ll_index > 0 Then
                ls_filter = ls_filter & vbTab
            End If
            ls_filter = ls_filter & is_colfilter(ll_index)
        Next

        If _dw.DataWindowObject <> "" Then

        End If
    End Sub

    Public Overrides Function RestoreSavedFilter() As Long

        Dim ls_filterExpression As String = ""

        If _dw.DataWindowObject <> "" Then

        End If

        ' When no saved expression is found, the original filter is applied and 1 is returned.
        If ls_filterExpression = "" Then
            ls_filterExpression = is_original_filter
            _dw.SetFilter(ls_filterExpression)
            _dw.Filter()
            Return 1
        End If

        If ls_filterExpression = "" Then
            Return 1 ' success
        End If

        Dim fs_array As String() = Split(ls_filterExpression, vbTab)
        Dim count As Integer
        ' //Note: is_colfilter is not populated yet
        If is_colfilter.Length > fs_array.Length Then
            count = fs_array.Length - 1
        Else
            count = is_colfilter.Length - 1
        End If

        For i = 0 To count
            is_colfilter(i) = fs_array(i)
        Next

        ls_filterExpression = CombineFilter()
        _dw.SetFilter(ls_filterExpression)
        _dw.Filter()

    End Function


#End Region

End Class
End Namespace
