' Shows a row of breadcrumb items for a record's ancestors, hiding the oldest ones behind the
' pbMore button when the host is too narrow, and offers report menus for each ancestor. SetData
' rebuilds the crumbs and then calls UpdateCrumbVisibility, which also runs on every resize and
' fills the collapsed list that pbMore_Click turns into a menu. ShowBrowserReports and
' pbMore_Click build report menus from GetMenuItems. GetMenuItems fills a cache shared by all
' instances on a pool thread and calls back with the reports for one object type. Clicking an
' enabled report item looks up its report through _reportItems and starts it through CRM.
Imports WeldaVan.UI
Imports WeldaVan.UI.Config
Imports WeldaVan.DataWindow
Imports WeldaVan.CrmCore.Find
Imports WeldaVan.CrmCore.Application
Imports WeldaVan.Configuration.Diagnostics
Imports Sybase.DataWindow
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Native
Imports WeldaVan.UI.FindCriterion

Namespace CrmCore.UI.Detail
Partial Friend Class BreadcrumbHost
    Inherits UserControl
    ''' <summary>
    ''' Crumbs in reverse of the data order, so the last ancestor comes first; UpdateCrumbVisibility
    ''' relies on this order to keep the nearest crumbs visible.
    ''' </summary>
    Private _controls As New List(Of BreadcrumbItem)
    ''' <summary>
    ''' Crumbs hidden by the last visibility pass, put back into data order so the more menu lists
    ''' them oldest first.
    ''' </summary>
    Private _collapsed As New List(Of BreadcrumbItem)

    Public Sub New()
        InitializeComponent()

        BackColor = Config.ActiveTheme.BackgroundColour
        ForeColor = Config.ActiveTheme.ForegroundColour
    End Sub

    ''' <summary>
    ''' Replaces every crumb with one per ancestor; the last ancestor's crumb gets True as its third
    ''' constructor argument.
    ''' </summary>
    Public Sub SetData(ByVal data As List(Of Ancestor))
        Try
            ' Calls from other threads are marshalled onto the control's thread and rerun there;
            ' failures in that rerun are logged and tracked rather than passed back to the caller.
            If InvokeRequired Then
                Invoke(New MethodInvoker(Sub()
                                             Try
                                                 SetData(data)
                                             Catch ex As Exception
                                                 App.SharedInstance.GetLogger.WriteLine(ex.ToString())
                                                 Telemetry.Value.TrackException(ex)
                                             End Try
                                         End Sub))
                Return
            End If

            ' Old crumbs are disposed before the collection is cleared, because clearing only
            ' detaches them.
            For Each oldCrumb In _controls
                oldCrumb.Dispose()
            Next

            ' Clearing also removes pbMore, so it is added straight back before the new crumbs.
            Controls.Clear()
            Controls.Add(pbMore)
            _controls.Clear()

            ' Report items from earlier menus are dropped from the lookup along with the old
            ' crumbs.
            _reportItems.Clear()

            For index = 0 To data.Count - 1
                Dim crumb As New BreadcrumbItem(Me, data(index), index = data.Count - 1)
                AddHandler crumb.Click, AddressOf Breadcrumb_Clicked
                Controls.Add(crumb)
                ' Each new crumb goes in front of those added before it in the z-order.
                crumb.BringToFront()
                _controls.Add(crumb)
            Next
            ' Reversing puts the newest ancestor first for the width pass.
            _controls.Reverse()

            UpdateCrumbVisibility()
        Catch ex As Exception
            App.SharedInstance.GetLogger.WriteLine(ex.ToString())
            Telemetry.Value.TrackException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks crumbs from newest to oldest, keeping each visible while it still fits in the width
    ''' left after reserving room for pbMore, and collapsing the rest.
    ''' </summary>
    Private Sub UpdateCrumbVisibility()
        SuspendLayout()

        ' Message 11 is sent with a zero wParam before the visibility changes and with 1
        ' afterwards; the two calls must stay paired around the loop.
        Call NativeMethods.SendMessage(Handle, 11, IntPtr.Zero, IntPtr.Zero)

        pbMore.Visible = False

        ' The button's width is reserved even when nothing ends up collapsed.
        Dim totalWidth = Width - pbMore.Width
        _collapsed.Clear()
        For Each crumb In _controls
            ' The test is strict, so a crumb that exactly fills the remaining width is hidden. For
            ' example, with Width 500, pbMore 30 and crumbs 200, 200 and 100, the room left goes
            ' 470, 270, 70, and the third crumb fails because 70 - 100 is -30. Once one crumb
            ' fails, the room left is at most zero, so every older crumb fails too.
            If totalWidth - crumb.Width > 0 Then
                crumb.Visible = True
            Else
                crumb.Visible = False
                _collapsed.Add(crumb)
                pbMore.Visible = True
            End If
            totalWidth -= crumb.Width
        Next
        _collapsed.Reverse()

        Call NativeMethods.SendMessage(Handle, 11, New IntPtr(1), IntPtr.Zero)

        ResumeLayout()
        Refresh()
    End Sub


    ''' <summary>
    ''' Widths change on resize, so the visible set is worked out again.
    ''' </summary>
    Private Sub BreadcrumbHost_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Try
            UpdateCrumbVisibility()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Event BreadcrumbClicked(breadcrumb As BreadcrumbItem)
    ''' <summary>
    ''' Forwards a crumb's click to subscribers with the crumb itself as the argument.
    ''' </summary>
    Private Sub Breadcrumb_Clicked(sender As Object, e As EventArgs)
        Try
            RaiseEvent BreadcrumbClicked(DirectCast(sender, BreadcrumbItem))
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub


#Region "Reports"
    ''' <summary>
    ''' Non-Nothing while a background load of the report list runs; set and cleared only under the
    ''' MenuItemCache lock, which also serves as the monitor that waiting callers block on.
    ''' </summary>
    Private Shared LoadingMenuItems As System.Threading.ManualResetEvent
    ''' <summary>
    ''' Shared by every instance and keyed by parent type without regard to case; once it has any
    ''' entry, it is never loaded again.
    ''' </summary>
    Private Shared MenuItemCache As New Dictionary(Of String, List(Of ReportItem))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Maps each enabled report menu item to its report, for the click handler; entries are removed
    ''' when their menu is released or new data is set.
    ''' </summary>
    Private _reportItems As New Dictionary(Of ToolStripMenuItem, ReportItem)
    ''' <summary>
    ''' The one menu this host currently owns; it is released before another is built.
    ''' </summary>
    Private _shownMenu As ContextMenuStrip

    Private Class ReportItem
        Public Property Text As String
        Public Property ReportId As String

        Public Property ParentType As String
    End Class

    ''' <summary>
    ''' Items start disabled, which suits placeholders such as "Loading..." and "No Reports";
    ''' callers enable the ones that act.
    ''' </summary>
    Private Function CreateItem(Text As String) As ToolStripMenuItem
        Return New ToolStripMenuItem(Text) With {.BackColor = CrmHostForm.Instance.CurrentTheme.BackgroundColour, .ForeColor = CrmHostForm.Instance.CurrentTheme.ForegroundColour, .Font = CrmHostForm.Instance.CurrentTheme.GetFont(9, FontStyle.Regular), .Enabled = False}
    End Function

    ''' <summary>
    ''' Only a report with a non-blank ReportId gets an enabled, clickable item and a lookup entry,
    ''' so the "No Reports" placeholder stays inert. The Tag keeps the object id that becomes the
    ''' report argument.
    ''' </summary>
    Private Function CreateActionItem(Report As ReportItem, objectId As String) As ToolStripMenuItem
        Dim Item = CreateItem(Report.Text)
        If Not String.IsNullOrWhiteSpace(Report.ReportId) Then
            Item.Tag = objectId
            Item.Enabled = True
            _reportItems.Add(Item, Report)
            AddHandler Item.Click, AddressOf BrowserReport_ItemClicked
        End If
        Return Item
    End Function

    ''' <summary>
    ''' Recurses into drop-down items so nested report entries are removed from the lookup too.
    ''' </summary>
    Private Sub ReleaseMenuItems(items As ToolStripItemCollection)
        For Each entry As ToolStripItem In items
            Dim menuItem = TryCast(entry, ToolStripMenuItem)
            If menuItem Is Nothing Then Continue For
            _reportItems.Remove(menuItem)
            If menuItem.HasDropDownItems Then ReleaseMenuItems(menuItem.DropDownItems)
        Next
    End Sub

    Private Sub ReleaseShownMenu()
        If _shownMenu Is Nothing Then Return
        ReleaseMenuItems(_shownMenu.Items)
        _shownMenu.Dispose()
        _shownMenu = Nothing
    End Sub

    ''' <summary>
    ''' Clears the loading marker and wakes every caller blocked in Monitor.Wait, so each one
    ''' retries.
    ''' </summary>
    Private Shared Sub EndMenuItemLoad()
        SyncLock MenuItemCache
            LoadingMenuItems = Nothing
            System.Threading.Monitor.PulseAll(MenuItemCache)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Delivers the reports for one object type to the callback. When the cache is filled, the
    ''' callback runs at once on the calling thread while the cache lock is still held. When it is
    ''' empty, the callback runs later on a pool thread after the load.
    ''' </summary>
    Private Sub GetMenuItems(objectType As String, callback As Action(Of List(Of ReportItem)))
        Try
            SyncLock MenuItemCache
                ' The marker is set under the lock, so only one caller starts a load at a time.
                If MenuItemCache.Count = 0 Then
                    If LoadingMenuItems Is Nothing Then
                        LoadingMenuItems = New System.Threading.ManualResetEvent(False)
                    Else
                        ' A load is already running. Wait releases the lock until the load signals,
                        ' then retry, which takes the cached path, or loads again if that load failed.
                        ' Monitor locks are reentrant, so the recursive SyncLock on the same thread
                        ' does not block itself.
                        System.Threading.Monitor.Wait(MenuItemCache)
                        GetMenuItems(objectType, callback)
                        Return
                    End If
                    System.Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                                      Dim loadEnded = False
                                                                      Try
                                                                          Dim list As New List(Of ReportItem)
                                                                          Dim loaded As New Dictionary(Of String, List(Of ReportItem))(StringComparer.OrdinalIgnoreCase)
                                                                          Using reports = Globals.CacheManager.GetXmlApiCacheManager.LoadCachedReport("d_list_explorer_reports_all")
                                                                              reports.Retrieve()
                                                                              ' DataWindow rows are numbered from 1, hence the
                                                                              ' loop bounds.
                                                                              For row = 1 To reports.RowCount
                                                                                  ' Cache keys keep the case of parenttype as read,
                                                                                  ' and lookups ignore case.
                                                                                  ' ParentType on the item is stored lowercased.
                                                                                  Dim typ = reports.GetItem(row, "parenttype")
                                                                                  ' Only rows with an empty child_list become report
                                                                                  ' items; others are skipped.
                                                                                  If String.IsNullOrEmpty(reports.GetItem(row, "child_list")) Then
                                                                                      Dim item = New ReportItem() With {.ParentType = typ.ToLower, .ReportId = reports.GetItem(row, "content_Report"), .Text = reports.GetItem(row, "foldername")}

                                                                                      'Code that adds report to cache
                                                                                      If loaded.ContainsKey(typ) Then
                                                                                          loaded(typ).Add(item)
                                                                                      Else
                                                                                          loaded.Add(typ, New List(Of ReportItem) From {item})
                                                                                      End If

                                                                                      'Code that needs to return the item
                                                                                      If typ.Equals(objectType, StringComparison.OrdinalIgnoreCase) Then
                                                                                          list.Add(item)
                                                                                      End If
                                                                                  End If
                                                                              Next

                                                                              ' When no row matches the requested type, a disabled
                                                                              ' "No Reports" placeholder is returned and cached
                                                                              ' under that type, so the next request for it hits
                                                                              ' the cache.
                                                                              If list.Count = 0 Then
                                                                                  Dim item = New ReportItem() With {.Text = "No Reports"}
                                                                                  list.Add(item)
                                                                                  loaded.Add(objectType, New List(Of ReportItem) From {item})
                                                                              End If
                                                                          End Using

                                                                          ' The loaded entries are merged under the lock,
                                                                          ' then waiters wake up and find the cache filled.
                                                                          SyncLock MenuItemCache
                                                                              For Each pair In loaded
                                                                                  MenuItemCache(pair.Key) = pair.Value
                                                                              Next
                                                                          End SyncLock
                                                                          ' The marker is cleared before the callback runs,
                                                                          ' and loadEnded stops the handler from ending the
                                                                          ' load a second time if the callback throws.
                                                                          EndMenuItemLoad()
                                                                          loadEnded = True
                                                                          callback.Invoke(list)
                                                                      Catch ex As Exception
                                                                          ' Waiters are woken even when the load fails,
                                                                          ' so a later call can load again.
                                                                          If Not loadEnded Then EndMenuItemLoad()
                                                                          ExceptionManager.HandleError(ex)
                                                                      End Try
                                                                  End Sub)
                Else
                    ' On the cached path, an unknown type gets a "No Reports" placeholder, which
                    ' is cached so repeated lookups return the same list.
                    Dim items As New List(Of ReportItem)

                    If MenuItemCache.ContainsKey(objectType) Then
                        items = MenuItemCache(objectType)
                    Else
                        Dim item = New ReportItem() With {.Text = "No Reports"}
                        items.Add(item)
                        MenuItemCache.Add(objectType, New List(Of ReportItem) From {item})
                    End If

                    callback.Invoke(items)
                End If

            End SyncLock
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a report menu just below the host, near the right edge of the clicked crumb. It shows
    ''' "Loading..." and then replaces it with the reports for that crumb's object type.
    ''' </summary>
    Friend Sub ShowBrowserReports(breadcrumbItem As BreadcrumbItem)
        Try
            ' The host form is flagged as having an open dialog for as long as the menu is shown.
            CrmHostForm.Instance.HasOpenDialog = True

            ReleaseShownMenu()
            Dim reportMenu As ContextMenuStrip = New ContextMenuStrip()
            _shownMenu = reportMenu
            Dim pos = PointToScreen(breadcrumbItem.Location)
            ' For a crumb at screen x 400 that is 120 wide, the menu opens at x 490, thirty pixels
            ' in from its right edge.
            Dim x = pos.X + breadcrumbItem.Width - 30
            Dim y = pos.Y + Height
            reportMenu.Show(New Point(x, y))

            reportMenu.Items.Add(CreateItem("Loading..."))

            GetMenuItems(breadcrumbItem.Ancestor.ObjectType,
                        Sub(items As List(Of ReportItem))
                            ' The callback may run on a pool thread, so the menu is rebuilt
                            ' through the host form's Invoke. A menu released in the meantime is
                            ' left alone.
                            CrmHostForm.Instance.Invoke(New MethodInvoker(Sub()
                                                                              If reportMenu.IsDisposed Then Return
                                                                              reportMenu.Items.Clear()
                                                                              For Each item In items
                                                                                  Dim newItem = CreateActionItem(item, breadcrumbItem.Ancestor.ObjectId)
                                                                                  newItem.Image = Global.WeldaVan.UI.Resources.PSCRM16.icons_general_report_16_report_png
                                                                                  reportMenu.Items.Add(newItem)
                                                                              Next
                                                                          End Sub))
                        End Sub)

            ' Shown again at the same point. On the cached path, the items have already replaced
            ' the placeholder by now, because Invoke runs inline on the form's own thread.
            reportMenu.Show(New Point(x, y))
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a report request from the clicked item. The mapped report gives the data window id,
    ''' the item text gives the title, and the Tag object id is the only argument.
    ''' </summary>
    Private Sub BrowserReport_ItemClicked(sender As Object, e As EventArgs)
        Try
            Dim item = DirectCast(sender, ToolStripMenuItem)

            Dim reportStructure As ReportStructure = New ReportStructure
            reportStructure.MenuType = "REPORT"
            reportStructure.InternalReport = False
            reportStructure.DataWindow = _reportItems(item).ReportId
            reportStructure.Title = item.Text
            reportStructure.ArgumentList = {CStr(item.Tag)}

            ' DoAction takes only the action name, so the report details travel through
            ' LastReportStructure, which is set just before it.
            CRM.LastReportStructure = reportStructure
            CRM.DoAction("menuitem")
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the collapsed crumbs oldest first. Each entry opens its record when clicked and has a
    ''' submenu of that record type's reports.
    ''' </summary>
    Private Sub pbMore_Click(sender As Object, e As EventArgs) Handles pbMore.Click
        Try
            ReleaseShownMenu()
            Dim moreMenu As ContextMenuStrip = New ContextMenuStrip()
            _shownMenu = moreMenu

            For Each crumb In _collapsed
                Dim tab = CreateItem(crumb.lblText.Text)
                tab.Enabled = True
                tab.Image = crumb.pbIcon.Image
                ' The Tag carries the object id for report arguments, and the Name carries the
                ' object type used to look up reports.
                tab.Tag = crumb.Ancestor.ObjectId
                tab.Name = crumb.Ancestor.ObjectType
                moreMenu.Items.Add(tab)
                tab.DropDownItems.Add(CreateItem("Loading..."))
                ' The handler captures the current iteration's crumb, so each entry opens its own
                ' record.
                AddHandler tab.Click, Sub()
                                          WindowAction.LoadRecordInWeldaVanCRM(crumb.Ancestor.ObjectType, crumb.Ancestor.ObjectId)
                                      End Sub
            Next

            ' Nothing is shown when no crumb is collapsed.
            If moreMenu.Items.Count > 0 Then
                ' This first call only makes sure the shared cache is filled; its list is ignored.
                ' Inside it, each per-type call takes the cached path and fills its submenu at
                ' once on the form's thread.
                GetMenuItems("",
                            Sub(Menuitems)
                                CrmHostForm.Instance.Invoke(Sub()
                                                                If moreMenu.IsDisposed Then Return

                                                                For Each item In moreMenu.Items
                                                                    Dim menuItem = DirectCast(item, ToolStripMenuItem)
                                                                    GetMenuItems(menuItem.Name,
                                                                                Sub(reportItems As List(Of ReportItem))
                                                                                    menuItem.DropDownItems.Clear()
                                                                                    For Each report In reportItems
                                                                                        Dim newItem = CreateActionItem(report, CStr(menuItem.Tag))
                                                                                        newItem.Image = Global.WeldaVan.UI.Resources.PSCRM16.icons_general_report_16_report_png
                                                                                        menuItem.DropDownItems.Add(newItem)
                                                                                    Next
                                                                                End Sub)
                                                                Next
                                                            End Sub)

                            End Sub)

                ' The menu opens at pbMore's left edge, just below the host.
                Dim pos = PointToScreen(pbMore.Location)
                Dim y = pos.Y + Height

                moreMenu.Show(New Point(pos.X, y))
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hover on pbMore uses the theme's highlight colours, and MouseLeave restores a transparent
    ''' background.
    ''' </summary>
    Private Sub pbMore_MouseEnter(sender As Object, e As EventArgs) Handles pbMore.MouseEnter
        Try
            Dim ctrl = DirectCast(sender, Control)
            ctrl.BackColor = CrmHostForm.Instance.CurrentTheme.ItemHighlightBackgroundColour
            ctrl.ForeColor = CrmHostForm.Instance.CurrentTheme.HighlightForegroundColour
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub pbMore_MouseLeave(sender As Object, e As EventArgs) Handles pbMore.MouseLeave
        Try
            Dim ctrl = DirectCast(sender, Control)
            ctrl.BackColor = Color.Transparent
            ctrl.ForeColor = CrmHostForm.Instance.CurrentTheme.ForegroundColour
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

End Class
End Namespace
