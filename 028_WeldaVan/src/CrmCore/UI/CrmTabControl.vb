' Mirrors the CRM's open MDI child windows as pages in a Telerik page view, with two lookups from
' each tab item and page back to its Window. Tabs are built for windows already open when the
' control loads and for each window the CRM later reports as opened. Removing a page through the
' UI is cancelled and turned into a close request on the window; the page is only taken out once
' the CRM reports the window closed. Selecting a page selects its window and reorders MDI z-order.
' Close and duplicate permissions set before load are buffered and applied in OnLoad, and the CRM
' handlers are detached on dispose.
#Region "Option Statements"
Option Explicit On
Option Strict On
#End Region

#Region "Imports"
Imports WeldaVan.UI.Native
Imports WeldaVan.UI
Imports WeldaVan.CrmCore.Application
Imports Telerik.WinControls.UI
Imports Telerik.WinControls
Imports System.Drawing
Imports System.Windows.Forms
Imports WeldaVan.CrmCore.Application.CRM
#End Region

Namespace CrmCore.UI
Friend Class CrmTabControl
#Region "Constructor"

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

#End Region

#Region "Constants"
    ''' <summary>
    ''' Upper bound for a tab's width in CreateTab; SetTabText truncates captions against its own
    ''' 131 pixel limit.
    ''' </summary>
    Private Const MAX_TAB_WIDTH As Integer = 175
#End Region

#Region "Private Members"

    ''' <summary>
    ''' Tab whose border was last highlighted, kept so its border can be cleared when another page
    ''' becomes selected.
    ''' </summary>
    Private _lastSelectedTab As RadPageViewStripItem = Nothing

    ''' <summary>
    ''' Set in OnLoad; until then LockTab and SetAllowDuplicateTab store values in the two
    ''' dictionaries below instead of calling CRM.FindWindow.
    ''' </summary>
    Private _loaded As Boolean = False

    ''' <summary>
    ''' Keyed by window handle, so repeated calls for one handle keep only the last value; both
    ''' lists are applied and emptied in OnLoad.
    ''' </summary>
    Private _allowDuplicateList As Dictionary(Of IntPtr, Boolean) = New Dictionary(Of IntPtr, Boolean)
    Private _allowCloseList As Dictionary(Of IntPtr, Boolean) = New Dictionary(Of IntPtr, Boolean)

    ''' <summary>
    ''' Both lookups are filled in CreateTab and emptied in the WindowClosed handler; most handlers
    ''' index them directly, so a page or tab without an entry raises KeyNotFoundException.
    ''' </summary>
    Private _windowTabLookup As Dictionary(Of RadPageViewStripItem, Window) = New Dictionary(Of RadPageViewStripItem, Window)
    Private _windowPageLookup As Dictionary(Of RadPageViewPage, Window) = New Dictionary(Of RadPageViewPage, Window)

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Must run to configure the strip: per-tab close buttons, immediate drag reordering, no
    ''' application theme, and the host theme's background colour. Any failure is passed to
    ''' ExceptionManager.
    ''' </summary>
    Public Sub Initialise()
        Try
            Me.pvMain.ElementTree.EnableApplicationThemeName = False

            Dim el As RadPageViewStripElement = CType(Me.pvMain.ViewElement, RadPageViewStripElement)

            el.ShowItemCloseButton = True

            el.ItemDragMode = PageViewItemDragMode.Immediate
            ' The strip-wide close button is hidden, but its image is still copied onto each tab's
            ' own close button in CreateTab.
            el.ItemContainer.ButtonsPanel.CloseButton.Visibility = ElementVisibility.Collapsed

            DirectCast(DirectCast(pvMain.GetChildAt(0), RadPageViewStripElement), VisualElement).BackColor = CrmHostForm.Instance.CurrentTheme.BackgroundColour
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

#End Region

#Region "Form Events"
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        _loaded = True

        AddHandler CRM.WindowNavigationRequested, AddressOf _mdiWndProc_NextRequested
        AddHandler CRM.WindowClosed, AddressOf _mdiWndProc_WindowDestroyed
        AddHandler CRM.WindowOpened, AddressOf _mdiWndProc_WindowCreated

        ' Applies permissions that were requested before the control loaded.
        For Each lock As KeyValuePair(Of IntPtr, Boolean) In _allowCloseList
            CRM.FindWindow(lock.Key).SetAllowClose(lock.Value)
        Next

        For Each duplicate As KeyValuePair(Of IntPtr, Boolean) In _allowDuplicateList
            CRM.FindWindow(duplicate.Key).SetAllowDuplicate(duplicate.Value)
        Next

        ' Once cleared, and with _loaded now True, later permission calls go straight to the
        ' window.
        _allowCloseList.Clear()
        _allowDuplicateList.Clear()

        ' Windows opened before this control loaded get their tabs here; later ones arrive through
        ' WindowOpened.
        For Each w As Window In CRM.OpenWindows
            CreateTab(w)
        Next
    End Sub


    ''' <summary>
    ''' Inserts the new page directly after the selected one and selects it. Example: with pages 0
    ''' to 3 and page 1 selected, the new page lands at index 2; with no selection it goes to index
    ''' 0.
    ''' </summary>
    Private Sub CreateTab(ByVal window As Window)
        Try

            Dim p As New RadPageViewPage()

            window.SetTabPage(p)

            ' Registered before the page is inserted, because selecting it raises
            ' SelectedPageChanged, which looks the selected page up in _windowPageLookup.
            _windowPageLookup.Add(window.TabPage, window)

            Dim selectedIndex As Integer = If(pvMain.SelectedPage Is Nothing, 0, GetSelectedTabIndex() + 1)

            ' If the insert position is rejected, the page is appended at the end instead.
            Try
                pvMain.Pages.Insert(selectedIndex, p)
                pvMain.SelectedPage = pvMain.Pages(selectedIndex)
            Catch ex As Exception
                pvMain.Pages.Add(p)
                pvMain.SelectedPage = p
            End Try


            _windowTabLookup.Add(window.TabElement, window)

            AddHandler window.WindowActivated, AddressOf MdiChild_WindowActivated
            AddHandler window.TextChanged, AddressOf MdiChild_CaptionChanged
            AddHandler window.IconChanged, AddressOf MdiChild_IconChanged

            SetTabText(window)

            p.Image = window.Icon
            p.BackColor = CrmHostForm.Instance.CurrentTheme.BackgroundColour
            p.ContextMenuStrip = ctxMenu

            Dim el As RadPageViewStripElement = CType(Me.pvMain.ViewElement, RadPageViewStripElement)
            window.TabElement.ButtonsPanel.CloseButton.Image = el.ItemContainer.ButtonsPanel.CloseButton.Image

            ' Tabs stay between 100 and MAX_TAB_WIDTH pixels wide; a height of 0 leaves height
            ' unconstrained.
            window.TabElement.MaxSize = New Size(MAX_TAB_WIDTH, 0)
            window.TabElement.MinSize = New Size(100, 0)
            window.TabElement.Padding = New Padding(8, window.TabElement.Padding.Top, window.TabElement.Padding.Right, window.TabElement.Padding.Bottom)

            ' Close permission is read only here; a later change to AllowClose does not update
            ' this button.
            If Not window.AllowClose Then
                window.TabElement.ButtonsPanel.CloseButton.Visibility = ElementVisibility.Collapsed
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

#Region "Context Menu Events"

    ''' <summary>
    ''' Null or empty captions leave the previous tab text in place. Doubled ampersands collapse to
    ''' one for both the tooltip and the tab. When the padded caption measures wider than 131
    ''' pixels, characters are dropped from the end until the text plus "..." fits. Example: a
    ''' caption measuring 160 pixels loses trailing characters until text and ellipsis measure 131
    ''' or less.
    ''' </summary>
    Private Sub SetTabText(ByVal window As Window)
        If String.IsNullOrEmpty(window.Text) Then Return
        Dim txt As String = window.Text.Replace("&&", "&")
        window.TabPage.ToolTipText = txt
        txt = " " & txt

        Dim sz As Size = TextRenderer.MeasureText(txt, window.TabPage.Font, New Size(130 + 1, 60), TextFormatFlags.NoClipping)

        If sz.Width <= 130 + 1 Then
            window.TabPage.Text = txt
        Else
            Do
                txt = txt.Substring(0, txt.Length - 1)

                sz = TextRenderer.MeasureText(txt & "...", window.TabPage.Font, New Size(130 + 1, 60), TextFormatFlags.NoClipping)
            Loop While sz.Width > 130 + 1

            window.TabPage.Text = txt & "..."
        End If
    End Sub
    ''' <summary>
    ''' Returns -1 when no page is selected.
    ''' </summary>
    Private Function GetSelectedTabIndex() As Integer
        Return pvMain.Pages.IndexOf(pvMain.SelectedPage)
    End Function

    Private Sub ctxCloseTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxCloseTab.Click
        ' ctxMenu.Tag holds the tab that was right-clicked, set in pvMain_MouseClick.
        Dim tab As RadPageViewStripItem = CType(ctxMenu.Tag, RadPageViewStripItem)
        pvMain.Pages.Remove(tab.Page)
    End Sub
    ''' <summary>
    ''' Runs backwards so RemoveAt never shifts an index not yet visited. Each removal is cancelled
    ''' by pvMain_PageRemoving and becomes a close request, which also selects that window, so the
    ''' kept window is selected again at the end.
    ''' </summary>
    Private Sub ctxCloseOtherTabs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxCloseOtherTabs.Click
        Try
            Dim toKeep As RadPageViewStripItem = CType(ctxMenu.Tag, RadPageViewStripItem)

            For i As Integer = pvMain.Pages.Count - 1 To 0 Step -1
                If pvMain.Pages(i) IsNot toKeep.Page Then
                    pvMain.Pages.RemoveAt(i)
                End If
            Next

            If toKeep.Page IsNot Nothing Then
                Dim w As Window = _windowPageLookup(toKeep.Page)

                If w IsNot Nothing Then
                    w.Select()
                End If
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ctxCloseAllTabs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxCloseAllTabs.Click
        For i As Integer = pvMain.Pages.Count - 1 To 0 Step -1
            pvMain.Pages.RemoveAt(i)
        Next
    End Sub

    Private Sub ctxDuplicateTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctxDuplicateTab.Click
        CRM.DuplicateWindow(_windowTabLookup(CType(ctxMenu.Tag, RadPageViewStripItem)))
    End Sub

#End Region

#Region "PageView Events"
    Private Sub pvMain_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pvMain.MouseClick
        Try
            ' A middle click closes the tab under the cursor; a right click on a tab opens the
            ' context menu with items enabled according to that window's permissions.
            If e.Button = MouseButtons.Middle Then
                Dim clicked As RadPageViewStripItem = CType(pvMain.ElementTree.GetElementAtPoint(e.Location), RadPageViewStripItem)
                pvMain.Pages.Remove(clicked.Page)
            ElseIf e.Button = MouseButtons.Right Then
                Dim el As RadElement = pvMain.ElementTree.GetElementAtPoint(e.Location)
                If TypeOf el Is RadPageViewStripItem Then
                    Dim tab As RadPageViewStripItem = CType(el, RadPageViewStripItem)
                    If tab IsNot Nothing Then
                        ctxMenu.Tag = tab
                        Dim w As Window = _windowTabLookup(tab)
                        ctxCloseTab.Enabled = w.AllowClose
                        ctxCloseAllTabs.Enabled = True
                        ' "Close other tabs" only makes sense when another page exists.
                        ctxCloseOtherTabs.Enabled = pvMain.Pages.Count > 1
                        ctxDuplicateTab.Enabled = w.AllowDuplicate
                        ctxMenu.Show(pvMain.PointToScreen(e.Location))
                    End If
                End If
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub pvMain_PageIndexChanged(ByVal sender As Object, ByVal e As RadPageViewIndexChangedEventArgs) Handles pvMain.PageIndexChanged
        ' After a drag reorder, the MDI z-order is adjusted to the page's new neighbours.
        UpdateMDIIndex(_windowPageLookup(e.Page))
    End Sub

    ''' <summary>
    ''' Pages still in the lookup belong to live windows, so removal is cancelled and the window is
    ''' asked to close, via its HTML detail when it has one. Pages already dropped from the lookup
    ''' by the WindowClosed handler fall through and are removed.
    ''' </summary>
    Private Sub pvMain_PageRemoving(ByVal sender As Object, ByVal e As RadPageViewCancelEventArgs) Handles pvMain.PageRemoving
        Try
            If _windowPageLookup.ContainsKey(e.Page) Then
                Dim w As Window = _windowPageLookup(e.Page)
                w.Select()
                If w.HtmlDetail IsNot Nothing Then
                    w.HtmlDetail.RequestClose()
                Else
                    w.Close()
                End If
                e.Cancel = True
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub pvMain_SelectedPageChanged(ByVal sender As Object, ByVal e As EventArgs) Handles pvMain.SelectedPageChanged
        If pvMain.SelectedPage IsNot Nothing Then
            _windowPageLookup(pvMain.SelectedPage).Select()
            Dim tab As RadPageViewStripItem = _windowPageLookup(pvMain.SelectedPage).TabElement
            ' The selected tab gets a light grey border and the previously selected one loses it.
            tab.BorderColor = Color.FromArgb(217, 217, 217)
            If _lastSelectedTab IsNot Nothing Then
                _lastSelectedTab.BorderColor = Color.Transparent
            End If
            _lastSelectedTab = tab

            ' WM_NCACTIVATE
            NativeMethods.SendMessage(CRM.MdiFrameHandle, 134, New IntPtr(1), IntPtr.Zero)
        End If
    End Sub
#End Region

#Region "MDI Window Events"
    ''' <summary>
    ''' Direction 0 moves forward and any other value moves backward, wrapping at both ends.
    ''' Example: with four pages and the window at index 3, forward selects page 0; from index 0,
    ''' backward selects page 3. Windows without a handle are left unhandled.
    ''' </summary>
    Private Sub _mdiWndProc_NextRequested(ByVal window As Window, ByVal direction As Integer, ByRef handled As Boolean)
        If window.Handle <> IntPtr.Zero Then
            If direction = 0 Then
                'Cycle forward in pageview.
                Dim index As Integer = pvMain.Pages.IndexOf(window.TabPage)
                If index = pvMain.Pages.Count - 1 Then
                    _windowPageLookup(pvMain.Pages(0)).Select()
                Else
                    _windowPageLookup(pvMain.Pages(index + 1)).Select()
                End If
            Else
                'Cycle backwards in pageview.
                Dim index As Integer = pvMain.Pages.IndexOf(window.TabPage)
                If index = 0 Then
                    _windowPageLookup(pvMain.Pages.Last()).Select()
                Else
                    _windowPageLookup(pvMain.Pages(index - 1)).Select()
                End If
            End If
            handled = True
        End If
    End Sub

    ''' <summary>
    ''' Lookups are cleared before the page is removed, so pvMain_PageRemoving no longer cancels the
    ''' removal. Each step has its own Try, so one failure does not stop the rest.
    ''' </summary>
    Private Sub _mdiWndProc_WindowDestroyed(ByVal window As Window)
        Try
            _windowTabLookup.Remove(window.TabElement)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

        Try
            _windowPageLookup.Remove(window.TabPage)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

        Try
            pvMain.Pages.Remove(window.TabPage)
        Catch ex As Exception
        End Try

        ' Restacks around the page that became selected after the removal.
        If pvMain.SelectedPage IsNot Nothing Then
            UpdateMDIIndex(_windowPageLookup(pvMain.SelectedPage))
        End If
    End Sub

    Private Sub _mdiWndProc_WindowCreated(ByVal window As Window)
        ' Windows without a handle get no tab.
        If window.Handle <> IntPtr.Zero Then
            CreateTab(window)
        End If
    End Sub

#End Region

#Region "TabButton Events"

    Private Sub MdiChild_IconChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim crmWindow As Window = DirectCast(sender, Window)

        crmWindow.TabPage.Image = crmWindow.Icon
    End Sub

    Private Sub MdiChild_CaptionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim crmWindow As Window = DirectCast(sender, Window)

        SetTabText(crmWindow)
    End Sub


    Private Sub MdiChild_WindowActivated(ByVal window As Window, ByVal handle As IntPtr)
        If window.Handle = handle Then
            ' Selecting the page raises SelectedPageChanged, which selects the window and updates
            ' tab borders.
            pvMain.SelectedPage = CRM.FindWindow(handle).TabPage

            UpdateMDIIndex(window)
        End If
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Places the window of the selected tab's neighbour directly behind the given window in
    ''' z-order, without moving, resizing or activating it. The neighbour is the previous page, or
    ''' the next one when the first page is selected. Example: with page 2 selected, page 1's window
    ''' goes behind; with page 0 selected, page 1's. With one page there is no neighbour, so nothing
    ''' happens.
    ''' </summary>
    Private Sub UpdateMDIIndex(ByVal window As Window)
        If pvMain.Pages.Count = 1 Then Return

        Dim selectedIndex As Integer = GetSelectedTabIndex()

        If selectedIndex = 0 Then
            selectedIndex += 1
        Else
            selectedIndex -= 1
        End If

        NativeMethods.SetWindowPos(_windowPageLookup(pvMain.Pages(selectedIndex)).Handle, window.Handle, 0, 0, 0, 0, NativeMethods.SetWindowPosFlags.SWP_NOSIZE Or NativeMethods.SetWindowPosFlags.SWP_NOMOVE Or NativeMethods.SetWindowPosFlags.SWP_NOACTIVATE)
    End Sub
#End Region

#Region "Public Method Helpers"
    ''' <summary>
    ''' ab_lock True means the tab may not be closed, hence the negation. Before load the value is
    ''' buffered for OnLoad.
    ''' </summary>
    Friend Sub LockTab(ByVal ai_hWnd As Integer, ByVal ab_lock As Boolean)
        If _loaded Then
            CRM.FindWindow(New IntPtr(ai_hWnd)).SetAllowClose(Not ab_lock)
        Else
            _allowCloseList(New IntPtr(ai_hWnd)) = Not ab_lock
        End If
    End Sub

    ''' <summary>
    ''' Before load the value is buffered in _allowDuplicateList for OnLoad to apply.
    ''' </summary>
    Friend Sub SetAllowDuplicateTab(ByVal ai_hWnd As Integer, ByVal ab_allow As Boolean)
        If _loaded Then
            CRM.FindWindow(New IntPtr(ai_hWnd)).SetAllowDuplicate(ab_allow)
        Else
            _allowDuplicateList(New IntPtr(ai_hWnd)) = ab_allow
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Detaches the CRM handlers attached in OnLoad, so CRM events stop reaching this control once
    ''' it is disposed.
    ''' </summary>
    Private Sub CrmTabControl_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler CRM.WindowNavigationRequested, AddressOf _mdiWndProc_NextRequested
        RemoveHandler CRM.WindowClosed, AddressOf _mdiWndProc_WindowDestroyed
        RemoveHandler CRM.WindowOpened, AddressOf _mdiWndProc_WindowCreated

    End Sub

End Class
End Namespace
