' Hosts the main window of a separate native CRM application inside a Telerik ribbon form and
' exposes COM-visible methods through which that application drives the host. The constructor
' wires CRM events and the backstage menu while the form stays hidden, because SetVisibleCore only
' lets it show once _show is set. Initialise then reparents the CRM window into pnlCrmHost, and
' MakeFormVisible finally reveals the form. Selecting a window picks the contextual ribbon tab and
' subscribes to the window's detail events, and those handlers restyle the contextual buttons. A
' close request is passed to the CRM application first; only ForceClose, triggered by
' CRM.ApplicationClosing, lets the form really close and unhook its events.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports WeldaVan.CrmCore.Application
Imports WeldaVan.CrmCore.Native
Imports WeldaVan.Extensibility
Imports WeldaVan.STS
Imports WeldaVan.UI
Imports WeldaVan.UI.CRM.Detail
Imports WeldaVan.UI.Detail
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Native
Imports Telerik.WinControls.UI

Namespace CrmCore.UI
<ComClass("7fbdf9cf-dd2b-4d58-917a-6e6efbe0bc35", "efb3078d-7383-425b-acd1-1de5879b7ad3", "c921d31b-2ace-4086-919c-f24067bb88ae")>
Partial Public Class CrmHostForm
    Inherits WeldaVan.UI.Forms.RibbonForm
    ''' <summary>
    ''' These three constants repeat the GUIDs given to the ComClass attribute above and must stay
    ''' identical to them, or the registered COM identity and the constants will disagree.
    ''' </summary>
    Public Const ClassId As String = "7fbdf9cf-dd2b-4d58-917a-6e6efbe0bc35"
    Public Const InterfaceId As String = "efb3078d-7383-425b-acd1-1de5879b7ad3"
    Public Const EventsId As String = "c921d31b-2ace-4086-919c-f24067bb88ae"

    ''' <summary>
    ''' Assigned in the constructor, so the most recently constructed form wins; Nothing until then.
    ''' Event handlers below reach the form through Instance rather than Me.
    ''' </summary>
    Private Shared _instance As CrmHostForm
    Public Shared ReadOnly Property Instance() As CrmHostForm
        Get
            Return _instance
        End Get
    End Property
    ''' <summary>
    ''' Hands the designer's ribbon to the RibbonForm base class so that base code works on rbMain.
    ''' </summary>
    Public Overrides ReadOnly Property Ribbon As RadRibbonBar
        Get
            Return rbMain
        End Get
    End Property
    Private WithEvents _ribbonHelper As RibbonHelper
    Private WithEvents _backstageView As BackstageViewMenu
    ''' <summary>
    ''' Stays False until the end of the constructor, so OnLayout skips ResizeCrm and
    ''' PositionBackstageMenu during InitializeComponent, before _backstageView exists.
    ''' </summary>
    Private _initialised As Boolean = False
    ''' <summary>
    ''' Set only by ForceClose; while False, OnFormClosing cancels every close and asks the CRM
    ''' application to close instead.
    ''' </summary>
    Private _forceClose As Boolean
    ''' <summary>
    ''' True only while OnFormClosing sends the close message, so CRM_WindowSelected ignores the
    ''' selection changes raised while windows are being closed.
    ''' </summary>
    Private _formClosing As Boolean = False
    ''' <summary>
    ''' Gate read by SetVisibleCore; False until MakeFormVisible, so earlier Show or Visible calls
    ''' leave the form hidden.
    ''' </summary>
    Private _show As Boolean = False
    Private _clientInfo As ClientInfo
    ''' <summary>
    ''' One-shot flag: only the first CRM_WindowOpened call converts the CRM window to a child
    ''' window.
    ''' </summary>
    Private _setChildNeeded As Boolean = True
    ''' <summary>
    ''' Handle of the window whose contextual buttons were last styled; CRM_WindowSelected compares
    ''' against it to skip restyling when the same window is reselected.
    ''' </summary>
    Private _lastSelectedWindowHandle As IntPtr
    ''' <summary>
    ''' Created lazily by GetEventManager; stays Nothing until that method is first called.
    ''' </summary>
    Public _eventManager As Integration.EventManager
    ''' <summary>
    ''' Detail supplied through SetDetail, kept so its handlers can be removed before a new detail
    ''' replaces it.
    ''' </summary>
    Private _currentDetail As IDetail

    Friend Property LastSelectedWindowHandle As IntPtr
        Get
            Return _lastSelectedWindowHandle
        End Get
        Set(value As IntPtr)
            _lastSelectedWindowHandle = value
        End Set
    End Property

    Friend ReadOnly Property ClientInfo As ClientInfo
        Get
            Return _clientInfo
        End Get
    End Property

    Friend ReadOnly Property RibbonHelper As RibbonHelper
        Get
            Return _ribbonHelper
        End Get
    End Property

    Friend Function CurrentTheme() As Themes.Theme
        Return Config.ActiveTheme
    End Function

    Public Sub New()
        Try
            ' CefSharp can be initialised only once per process, so a second construction skips
            ' it; GPU use and CEF logging are switched off here.
            If Not CefSharp.Cef.IsInitialized Then
                Dim settings = New CefSharp.CefSettings()
                settings.CefCommandLineArgs.Add("disable-gpu", "1") 'Disable GPU acceleration
                settings.LogSeverity = CefSharp.LogSeverity.Disable
                CefSharp.Cef.Initialize(settings)
            End If

            Configuration.ClientTracking.TrackActivity(LCase("open-crmdesktopapp"), Nothing, True)

            ' Assigned early so Instance works for code reached during the rest of construction,
            ' including the ThreadException handler added below.
            _instance = Me

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Fix docking panels not staying open when focus is changed to CRM
            DockContainer1.MainPanel = pnlCrmControls
            PanelManager.MainDocContainer = DockContainer1

            ' This makes the form have no background (border etc)
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            ' Zero opacity keeps the form unseen during setup; MakeFormVisible raises it to 1 once
            ' the CRM window is in place.
            Me.Opacity = 0

            ' Add any initialization after the InitializeComponent() call.
            rbMain.ApplicationMenuStyle = ApplicationMenuStyle.ApplicationMenu

            ' These five handlers are removed again on the ForceClose path of OnFormClosing, so
            ' any handler added here needs a matching RemoveHandler there.
            AddHandler rbMain.RibbonBarElement.ApplicationButtonElement.Click, AddressOf RibbonBarApplicationButton_Click

            AddHandler CRM.WindowOpened, AddressOf CRM_WindowOpened
            AddHandler CRM.ApplicationClosing, AddressOf CRM_ApplicationClosing
            AddHandler CRM.WindowSelected, AddressOf CRM_WindowSelected
            AddHandler CRM.AccountsConnectedChanged, AddressOf CRM_AccountsConnectedChanged
            ' Moving the label onto the ribbon lets it draw in the ribbon's caption area; OnLayout
            ' later hides or right-aligns it.
            lblUserName.Parent = rbMain

            _backstageView = New BackstageViewMenu()
            _backstageView.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            _backstageView.Visible = False
            ' We want this object to be positioned in the client area, but on top of the ribbon bar.
            ' This is achieved by adding it this way to the controls collection, i.e. it will be
            ' added the the list before the other controls will be so its z-order will default to be
            ' higher than those added later.
            Controls.Add(_backstageView)

            AddHelpButton()

            ' Set last, once the backstage view and help button exist, so OnLayout can rely on
            ' them.
            _initialised = True

            ' We need to warm up the logon process for the success plans access token
            ' (assuming a logon has already occured) - as well as authorise the request at server level
            Task.Run(
                    Sub()
                        ' Fire-and-forget request for the OData metadata with the current bearer
                        ' token, made only to warm up the token; the body is never read, and every
                        ' exception is swallowed so a network failure does not affect startup.
                        Try
                            Dim req As System.Net.WebRequest = System.Net.WebRequest.Create("https://odata." + App.SharedInstance.GetInstallation().Get365Domain() & "/$metadata")
                            req.Headers.Add(System.Net.HttpRequestHeader.Authorization, "Bearer " + App.SharedInstance.AccessToken)
                            Using resp As System.Net.WebResponse = req.GetResponse
                                Using rdr As StreamReader = New StreamReader(resp.GetResponseStream)
                                End Using
                            End Using
                        Catch ex As Exception

                        End Try
                    End Sub)

            HtmlDetailControl.InitaliseCef()

            ' Process-wide handler for unhandled UI-thread exceptions: it logs the exception,
            ' hides the form and shows a message, and the application keeps running.
            AddHandler System.Windows.Forms.Application.ThreadException,
                Sub(s As Object, e As System.Threading.ThreadExceptionEventArgs)
                    App.SharedInstance.GetLogger().WriteLine("This was caught by the thread exception: " & e.ToString() & vbCrLf & e.Exception.ToString())
                    Instance.Visible = False
                    MessageBox.Show("Propect 365 CRM has encountered an unhandled error.  We recommend you restart the application.")
                End Sub
        Catch ex As Exception
            ' Any failure while constructing shows the exception text and ends the process with
            ' exit code -999.
            MsgBox(ex.ToString)
            Environment.Exit(-999)
        End Try

    End Sub

    ''' <summary>
    ''' Subscribes the host's detail handlers to the selected window's HTML detail, if it has one.
    ''' </summary>
    Friend Sub UpdateDetail()
        If CRM.SelectedWindow.HtmlDetail IsNot Nothing Then
            RegisterDetail(CRM.SelectedWindow.HtmlDetail)
        End If
    End Sub

    ''' <summary>
    ''' Adds a help button to the right hand corner of the ribbon bar
    ''' </summary>
    Private Sub AddHelpButton()
        Dim objBtnHelp As New RadButtonElement()
        objBtnHelp.Image = WeldaVan.UI.Resources.PSCRMRibbon.other_ribbon_menu_help_png
        Dim objBtnMin As RadButtonElement = rbMain.RibbonBarElement.RibbonCaption.MinimizeButton
        ' Inserting at the minimize button's current index places the help button just left of it,
        ' pushing minimize and the other caption buttons to the right.
        objBtnMin.Parent.Children.Insert(objBtnMin.Parent.Children.IndexOf(objBtnMin), objBtnHelp)
        AddHandler objBtnHelp.Click, AddressOf HandleHelpButtonClicked
    End Sub

    Protected Overrides Sub SetVisibleCore(value As Boolean)
        ' Visibility is ANDed with _show: while _show is False, Show() or Visible = True end up as
        ' SetVisibleCore(False), and once MakeFormVisible sets _show the form behaves normally.
        MyBase.SetVisibleCore(value AndAlso _show)
    End Sub

    Private Sub HandleHelpButtonClicked(sender As Object, e As EventArgs)
        Try
            ' Opens the installation's help site with the shell's default handler; failures go to
            ' ExceptionManager rather than the caller.
            System.Diagnostics.Process.Start("https://help." + App.SharedInstance.GetInstallation().Get365Domain())
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
        MyBase.OnLayout(levent)

        Try
            ' Layout can fire during InitializeComponent, before the backstage view exists, so the
            ' work waits for _initialised.
            If _initialised Then
                ResizeCrm()
                PositionBackstageMenu()

                ' If the ribbon tabs have been created then see if the user name needs to be hidden
                If rbMain.RibbonBarElement.TabStripElement.TabItems.Count > 0 Then
                    ' Find the rightmost edge of the ribbon tabs
                    Dim rightMostTab As Integer = (From t As Telerik.WinControls.RadItem In rbMain.RibbonBarElement.TabStripElement.TabItems Where t.Visibility = Telerik.WinControls.ElementVisibility.Visible Select t.ControlBoundingRectangle.X + t.ControlBoundingRectangle.Width).Max() + 20
                    ' rightMostTab is the largest right edge among visible tabs plus a 20-pixel
                    ' margin; with tabs ending at 300 and 480 it is 500, and the label shows only
                    ' if its left edge is beyond 500.
                    lblUserName.Visible = lblUserName.Left > rightMostTab
                    If lblUserName.Visible Then
                        ' A visible label is right-aligned against the user icon, leaving room for
                        ' its image spacing and the form's right padding.
                        lblUserName.Left = pbUserIcon.Left - lblUserName.Width - lblUserName.ImageSpacing - Padding.Right
                    End If
                End If
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    <ComVisible(True)>
    Public Function GetEventManager() As Integration.EventManager
        ' Lazily creates the event manager, so every later call returns the same instance.
        If _eventManager Is Nothing Then
            _eventManager = New Integration.EventManager()
        End If
        Return _eventManager
    End Function

    <ComVisible(True)>
    Public Sub SetChildStyle(child As Boolean)
        ' Read-modify-write of the CRM window's style that toggles only WS_CHILD and keeps every
        ' other style bit.
        Dim style As Long = NativeMethods.GetWindowLong(CRM.Handle, NativeMethods.WindowLongFlags.GWL_STYLE)
        If child Then
            style = style Or CLng(NativeMethods.WindowStyles.WS_CHILD)
        Else
            style = style And (Not CLng(NativeMethods.WindowStyles.WS_CHILD))
        End If

        NativeMethods.SetWindowLong(CRM.Handle, NativeMethods.WindowLongFlags.GWL_STYLE, New IntPtr(style))
    End Sub

    ''' <summary>
    ''' Main initialisation routine called once only from PowerBuilder
    ''' </summary>
    <ComVisible(True)>
    Public Sub Initialise(mainWindowHandle As Integer, args As String, clientInfo As ClientInfo)
        ' Reports failures in a message box and does not rethrow, so the COM caller receives no
        ' error.
        Try
            InitialiseInternal(mainWindowHandle, args, clientInfo)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Public Function GetWindowHandle() As Integer
        ' Returns the handle of Config.ParentForm when one is set, otherwise this form's own
        ' handle, truncated to Integer for COM.
        If Config.ParentForm IsNot Nothing Then
            Return Config.ParentForm.Handle.ToInt32
        Else
            Return Me.Handle.ToInt32
        End If
    End Function

    Private Sub InitialiseInternal(mainWindowHandle As Integer, args As String, clientInfo As ClientInfo)
        Try
            ' CRM.Initialise must run first, because SetParent, ResizeCrm and the other steps
            ' below use CRM.Handle.
            CRM.Initialise(New IntPtr(mainWindowHandle))
            _clientInfo = clientInfo

            ' _ribbonHelper exists only from this point, so LoadMenu, the backstage VisibleChanged
            ' handler and the button styling need Initialise to have run.
            _ribbonHelper = New RibbonHelper(rbMain)

            StyleForm()

            If Not DesignMode Then
                ' Set the Parent of the CRM window to the host.
                NativeMethods.SetParent(CRM.Handle, pnlCrmHost.Handle)
                ResizeCrm()

                ' Set a property so that we can identify windows are CRM Hosts
                NativeMethods.SetProp(Handle, "PSCRMHostForm", New IntPtr(1))
            End If

            ' This will display the CLI parameters in the Windows Form Title Bar
            Text = args

            ' The Show statement is invoked from here to remain consistent 
            ' with the activation behaviour of the PowerBuilder application.
            Show()

            ' The Favourites.Reloaded handler below closes a chain: TabsBuilt triggers
            ' Favourites.Reload, whose Reloaded event rebuilds the favourites tab.
            PanelManager.ReloadLastSaved()

            AddHandler PanelManager.Favourites.Reloaded, AddressOf FavouritesControl_Reloaded

            AddHandler StandardRetrievalEngine.ExtensionLoaded, AddressOf HandleExtensionLoaded

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub HandleExtensionLoaded(sender As Object, e As ExtensionLoadedEventArgs)
    End Sub

    ''' <summary>
    ''' Called to make the host form appear in the multiple document environment
    ''' </summary>
    ''' <returns></returns>
    <ComVisible(True)>
    Public Function MakeFormVisible() As Integer
        Try
            ' _show must become True before Visible = True, or SetVisibleCore would keep the form
            ' hidden.
            _show = True
            Visible = True
            ' The form stays transparent while it is brought forward and the tabs are initialised,
            ' then Opacity = 1 reveals the finished layout in one step.
            Opacity = 0
            BringToFront()
            Activate()
            CrmTabs.Initialise()
            MDIHelper.SetBevel(CRM.MdiFrameHandle, False)
            Opacity = 1 ' Attempt form transition by showing form late and setting opacity
            Config.SetParentForm(Me)
            ' Uses the client info stored by InitialiseInternal, so Initialise must come before
            ' this call.
            _backstageView.ClientInfo = _clientInfo
            PanelManager.Tasks.Initialise()
            ' Returns 1 on success; -1 means an exception was already reported through
            ' ExceptionManager.
            Return 1
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
            Return -1
        End Try
    End Function

    Public Sub RefreshPanel(as_panelName As String)
        Try
            PanelManager.RefreshTab(as_panelName)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    <ComVisible(True)>
    Public Sub LockTab(ai_hWnd As Integer, ab_lock As Boolean)
        ' Passes the raw window handle to CrmTabs unchanged.
        CrmTabs.LockTab(ai_hWnd, ab_lock)
    End Sub

    <ComVisible(True)>
    Public Sub SetAllowDuplicateTab(ai_hWnd As Integer, ab_allow As Boolean)
        CrmTabs.SetAllowDuplicateTab(ai_hWnd, ab_allow)
    End Sub

    <ComVisible(True)>
    Public Sub LoadMenu()
        Try
            ' StyleRibbon is overridden below with an empty body, so base styling runs only
            ' through this explicit MyBase call, after which the database tabs are built.
            MyBase.StyleRibbon()
            _ribbonHelper.BuildDatabaseTabs()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    <ComVisible(True)>
    Public Function GetCustomiserObjects(type As String) As String
        Dim extensions As New List(Of String)()

        ' Next add built in menu / ribbon customisations
        Select Case type
            Case "ribbon"
                Dim sql As String = Resources.Resources.SQL_RIBBON_CUSTOMISEROBJECTS
                Return App.SharedInstance.GetConnectionFactory.GetConnectionManager.ExecuteScalar(sql)
            Case "menu"
                Dim sql As String = Resources.Resources.SQL_MENU_CUSTOMISEROBJECTS
                Return App.SharedInstance.GetConnectionFactory.GetConnectionManager.ExecuteScalar(sql)
            Case Else
                Return ""
        End Select
    End Function

    <ComVisible(True)>
    Public Function SetDetail(handle As Integer, comDetail As ComDetail) As Integer
        ' The previous detail's handlers are removed first so that replacing the detail does not
        ' leave them subscribed.
        If _currentDetail IsNot Nothing Then
            UnregisterDetail(_currentDetail)
        End If

        _currentDetail = comDetail.GetInternalDetail()
        ' When the COM detail has no internal detail, _currentDetail stays Nothing and no window
        ' is changed; the function still returns 1.
        If _currentDetail IsNot Nothing Then
            CRM.FindWindow(New IntPtr(handle)).SetDetail(_currentDetail)
            RegisterDetail(_currentDetail)
        End If

        Return 1
    End Function

    ''' <summary>
    ''' RegisterDetail and UnregisterDetail must name the same three events and handlers, or a
    ''' replaced detail keeps raising into this form.
    ''' </summary>
    Private Sub RegisterDetail(detail As IDetail)
        AddHandler detail.ObjectIdChanged, AddressOf HandleDetailObjectIdChanged
        AddHandler detail.BeginModify, AddressOf HandleDetailBeginModify
        AddHandler detail.EndModify, AddressOf HandleDetailEndModify
    End Sub

    Private Sub UnregisterDetail(detail As IDetail)
        RemoveHandler detail.ObjectIdChanged, AddressOf HandleDetailObjectIdChanged
        RemoveHandler detail.BeginModify, AddressOf HandleDetailBeginModify
        RemoveHandler detail.EndModify, AddressOf HandleDetailEndModify
    End Sub

    ''' <summary>
    ''' Empty so the base class's own StyleRibbon calls do nothing; LoadMenu triggers the base
    ''' styling when it is wanted.
    ''' </summary>
    Protected Overrides Sub StyleRibbon()
    End Sub

    Friend Enum FrameMessage As Integer
        ''' <summary>
        ''' Custom messages are offsets from 1023, giving DoAction = 1026 and Close = 1027.
        ''' </summary>
        PBM_CUSTOM = 1023
        ' These PBM_CUSTOM messages are used by the PowerBuilder app to communicate commands to the CRM
        DoAction = PBM_CUSTOM + 3
        Close = PBM_CUSTOM + 4
    End Enum

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base handler always runs first; the cases below only add behaviour and never
        ' suppress a message.
        MyBase.WndProc(m)

        Const WM_SYSCOMMAND As Int32 = &H112
        Const SC_KEYMENU As Int32 = &HF100
        Const WM_PARENTNOTIFY As Integer = 528     '0x210
        Const WM_CRMFRAMENOTIFY As Integer = 48059 '0xBBBB, what 019's CrmDotNetFrame.NotifyCrmHost sends with the frame's handle

        Select Case m.Msg
            Case WM_SYSCOMMAND
                If m.WParam = New IntPtr(SC_KEYMENU + 13) Then
                    ' ctrl key combination
                    Try

                        ' Reflection reaches the Telerik ribbon's non-public ribbonBehavior field
                        ' and calls its InitializeKeyMap; if those internals are renamed the call
                        ' throws, and the empty Catch drops it.
                        Dim rbh As Object = rbMain.GetType().GetField("ribbonBehavior", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(rbMain)

                        ' ctrl = 13  (0x0D)
                        rbh.GetType().GetMethod("InitializeKeyMap", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(rbh, Nothing)
                    Catch ex As Exception
                    End Try
                End If

            Case WM_PARENTNOTIFY, WM_CRMFRAMENOTIFY
                Try
                    ' WM_PARENTNOTIFY carries the child's handle in lParam, the frame notify in wParam.
                    ' If the control found is not a CrmDotNetFrame, the cast throws and the
                    ' notification is ignored.
                    Dim parent As Control = Control.FromChildHandle(If(m.Msg = WM_PARENTNOTIFY, m.LParam, m.WParam))

                    ' FromChildHandle returns Nothing when no .NET control owns the handle, and
                    ' such messages are ignored.
                    If parent IsNot Nothing Then
                        CRM.HandleFrameNotify(CType(parent, WeldaVan.UI.CRM.Controls.CrmDotNetFrame))
                    End If
                Catch ex As Exception

                End Try
        End Select
    End Sub

    Private Sub CrmHostForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Dim appManifestName As String = My.Application.Info.AssemblyName
        Const subKey As String = "FormSettings"
        Dim sectionName As String = "CrmHostForm"
        ' The window state is saved on every close attempt, since this handler runs inside
        ' MyBase.OnFormClosing before the close is cancelled.
        SaveSetting(appManifestName, subKey, sectionName & ".WindowState", CInt(WindowState).ToString)

        ' Bounds are saved only in the Normal state, so a maximised or minimised window does not
        ' overwrite the restored size and position.
        If CInt(WindowState) = FormWindowState.Normal Then
            SaveSetting(appManifestName, subKey, sectionName & ".X", Location.X.ToString)
            SaveSetting(appManifestName, subKey, sectionName & ".Y", Location.Y.ToString)
            SaveSetting(appManifestName, subKey, sectionName & ".Width", Size.Width.ToString)
            SaveSetting(appManifestName, subKey, sectionName & ".Height", Size.Height.ToString)
        End If
    End Sub

    Private Sub _LoadFormSettings()
        Dim XPos As Integer, YPos As Integer, Width As Integer, Height As Integer
        Dim StrIn As String
        Dim subKey As String = "CrmHostForm"
        Dim appManifestName As String = My.Application.Info.AssemblyName

        ' Saved bounds are applied only to sizable borders; missing or non-numeric values leave
        ' the field at 0, which skips that step.
        If Me.FormBorderStyle = FormBorderStyle.Sizable Or FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            StrIn = GetSetting(appManifestName, "FormSettings", subKey & ".X", "")
            If IsNumeric(StrIn) Then XPos = CInt(StrIn)

            StrIn = GetSetting(appManifestName, "FormSettings", subKey & ".Y", "")
            If IsNumeric(StrIn) Then YPos = CInt(StrIn)

            ' Both coordinates must be positive, so a saved position such as X = 0, Y = 120 is not
            ' restored and the form keeps its default location.
            If XPos > 0 And YPos > 0 Then
                Me.Location = New System.Drawing.Point(XPos, YPos)
            End If

            StrIn = GetSetting(appManifestName, "FormSettings", subKey & ".Width", "")
            If IsNumeric(StrIn) Then Width = CInt(StrIn)

            StrIn = GetSetting(appManifestName, "FormSettings", subKey & ".Height", "")
            If IsNumeric(StrIn) Then Height = CInt(StrIn)

            If Width > 0 And Height > 0 Then
                Me.Size = New System.Drawing.Size(Width, Height)
            End If

            ' The window state is applied after the size, so a saved Normal size is in place
            ' before the form is maximised.
            StrIn = GetSetting(appManifestName, "FormSettings", subKey & ".WindowState", "")
            If IsNumeric(StrIn) Then
                Me.WindowState = CType(CInt(StrIn), System.Windows.Forms.FormWindowState)
            End If
        End If
    End Sub


    Private Sub CrmHostForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Restores saved bounds, then keeps the form hidden; MakeFormVisible is what shows it.
        _LoadFormSettings()
        Me.Visible = False
    End Sub

    Private Sub pnlCrmControls_Resize(sender As Object, e As EventArgs) Handles pnlCrmControls.Resize
        ResizeCrm()
    End Sub

    Private Sub ResizeCrm()
        ' Sizes the native CRM window to the host panel, both on panel resize and on layout.
        CRM.Resize(pnlCrmHost.Width, pnlCrmHost.Height)
    End Sub

    Private Sub pbFormIcon_MouseClick(sender As Object, e As MouseEventArgs) Handles pbFormIcon.MouseClick
        ' Clicking the form icon shows the system menu and runs whichever command was chosen.
        ProcessSystemCommand(ShowSystemMenu())
    End Sub

    Private Sub pbFormIcon_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles pbFormIcon.MouseDoubleClick
        If e.Button = MouseButtons.Left Then
            ' A left double-click closes like a standard window icon, which still goes through
            ' OnFormClosing and the CRM close request.
            Close()
        End If
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' The base call raises FormClosing first, so the settings are saved before this method
        ' decides whether to cancel.
        MyBase.OnFormClosing(e)

        If Not _forceClose Then
            _formClosing = True
            ' A normal close is cancelled and handed to the CRM application, which may close its
            ' windows or refuse.
            e.Cancel = True

            ' _formClosing brackets this call so selection changes raised while windows close do
            ' not touch the ribbon.
            CRM.SendMessage(CRM.AppMessage.Close, 0)

            _formClosing = False

            ' If any windows remained open, then don't close the form.
            If CRM.OpenWindows.Count > 0 Then
                CRM_WindowSelected(CRM.SelectedWindow, EventArgs.Empty)
            End If
        Else
            ' On the forced path the handlers added in the constructor are removed so CRM events
            ' stop reaching this form.
            RemoveHandler rbMain.RibbonBarElement.ApplicationButtonElement.Click, AddressOf RibbonBarApplicationButton_Click

            RemoveHandler CRM.WindowOpened, AddressOf CRM_WindowOpened
            RemoveHandler CRM.ApplicationClosing, AddressOf CRM_ApplicationClosing
            RemoveHandler CRM.WindowSelected, AddressOf CRM_WindowSelected
            RemoveHandler CRM.AccountsConnectedChanged, AddressOf CRM_AccountsConnectedChanged
        End If
    End Sub

    Public Sub ForceClose()
        ' Setting _forceClose before Close lets OnFormClosing skip the cancel branch.
        _forceClose = True
        Close()
    End Sub

    Private Sub UserMenu_Click(sender As Object, e As EventArgs) Handles pbUserIcon.Click, lblUserName.Click
        Dim um As UserInfoPopup = New UserInfoPopup(_clientInfo)
        CrmHostForm.Instance.HasOpenDialog = True
        um.Show()
        ' Positioned after Show so the popup's width is known; its right edge lines up with the
        ' user icon, 2 pixels below it.
        um.Location = PointToScreen(New Point(pbUserIcon.Right - um.Width, pbUserIcon.Bottom + 2))
    End Sub

    Private Sub pnlCrmPadding_Paint(sender As Object, e As PaintEventArgs) Handles pnlCrmPadding.Paint
        Using pen As New Pen(Color.FromArgb(&HD9, &HD9, &HD9))
            ' Draws light grey vertical lines on the panel's left and right edges.
            e.Graphics.DrawLine(pen, 0, 0, 0, pnlCrmPadding.Height + 1)
            e.Graphics.DrawLine(pen, pnlCrmPadding.Width - 1, 0, pnlCrmPadding.Width - 1, pnlCrmPadding.Height + 1)
        End Using
    End Sub

    Public Function GetSearchFactory() As Search.ComSearchFactory
        ' A new factory is returned on each call.
        Return New Search.ComSearchFactory()
    End Function

    Private Sub FavouritesControl_Reloaded(sender As Object, e As EventArgs)
        _ribbonHelper.BuildFavouritesTab()
    End Sub

    Friend Sub ShowTapiDialler()
        Dim dp = New TapiDiallerPopup()
        CrmHostForm.Instance.HasOpenDialog = True
        ' The dialler is centred on the cursor and placed at the ribbon's bottom; for example, a
        ' cursor at X = 800 and a 300-pixel popup put its left edge at 650.
        dp.Location = New Point(Cursor.Position.X - dp.Width / 2, Top + rbMain.Bottom)
        dp.Show(Me)
    End Sub

    Private Sub _ribbonHelper_PerformAction(sender As Telerik.WinControls.RadElement, action As String) Handles _ribbonHelper.PerformAction
        ' The element name is stored before ProcessAction so the action can see which ribbon
        ' element triggered it.
        CRM.LastActionContext = sender.Name
        CRM.ProcessAction(action)
    End Sub

    Private Sub RibbonBarApplicationButton_Click(sender As Object, e As EventArgs)
        PositionBackstageMenu()
        _backstageView.BringToFront()
        _backstageView.Visible = True
    End Sub

    Private Sub PositionBackstageMenu()
        If CInt(WindowState) = FormWindowState.Normal Then
            ' The 33-pixel top offset leaves the ribbon caption visible; in Normal state an
            ' 8-pixel margin is kept at the sides and bottom, so a 1000 x 700 client area gives
            ' 984 x 659 at (8, 33), against 1000 x 667 at (0, 33) otherwise.
            _backstageView.Size = New Size(ClientSize.Width - 16, ClientSize.Height - 33 - 8)
            _backstageView.Location = New Point(8, 33)
        Else
            _backstageView.Size = New Size(ClientSize.Width, ClientSize.Height - 33)
            _backstageView.Location = New Point(0, 33)
        End If
    End Sub

    Private Sub BackstageView_VisibleChanged(sender As Object, e As EventArgs) Handles _backstageView.VisibleChanged
        ' RibbonHelper is Nothing until InitialiseInternal, so visibility changes before then are
        ' ignored.
        If CrmHostForm.Instance.RibbonHelper IsNot Nothing Then
            If _backstageView.Visible Then
                ' An empty class name shows no contextual tab while the backstage is open; closing
                ' it restores the tab for the selected window.
                CrmHostForm.Instance.RibbonHelper.ShowContextualTab("")
            Else
                If CRM.SelectedWindow IsNot Nothing Then
                    CrmHostForm.Instance.RibbonHelper.ShowContextualTab(CRM.SelectedWindow.PBClassName)
                End If
            End If
        End If
    End Sub

    Private Sub CRM_WindowOpened(window As CRM.Window)
        ' Only the first opened window triggers this: the CRM window becomes a child window and is
        ' maximised to fill the host panel.
        If _setChildNeeded Then
            _setChildNeeded = False
            Dim CurrentStyle As Long = NativeMethods.GetWindowLong(CRM.Handle, NativeMethods.WindowLongFlags.GWL_STYLE)
            CurrentStyle = CurrentStyle Or CLng(NativeMethods.WindowStyles.WS_CHILD)
            NativeMethods.SetWindowLong(CRM.Handle, NativeMethods.WindowLongFlags.GWL_STYLE, New IntPtr(CurrentStyle))
            NativeMethods.ShowWindow(CRM.Handle, 3) ' SW_SHOWMAXIMIZED
        End If
    End Sub

    Private Sub CRM_ApplicationClosing(sender As Object, e As EventArgs)
        ' The CRM application closing is what finally lets the form close, since ForceClose
        ' bypasses the cancel in OnFormClosing.
        CrmHostForm.Instance.ForceClose()
    End Sub

    Private Sub CRM_AccountsConnectedChanged(sender As Object, e As EventArgs)
        _backstageView.SetAccountsConnected(CRM.AccountsConnected)
    End Sub

    Private Sub _ribbonHelper_TabsBuilt(sender As Object, e As EventArgs) Handles _ribbonHelper.TabsBuilt
        ' Rebuilding the tabs reloads favourites, whose Reloaded event then rebuilds the
        ' favourites tab.
        PanelManager.Favourites.Reload()
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        ' Escape hides the backstage only while it is visible.
        If e.KeyCode = Keys.Escape AndAlso _backstageView.Visible Then
            _backstageView.Visible = False ' Close the menu on escape
        End If
    End Sub

    Private Sub HandleDetailObjectIdChanged(sender As Object, e As EventArgs)
        Try
            ' A detail window that has no detail yet adopts the sender; a sender that is not a
            ' BaseDetail makes CType throw, and the Catch reports it.
            If CRM.SelectedWindow.Detail Is Nothing AndAlso CRM.SelectedWindow.IsDetail Then
                CRM.SelectedWindow.SetDetail(CType(sender, BaseDetail))
            End If
            ' BeginInvoke queues the restyle and dropdown update on the UI thread after the
            ' current event finishes.
            BeginInvoke(Async Sub()
                            Await SetDetailContextButtonStyles()
                            CrmHostForm.Instance.RibbonHelper.UpdateDropDowns()
                        End Sub)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Async Sub HandleDetailBeginModify(sender As Object, e As EventArgs)
        Try
            ' Beginning or ending a modification changes which contextual buttons apply, so both
            ' events restyle them.
            Await SetDetailContextButtonStyles()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Async Sub HandleDetailEndModify(sender As Object, e As EventArgs)
        Try
            Await SetDetailContextButtonStyles()
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Async Function SetDetailContextButtonStyles() As Task
        ' Only a selected tab tagged "CONTEXTUAL" is restyled; every other tab keeps its buttons
        ' as they are.
        If _ribbonHelper.CurrentSelectedTab IsNot Nothing AndAlso _
           _ribbonHelper.CurrentSelectedTab.Tag IsNot Nothing AndAlso _
           _ribbonHelper.CurrentSelectedTab.Tag.ToString() = "CONTEXTUAL" Then

            For Each group As RadRibbonBarGroup In _ribbonHelper.CurrentSelectedTab.Items
                For Each buttonElement As RadButtonElement In group.Items.OfType(Of RadButtonElement)()
                    ' Each button is enabled first, then the selected window's detail may restyle
                    ' or disable it; without a detail, every button stays enabled.
                    buttonElement.Enabled = True
                    If CRM.SelectedWindow.[Detail] IsNot Nothing Then
                        Await CRM.SelectedWindow.[Detail].SetButtonStyle(buttonElement)
                    End If
                Next
                ' Buttons nested in button groups get the same treatment as those placed directly
                ' in a ribbon group.
                For Each bgroup As RadRibbonBarButtonGroup In group.Items.OfType(Of RadRibbonBarButtonGroup)()
                    For Each buttonElement As RadButtonElement In bgroup.Items.OfType(Of RadButtonElement)()
                        buttonElement.Enabled = True
                        If CRM.SelectedWindow.[Detail] IsNot Nothing Then
                            Await CRM.SelectedWindow.[Detail].SetButtonStyle(buttonElement)
                        End If
                    Next
                Next
            Next
        End If
    End Function

    Private Async Sub CRM_WindowSelected(sender As Object, e As EventArgs)
        Try
            If Not _formClosing Then
                ' Ensure the correct context sensitive tab is shown.
                CrmHostForm.Instance.RibbonHelper.ShowContextualTab(CRM.SelectedWindow.PBClassName)

                If CRM.SelectedWindow.HtmlDetail IsNot Nothing Then RegisterDetail(CRM.SelectedWindow.HtmlDetail)

                ' Restyling runs only when the selected window differs from the last styled one,
                ' so reselecting the same window only refreshes the tab.
                If _lastSelectedWindowHandle <> CRM.SelectedWindow.Handle Then
                    If CRM.SelectedWindow.HtmlDetail IsNot Nothing Then RegisterDetail(CRM.SelectedWindow.HtmlDetail)
                    Await SetDetailContextButtonStyles()
                    CrmHostForm.Instance.RibbonHelper.UpdateDropDowns()
                    _lastSelectedWindowHandle = CRM.SelectedWindow.Handle
                End If
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
