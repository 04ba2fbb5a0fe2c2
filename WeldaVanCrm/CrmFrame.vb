Imports System.Reflection
Imports WeldaVan.CrmCore
Imports WeldaVan.CrmCore.Application
Imports WeldaVan.CrmCore.UI
Imports WeldaVan.UI
Imports WeldaVan.UI.CRM.Controls
Imports WeldaVan.UI.CRM.Detail
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.UI.Detail

''' <summary>
''' The MDI frame window the shell adopts, playing the CRM frame program's part: it answers the shell's
''' DoAction message by reading what to open from the CRM object (GetLastActionType, GetLastAction,
''' GetSelectedReportStructure, GetAdminTableStructure) and its Close message by closing; it opens
''' a list (a ReportViewer over the named DataWindow) or a record's detail screen (a 019 detail
''' through ComDetail, else the web detail through the SheetFactory) in a sheet or the shell's new record form, tells the CRM which sheet is selected, and receives WindowAction
''' requests (open a record, dial) from this and other processes.
''' </summary>
Public Class CrmFrame
    Inherits UserControl

    Private Const WM_DESTROY As Integer = &H2
    Private Const WM_MDIDESTROY As Integer = &H221
    ''' <summary>The frame program's messages (PBM_CUSTOM + 3 and + 4).</summary>
    Public Const WM_DOACTION As Integer = &H402
    Public Const WM_CLOSEAPP As Integer = &H403
    Private ReadOnly _crm As New CRM()
    Private _destroying As Boolean

    Public Property Host As CrmHostForm

    ''' <summary>The frame's MDI client area, where the sheets are.</summary>
    Public ReadOnly Property Client As New MDIClient(Me)

    Public Sub New()
        ' The shell adopts this window into its own (SetParent): a child window keeps its handle when it
        ' moves, as a Windows frame does (a Windows Forms form would be made anew), so the shell's hold
        ' on it stays valid.
        Me.Text = "WeldaVan CRM"
        Me.Name = "w_tele2_frame"
        Me.Size = New Size(1000, 600)
        Me.Controls.Add(Client)
    End Sub

    ''' <summary>The sheet in front, or Nothing.</summary>
    Public ReadOnly Property ActiveSheet As Sheet
        Get
            Return Client.ActiveSheet
        End Get
    End Property

    Public ReadOnly Property Sheets As IEnumerable(Of Sheet)
        Get
            Return Client.Controls.OfType(Of Sheet)()
        End Get
    End Property

    Protected Overrides Sub OnHandleCreated(e As EventArgs)
        MyBase.OnHandleCreated(e)
        WindowAction.RegisterReceiver(Me, AddressOf ReceiveWindowAction)
    End Sub

    ''' <summary>
    ''' Closes the frame: its window is destroyed, which the shell takes as the program closing.
    ''' </summary>
    Public Sub Close()
        WindowAction.UnregisterReceiver()
        ' Windows sends WM_DESTROY to every window procedure of a window it destroys, the shell's subclass of
        ' the frame included; Mono only to the control's own. So the frame hands it to the others first.
        _destroying = True
        DispatchMessage(Handle, WM_DESTROY, IntPtr.Zero, IntPtr.Zero)
        Me.Dispose()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case WM_DOACTION
                DoAction()
                m.Result = New IntPtr(1)
                Return
            Case WM_CLOSEAPP
                BeginInvoke(New Action(AddressOf Close))
                Return
            Case WM_DESTROY
                If _destroying Then
                    _destroying = False
                    Return
                End If
        End Select
        MyBase.WndProc(m)
    End Sub

    ''' <summary>
    ''' Tells the CRM which sheet is selected (the frame program's activate event of a sheet).
    ''' </summary>
    Friend Sub SheetActivated(sheet As Sheet)
        _crm.SelectedWindowChanged(sheet.Handle.ToInt32(), sheet.Name)
    End Sub

    ''' <summary>
    ''' What the shell asks for (the frame program's ue_doaction).
    ''' </summary>
    Public Sub DoAction()
        Dim actionType = LCase(_crm.GetLastActionType())
        Dim action = _crm.GetLastAction()
        Try
            Select Case actionType
                Case "menuitem"
                    Dim report = _crm.GetSelectedReportStructure()
                    If report IsNot Nothing AndAlso LCase(report.MenuType) = "report" AndAlso Not String.IsNullOrEmpty(report.DataWindow) AndAlso If(report.ArgumentList, {}).Length = 0 Then
                        ' A report of the reports menu: the report window (w_sheet_dotnetreport) holding 028's report search (its
                        ' search item from the menu); a report given its arguments (a breadcrumb's) opens as their list.
                        Dim sheet As New Sheet(Me, "w_sheet_dotnetreport", If(String.IsNullOrEmpty(report.Title), report.DataWindow, report.Title))
                        sheet.ShowReport(New WeldaVan.CrmCore.Search.ComSearchFactory().GetReport(report.DataWindow))
                    ElseIf report IsNot Nothing AndAlso LCase(report.PbWindowName).StartsWith("w_popup_") Then
                        ' A popup window (the backstage's licensed modules: w_popup_dwinfo) opens above the shell, its
                        ' definition text over its list.
                        ShowPopup(report)
                    ElseIf report IsNot Nothing AndAlso Not String.IsNullOrEmpty(report.DataWindow) AndAlso LCase(report.MenuType) <> "exe" Then
                        OpenList(report.DataWindow, If(String.IsNullOrEmpty(report.Title), report.DataWindow, report.Title), If(report.ArgumentList, {}))
                    End If
                Case "newrecord"
                    ' The shell's new record form (Ctrl+N, the ribbon's New).
                    _crm.CreateNewRecord()
                Case "system"
                    ' A record type's list: "system:contact" opens d_list_contact.
                    OpenList("d_list_" & LCase(action), StrConv(action, VbStrConv.ProperCase))
                Case "admin"
                    Dim table = _crm.GetAdminTableStructure()
                    If table IsNot Nothing AndAlso Not String.IsNullOrEmpty(table.DataWindow) Then OpenList(table.DataWindow, table.Title)
                Case "pfc_saveas"
                    Dim sheet = Me.ActiveSheet
                    If sheet IsNot Nothing Then sheet.SaveAs(CType(CInt(action), DwSaveAsType))
                Case "sendmessage"
                    Dim sheet = Me.ActiveSheet
                    If sheet IsNot Nothing AndAlso action = "pfc_print" Then sheet.Print()
                    If sheet IsNot Nothing AndAlso action = "pfc_save" Then sheet.Save()
                Case "duplicatetab"
                    Dim sheet = Me.Sheets.FirstOrDefault(Function(s) s.Handle.ToString() = action)
                    If sheet IsNot Nothing Then sheet.Duplicate()
                Case "pfc_open"
                    ' The frame program's own windows, as the suite's objects hold them; the quarantine and offline-order
                    ' wizards and the accounts import hold what nothing in the suite names (README).
                    Select Case LCase(action)
                        Case "w_response_list_connectioninfo"
                            ' Connected users, as 026's dbuserinfo counts them.
                            OpenList("d_distinct_pscrm_connections", "Connected Users")
                        Case "w_sheet_list_recentrecords"
                            ' The user's history of 006's RecentObjectsList.
                            Dim sheet = OpenList("d_list_recentobjects", "Recent Records")
                            sheet.Viewer.AddSelectCriteria("recentobjects_usercode", WeldaVan.App.SharedInstance.GetUserID(), WeldaVan.Database.CriteriaMatchType.Equal)
                            sheet.Viewer.Retrieve()
                    End Select
                Case "logout"
                    Close()
            End Select
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Requests of WindowAction (a list's drill-down, another program, the dialler).
    ''' </summary>
    Private Function ReceiveWindowAction(request As WindowAction) As Integer
        Select Case LCase(request.GetAction())
            Case "openwindow"
                OpenDetail(request.GetParameterValue("objecttype"), request.GetParameterValue("objectid"))
                Return WindowAction.RESULT_OK
            Case Else
                Return WindowAction.RESULT_NOT_SUPPORTED
        End Select
    End Function

    Private Sub ShowPopup(report As WeldaVan.CrmCore.ReportStructure)
        Dim popup As New Form With {.Name = report.PbWindowName, .Text = report.Title, .Size = New Size(600, 400), .StartPosition = FormStartPosition.CenterParent}
        Dim viewer As New ReportViewer With {.Dock = DockStyle.Fill}
        popup.Controls.Add(viewer)
        popup.Controls.Add(New Label With {.Text = report.Definition, .Dock = DockStyle.Top, .Height = 32})
        Dim list As New WeldaVan.DataWindow.DataStore(report.DataWindow)
        list.Retrieve(If(report.ArgumentList, {}))
        viewer.SetDataStore(list, True)
        viewer.SetReadOnly(True)
        popup.Show(Host)
    End Sub

    Public Function OpenList(dataWindow As String, title As String, ParamArray arguments As Object()) As Sheet
        Dim sheet As New Sheet(Me, "w_sheet_list", title)
        sheet.ShowList(dataWindow, arguments)
        Return sheet
    End Function

    ''' <summary>
    ''' Opens the detail screen of a record: the 019 detail whose DetailName is the object type (contact gives
    ''' ContactDetail, proditem ProductDetail ...) loaded through ComDetail and handed to the shell; a type without one opens
    ''' the web detail (028 SheetFactory.GetHtmlDetail).
    ''' </summary>
    Public Function OpenDetail(objectType As String, objectId As String) As Sheet
        Dim detailType = GetDetailType(objectType)
        Dim opener = Me.ActiveSheet
        Dim sheet As New Sheet(Me, "w_sheet_detail_" & LCase(objectType), objectType & " " & objectId)
        If detailType Is Nothing Then
            ' A record type without a detail screen of its own opens the web app's detail (its parent: the window it was opened from).
            sheet.ShowHtmlDetail(_crm.GetSheetFactory().GetHtmlDetail(objectType, objectId, If(opener Is Nothing, 0, opener.Handle.ToInt32())))
        Else
            sheet.ShowDetail(CType(Activator.CreateInstance(detailType), BaseDetail), objectId)
        End If
        Return sheet
    End Function

    ''' <summary>019's detail screens by the record type each names as its DetailName (contact, proditem, prodcatg, sledger ...).</summary>
    Private Shared _detailTypes As Dictionary(Of String, Type)

    Private Shared Function GetDetailType(objectType As String) As Type
        If _detailTypes Is Nothing Then
            _detailTypes = New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
            For Each t In GetType(BaseDetail).Assembly.GetTypes()
                If t.IsAbstract OrElse Not GetType(BaseDetail).IsAssignableFrom(t) OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
                Using detail = CType(Activator.CreateInstance(t), BaseDetail)
                    _detailTypes(detail.DetailName) = t
                End Using
            Next
        End If
        Dim found As Type = Nothing
        _detailTypes.TryGetValue(objectType, found)
        Return found
    End Function

    ''' <summary>
    ''' A sheet that closes is destroyed as an MDI child: the frame tells the MDI client (and so the
    ''' shell, which watches it) with WM_MDIDESTROY, as the Windows MDI client does.
    ''' </summary>
    Friend Sub SheetClosed(sheet As Sheet)
        DispatchMessage(Client.Handle, WM_MDIDESTROY, sheet.Handle, IntPtr.Zero)
        Dim nextSheet = Me.Sheets.LastOrDefault(Function(s) s IsNot sheet AndAlso Not s.IsDisposed)
        If nextSheet IsNot Nothing Then Client.Activate(nextSheet)
    End Sub

    ''' <summary>
    ''' Sends a message through Windows Forms' own message dispatch, so every window procedure of the
    ''' window (the control's and those that subclass it) receives it.
    ''' </summary>
    Friend Shared Sub DispatchMessage(hWnd As IntPtr, msg As Integer, wParam As IntPtr, lParam As IntPtr)
        Dim xplat = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")
        Dim msgType = GetType(Control).Assembly.GetType("System.Windows.Forms.Msg")
        Dim send = If(xplat Is Nothing OrElse msgType Is Nothing, Nothing, xplat.GetMethod("SendMessage", BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, {GetType(IntPtr), msgType, GetType(IntPtr), GetType(IntPtr)}, Nothing))
        If send IsNot Nothing Then
            send.Invoke(Nothing, {hWnd, [Enum].ToObject(msgType, msg), wParam, lParam})
        Else
            WeldaVan.UI.Native.NativeMethods.SendMessage(hWnd, CUInt(msg), wParam, lParam)
        End If
    End Sub
End Class

''' <summary>
''' The frame's MDI client window (the shell finds it by this class name): the sheets are its child
''' windows, one in front. WM_MDIACTIVATE brings the sheet it names to the front.
''' </summary>
Public Class MDIClient
    Inherits Panel

    Private Const WM_MDIACTIVATE As Integer = &H222
    Private ReadOnly _frame As CrmFrame

    Public Sub New(frame As CrmFrame)
        _frame = frame
        Me.Dock = DockStyle.Fill
        Me.BackColor = SystemColors.AppWorkspace
    End Sub

    Public ReadOnly Property ActiveSheet As Sheet
        Get
            Return Me.Controls.OfType(Of Sheet)().FirstOrDefault(Function(s) s.Visible AndAlso Not s.IsDisposed)
        End Get
    End Property

    Public Sub Add(sheet As Sheet)
        sheet.TopLevel = False
        sheet.FormBorderStyle = FormBorderStyle.None
        sheet.Dock = DockStyle.Fill
        Me.Controls.Add(sheet)
    End Sub

    Public Sub Activate(sheet As Sheet)
        If sheet Is Nothing OrElse sheet.IsDisposed Then Return
        sheet.Show()
        sheet.BringToFront()
        For Each other In Me.Controls.OfType(Of Sheet)().ToList()
            If other IsNot sheet Then other.Hide()
        Next
        _frame.SheetActivated(sheet)
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        If m.Msg = WM_MDIACTIVATE Then
            Activate(TryCast(Control.FromHandle(m.WParam), Sheet))
            Return
        End If
        MyBase.WndProc(m)
    End Sub
End Class

''' <summary>
''' One window of the CRM (a PowerBuilder sheet): a title bar (the shell's, so the window gets a
''' tab) over a list or a detail screen.
''' </summary>
Public Class Sheet
    Inherits Form

    Private ReadOnly _frame As CrmFrame
    Private ReadOnly _titlePlaceholder As New Panel With {.Dock = DockStyle.Top, .Height = 32}
    Private ReadOnly _body As New Panel With {.Dock = DockStyle.Fill}
    Private _titleBar As WeldaVan.CrmCore.UI.TitleBarControl
    Private _viewer As ReportViewer
    Private _viewer2 As ReportViewer
    Private _dataWindow As String
    Private _arguments As Object()
    Private _comDetail As ComDetail

    Public Sub New(frame As CrmFrame, className As String, title As String)
        _frame = frame
        Me.Name = className
        Me.Text = title
        frame.Client.Add(Me)
        Me.Controls.Add(_body)
        Me.Controls.Add(_titlePlaceholder)
    End Sub

    Public ReadOnly Property Viewer As ReportViewer
        Get
            Return _viewer
        End Get
    End Property

    Public ReadOnly Property Detail As ComDetail
        Get
            Return _comDetail
        End Get
    End Property

    Private Sub ShowWithTitleBar()
        Me.Show()
        _titleBar = New WeldaVan.CrmCore.UI.TitleBarControl()
        _titleBar.Text = Me.Text
        _titleBar.Initialise(_titlePlaceholder.Handle.ToInt32())
    End Sub

    Public Sub ShowList(dataWindow As String, arguments As Object())
        _dataWindow = dataWindow
        _arguments = arguments
        _viewer = New ReportViewer With {.Dock = DockStyle.Fill}
        _body.Controls.Add(_viewer)
        ShowWithTitleBar()
        Dim report As New WeldaVan.DataWindow.DataStore(dataWindow)
        report.Retrieve(arguments)
        _viewer.SetDataStore(report, True)
        ' A list is a report to open records from: its rows drill down (019's DrillDownService, WindowAction "openwindow").
        _viewer.SetReadOnly(True)
        _viewer.DrillDownEnabled = True
        _frame.Client.Activate(Me)
        ' A list can be opened again (the title bar's Duplicate).
        _frame.Host?.SetAllowDuplicateTab(Me.Handle.ToInt32(), True)
    End Sub

    Public Sub ShowDetail(detail As BaseDetail, objectId As String)
        _comDetail = New ComDetail()
        _comDetail.SetInternalDetail(detail)
        ShowWithTitleBar()
        _comDetail.SetPbHandle(Me.Handle.ToInt32())
        ' The sheet is activated first (the CRM learns of the window), then the detail is handed to the shell, then it
        ' loads the record: the shell hears of the record (the detail's ObjectIdChanged) and fills its ribbon for it.
        _frame.Client.Activate(Me)
        _frame.Host?.SetDetail(Me.Handle.ToInt32(), _comDetail)
        If _comDetail.LoadObjectId(objectId) < 1 OrElse detail.GetDetailReport() Is Nothing Then
            ' Not found, not allowed, or a detail without a report of its own (dashboard): the window closes.
            Close()
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(New KeyNotFoundException(Me.Text & " could not be opened."))
            Return
        End If
        _viewer = New ReportViewer With {.Dock = DockStyle.Fill}
        _body.Controls.Add(_viewer)
        _viewer.SetDataStore(detail.GetDetailReport(), True)
        ' A contact's or division's address part: the detail's second report, under the first.
        If detail.GetDetail2Report() IsNot Nothing Then
            _viewer2 = New ReportViewer With {.Dock = DockStyle.Bottom, .Height = 120}
            _body.Controls.Add(_viewer2)
            _viewer2.SetDataStore(detail.GetDetail2Report(), True)
            AddHandler _viewer2.DataWindowControl.EditChanged, AddressOf BeginEdit
        End If
        ' As the frame program's sheet does, the detail hears when the user begins to edit (the shell then enables the
        ' buttons of the record's selected ribbon tab) and, once the edit is saved, that it is over.
        AddHandler _viewer.DataWindowControl.EditChanged, AddressOf BeginEdit
    End Sub

    Private Sub BeginEdit(sender As Object, e As EventArgs)
        _comDetail.SetEditMode(True)
    End Sub

    ''' <summary>A report's search control (028's ComSearch) placed in the sheet's body, its search run.</summary>
    Public Sub ShowReport(report As WeldaVan.CrmCore.Search.ComSearch)
        ShowWithTitleBar()
        ' The control is placed in its holder before the holder joins the sheet: as in the frame program's window, which is
        ' no .NET form, the control finds no form above it when it is placed (a report dialog is the only form it takes).
        Dim holder As New Panel With {.Dock = DockStyle.Fill}
        report.Initialise(holder.Handle.ToInt32())
        report.SearchControl.Dock = DockStyle.Fill
        _body.Controls.Add(holder)
        ' Now in the shell's window: the control tells the shell of itself (the window's report control).
        report.SearchControl.NotifyCrmHost(IntPtr.Zero)
        _frame.Client.Activate(Me)
        report.Search()
    End Sub

    ''' <summary>The web detail (028's HtmlDetailControl) placed in the sheet's body.</summary>
    Public Sub ShowHtmlDetail(detail As HtmlDetailControl)
        ShowWithTitleBar()
        detail.Initialise(_body.Handle.ToInt32())
        _frame.Client.Activate(Me)
    End Sub

    ''' <summary>The frame program's pfc_saveas: asks for the file, then saves the list in the type.</summary>
    Public Sub SaveAs(type As DwSaveAsType)
        _viewer?.DataWindowControl.ShowSaveAsDialog(Me.Text, CType(CInt(type), Sybase.DataWindow.FileSaveAsType))
    End Sub

    Public Function SaveAs(fileName As String, type As DwSaveAsType) As Integer
        Return _viewer.DataWindowControl.SaveAs(fileName, CType(CInt(type), Sybase.DataWindow.FileSaveAsType))
    End Function

    ''' <summary>
    ''' The frame program's pfc_save: a detail's edits, once its required fields are filled in, saved through ComDetail.
    ''' </summary>
    Public Function Save() As Integer
        If _comDetail Is Nothing Then Return 0
        Dim control = _viewer.DataWindowControl
        control.AcceptText()
        Dim missing = control.GetMissingRequiredFields()
        If _viewer2 IsNot Nothing Then
            _viewer2.AcceptText()
            missing.AddRange(_viewer2.DataWindowControl.GetMissingRequiredFields())
        End If
        If missing.Count > 0 Then
            control.ShowMissingRequiredFieldsMessage(missing)
            Return -1
        End If
        Dim saved = _comDetail.Save(control.GetFullState().ToByteArray(), If(_viewer2 Is Nothing, Nothing, _viewer2.DataWindowControl.GetFullState().ToByteArray()))
        If saved = 1 Then _comDetail.SetEditMode(False)
        Return saved
    End Function

    Public Sub Print()
        _viewer?.DataWindowControl.ShowPrintDialog()
    End Sub

    Public Sub Duplicate()
        If _dataWindow IsNot Nothing Then _frame.OpenList(_dataWindow, Me.Text, _arguments)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        _frame.SheetClosed(Me)
        _comDetail?.Dispose()
        MyBase.OnFormClosed(e)
    End Sub
End Class
