' Drives a login splash for client applications and turns the client information it yields into
' credentials on an App object. Callers use InitialiseAppObject or InitialiseCOMAppObject, which
' try any supplied login first and then call ShowSplash. ShowSplash starts an STA thread that runs
' the splash form's message loop, and blocks on a ManualResetEvent until the splash reports that
' its browser is ready or the form closes. A named mutex and a stored process id allow one
' instance per session, and a second launch brings the running copy forward instead. Saved logins
' are kept in the registry, encrypted with machine-scoped data protection, and nested classes
' supply registry-backed settings and parsed command-line flags.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports WeldaVan.Configuration
Imports WeldaVan.Core
Imports WeldaVan.CoreUI
Imports WeldaVan.STS
Imports WeldaVan.UI.Native

'''<summary>
''' A provider class used to provide integration with client-side products.
'''</summary>
<ComClass("362b61ba-aa77-414c-98af-11d3a0c13625", "0aa6554a-a6a3-4e60-a6a5-f7fbf7604607", "47f916e5-e50e-4848-a922-ab4541c71f30")>
Public Class LoginProvider
    Implements IStatusText
    ''' <summary>
    ''' These three GUIDs repeat the ComClass attribute's class, interface and events ids, so the
    ''' constants and the attribute must change together.
    ''' </summary>
    Public Const ClassId As String = "362b61ba-aa77-414c-98af-11d3a0c13625"
    Public Const InterfaceId As String = "0aa6554a-a6a3-4e60-a6a5-f7fbf7604607"
    Public Const EventsId As String = "47f916e5-e50e-4848-a922-ab4541c71f30"

    '''<summary>
    '''A thread block until the UI has helped initialise.
    '''</summary>
    Private Block As ManualResetEvent
    '''<summary>
    '''A reference to the used browser. This is the object that actually
    '''implements the STS methods.
    '''</summary>
    Private Browser As Controls.LoginBrowser
    '''<summary>
    '''Holds the database that has been selected by the user.
    '''</summary>
    Private SelectedDatabase As Braberex.Database

    '''<summary>
    '''The splash screen that mediates user authentication.
    '''</summary>
    Private WithEvents Splash As SplashScreen
    ''' <summary>
    ''' The executable whose file name drives theming, the single-instance mutex name, the
    ''' "RunningApp_" settings key, the splash icon and the restart in Logout. ShowSplash sets it to
    ''' the current process's main module when the caller passes no path.
    ''' </summary>
    Private TargetApplicationPath As String
    ''' <summary>
    ''' Null means no theme was set, so ThemeForm falls back to dark grey. SetTheme fills it, and it
    ''' must be called before the splash is built.
    ''' </summary>
    Private _backColour As Color? = Nothing
    ''' <summary>
    ''' Set only when IsSingleInstance acquires the mutex. The splash thread releases it in its
    ''' Finally, so the mutex stays held while that thread's message loop runs.
    ''' </summary>
    Private instanceMutex As Mutex
    ''' <summary>
    ''' Cleared at the start of each ShowSplash call and set by the FormClosing handler.
    ''' </summary>
    Private _splashClosed As Boolean = False
    Private _reconnectReturnValue As Integer
    ''' <summary>
    ''' Keeps the splash thread's message loop alive after the form closes, so Application.Run does
    ''' not return when the user closes the splash.
    ''' </summary>
    Private Class SplashContext
        Inherits System.Windows.Forms.ApplicationContext
        Public Sub New()
            MyBase.New
        End Sub
        Protected Overrides Sub OnMainFormClosed(ByVal sender As Object, ByVal e As System.EventArgs)
            'Don't do the base as it causes the thread to end processing.
        End Sub
    End Class
    ''' <summary>
    ''' Credentials read back from the registry by GetSavedCredentials. Publisher is never assigned
    ''' there, so it keeps the "Consolidated" default.
    ''' </summary>
    Private Class AppCredentals
        Property ProfileId As String
        Property UserId As String
        Property Password As String
        Property Publisher As String = "Consolidated"
    End Class

    ''' <summary>
    ''' Raised from the splash's FormClosing handler. LoginProvider handles it itself and sets
    ''' Block, so a caller waiting in ShowSplash resumes when the user closes the form.
    ''' </summary>
    Public Event SplashClosing()

    Private Const REG_SERVICE_LOGINS As String = "HKEY_LOCAL_MACHINE\Software\WeldaVan\Service Logins\"
#Region " Properties "
    '''<summary>
    '''Get/set the text to appear next to the title text
    '''in the login splash.
    '''</summary>
    Private Property OverriddenTitleText As String

    ''' <summary>
    ''' WithEvents on the shared App so the database-lost and disconnected handlers at the end of
    ''' the class receive its events.
    ''' </summary>
    Private WithEvents _app As App = App.SharedInstance
#End Region
    ''' <summary>
    ''' Runs once, before the class is first used. If the installing-updates flag is "1", a
    ''' notification is shown and the whole process is terminated. A missing key gives Nothing and a
    ''' missing value gives "0", and both let startup continue.
    ''' </summary>
    Shared Sub New()
        If CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "InstallingUpdates", 0)) = "1" Then
            With New WeldaVan.UI.Notifications.Client
                .ShowNotification("Upgrade in progress", "An upgrade is currently in progress, please wait for it to complete", "system: Icons\Dialog\Exclamation\Exclamation.png")
            End With
            System.Windows.Forms.Application.Exit()
            Environment.Exit(&H400)
        End If
    End Sub

    ''' <summary>
    ''' Passes straight through to ProfileHelper.Client; the provider adds nothing.
    ''' </summary>
    Public Function GetConnectionString(profileId As Integer, publisher As String, username As String, password As String, connectionType As String) As String
        Return ProfileHelper.Client.GetConnectionString(profileId, publisher, username, password, connectionType)
    End Function

    ''' <summary>
    ''' Only the default branch of ThemeForm reads this colour, so it has no effect for pscrm7, and
    ''' a development or QA environment colour overrides it.
    ''' </summary>
    Public Sub SetTheme(backColour As Color)
        _backColour = backColour
    End Sub

    ''' <summary>
    ''' True once the splash's FormClosing has fired since the last ShowSplash call.
    ''' </summary>
    Public Function IsSplashClosed() As Boolean
        Return _splashClosed
    End Function

    ''' <summary>
    ''' Late-bound version of InitialiseAppObject for COM callers. The setters are called by name on
    ''' an Object. The flow is the same: supplied details first, then the splash with ping disabled,
    ''' then one retry with ping enabled. ByRef loginResponse hands the splash's ClientInfo back to
    ''' the caller.
    ''' </summary>
    Public Function InitialiseCOMAppObject(ByRef appObject As Object, ByVal appID As String, ByVal devID As String, Optional ByRef loginResponse As ClientInfo = Nothing, Optional singleInstance As Boolean = False, Optional targetAppPath As String = Nothing, Optional titleText As String = Nothing, Optional handleError As Boolean = True) As Integer
        Dim initialiseResult As Integer = 0
        Try
            Try
                ' A supplied login is tried silently first. Only a positive result returns here,
                ' so a result of 0 or a negative code falls through to the splash, for example -5.
                If loginResponse IsNot Nothing Then
                    appObject.SetUserId(loginResponse.Database.UserId)
                    appObject.SetPassword(loginResponse.Database.Password)
                    appObject.SetDeveloperID(devID)
                    appObject.SetApplicationID(appID)
                    appObject.SetProfile(CStr(loginResponse.Database.DataProfile))

                    initialiseResult = appObject.Initialise()
                    If initialiseResult > 0 Then Return initialiseResult
                End If
            Catch ex As Exception
                ' Ignore and attempt resolve with STS.
            End Try
            ' The first splash attempt runs with NoPing on the shared parsed arguments. The retry
            ' below switches it off.
            ApplicationArgs.Instance.NoPing = True
            loginResponse = ShowSplash(singleInstance, targetAppPath, titleText)
            ' Nothing means the user closed the splash or another instance was brought forward.
            ' Both cases report -2 without calling Initialise.
            If loginResponse Is Nothing Then Return -2
            SetSplashStatus("Logging Into API")

            appObject.SetUserId(loginResponse.Database.UserId)
            appObject.SetPassword(loginResponse.Database.Password)
            appObject.SetDeveloperID(devID)
            appObject.SetApplicationID(appID)
            appObject.SetProfile(CStr(loginResponse.Database.DataProfile))

            initialiseResult = appObject.Initialise()

            'Try again with ping enabled if initialisation failed.
            If initialiseResult < 0 Then
                ApplicationArgs.Instance.NoPing = False
                loginResponse = ShowSplash(singleInstance, targetAppPath, titleText)
                If loginResponse Is Nothing Then Return -2

                appObject.SetUserId(loginResponse.Database.UserId)
                appObject.SetPassword(loginResponse.Database.Password)
                appObject.SetDeveloperID(devID)
                appObject.SetApplicationID(appID)
                appObject.SetProfile(CStr(loginResponse.Database.DataProfile))

                initialiseResult = appObject.Initialise()
                Utilities.HandleAppInitialiseReturn(initialiseResult, CType(appObject, App))
            End If

            Return initialiseResult
        Catch ex As Exception
            ' Returns the last Initialise result: 0 if the failure came before any Initialise
            ' call. Error reporting is optional, but the splash is closed in both cases.
            CloseSplash()
            If handleError Then
                ErrorHandler.ExceptionManager.HandleError(ex)
            End If
            Return initialiseResult
        End Try
    End Function

    ''' <summary>
    ''' Re-runs Initialise on the shared App with whatever credentials it already holds; the user is
    ''' not prompted.
    ''' </summary>
    Public Function AttemptReconnect() As Integer
        Return _app.Initialise()
    End Function

    ''' <summary>
    ''' Logs an App in using the same three-stage flow as InitialiseCOMAppObject, but sets
    ''' credentials through SetCredentials with the ClientInfo. Returns -2 when the splash yields
    ''' nothing, otherwise the final Initialise result.
    ''' </summary>
    Public Function InitialiseAppObject(ByVal appObject As App, ByVal appID As String, ByVal devID As String, Optional ByRef loginResponse As ClientInfo = Nothing, Optional singleInstance As Boolean = False, Optional targetAppPath As String = Nothing, Optional titleText As String = Nothing, Optional handleError As Boolean = True) As Integer
        Dim initialiseResult As Integer = 0
        Try
            Try
                If loginResponse IsNot Nothing Then
                    appObject.SetUserId(loginResponse.Database.UserId)
                    appObject.SetPassword(loginResponse.Database.Password)
                    appObject.SetDeveloperID(devID)
                    appObject.SetApplicationID(appID)
                    appObject.SetProfile(CStr(loginResponse.Database.DataProfile))

                    initialiseResult = appObject.Initialise()
                    If initialiseResult > 0 Then Return initialiseResult
                End If
            Catch ex As Exception
                ' Ignore and attempt resolve with STS.
            End Try
            ApplicationArgs.Instance.NoPing = True
            loginResponse = ShowSplash(singleInstance, targetAppPath, titleText)
            If loginResponse Is Nothing Then Return -2
            SetSplashStatus("Logging Into API")
            appObject.SetCredentials(appID, devID, loginResponse)
            initialiseResult = appObject.Initialise()

            'Try again with ping enabled if initialisation failed.
            If initialiseResult < 0 Then
                ApplicationArgs.Instance.NoPing = False
                loginResponse = ShowSplash(singleInstance, targetAppPath, titleText)
                If loginResponse Is Nothing Then Return -2
                appObject.SetCredentials(appID, devID, loginResponse)
                initialiseResult = appObject.Initialise()
                Utilities.HandleAppInitialiseReturn(initialiseResult, appObject)
            End If

            Return initialiseResult
        Catch ex As Exception When handleError
            CloseSplash()
            ErrorHandler.ExceptionManager.HandleError(ex)
            Return initialiseResult
        Finally
            ' Finally runs on every exit, including the early returns, so this handler is attached
            ' once per call.
            AddHandler Application.ThreadException, AddressOf ErrorHandler.ExceptionManager.OnThreadException
        End Try
    End Function

    '''<summary>
    '''Prompts the user to login to WeldaVan.
    '''</summary>
    '''<returns>Returns information about the user's logged in clients.</returns>
    Public Function ShowSplash(Optional ByVal singleInstance As Boolean = False, Optional ByVal targetAppPath As String = Nothing, Optional titleText As String = Nothing, Optional skipCache As Boolean = False) As ClientInfo
        ' A second call reuses the existing form. It starts a thread that calls ShowLogin and
        ' waits until Splash_Initialised or the closing handler sets Block again, then returns
        ' whatever ClientInfo the splash holds at that point.
        _splashClosed = False
        If Splash IsNot Nothing Then
            Me.Block.Reset()
            Dim thrd As New Thread(Sub() Splash.ShowLogin(True, skipCache)) : thrd.Start()
            Me.Block.WaitOne()

            Return Splash.ClientInfo
        End If

        Try
            ' First call only: create the gate the splash thread and event handlers signal, and
            ' record the target path and title before ThemeForm reads them.
            Me.Block = New ManualResetEvent(False)
            Me.TargetApplicationPath = If(String.IsNullOrWhiteSpace(targetAppPath), Process.GetCurrentProcess().MainModule.FileName, targetAppPath)
            Me.OverriddenTitleText = titleText
            Dim returnValue As Boolean = False
            ' The splash thread owns the form and the message loop. returnValue is set only when
            ' another instance exists, which tells the waiting caller to return Nothing.
            Dim splashThread As New Thread(Sub()
                                               Try
                                                   If singleInstance AndAlso Not IsSingleInstance() Then
                                                       returnValue = True
                                                       Try
                                                           ' The id stored by the instance that won the mutex.
                                                           ' The "-1" default skips straight to the search by
                                                           ' name.
                                                           Dim processId As Integer = CInt(Settings("RunningApp_" & Path.GetFileNameWithoutExtension(TargetApplicationPath), CStr(-1)))
                                                           Dim processActivated As Boolean = False
                                                           If processId > -1 Then
                                                               Try
                                                                   Using proc As Process = Process.GetProcessById(processId)
                                                                       If proc IsNot Nothing Then
                                                                           ' Minimised windows are restored before
                                                                           ' SetForegroundWindow so the existing copy actually
                                                                           ' appears. Errors are ignored and fall through to
                                                                           ' the search by name.
                                                                           If (NativeMethods.GetPlacement(proc.MainWindowHandle).showCmd = NativeMethods.ShowWindowCommands.Minimize) Then
                                                                               NativeMethods.ShowWindow(proc.MainWindowHandle, NativeMethods.ShowWindowCommands.Normal)
                                                                           End If
                                                                           NativeMethods.SetForegroundWindow(proc.MainWindowHandle)
                                                                           processActivated = True
                                                                       End If
                                                                   End Using
                                                               Catch ex As Exception
                                                               End Try
                                                           End If

                                                           If Not processActivated Then
                                                               ' Fallback when the stored id did not lead to a
                                                               ' window: every other process with the target's name
                                                               ' is restored and brought forward, skipping this
                                                               ' process.
                                                               For Each proc As Process In Process.GetProcessesByName(Path.GetFileNameWithoutExtension(TargetApplicationPath))
                                                                   If proc.Id = Process.GetCurrentProcess().Id Then Continue For

                                                                   If (NativeMethods.GetPlacement(proc.MainWindowHandle).showCmd = NativeMethods.ShowWindowCommands.Minimize) Then
                                                                       NativeMethods.ShowWindow(proc.MainWindowHandle, NativeMethods.ShowWindowCommands.Normal)
                                                                   End If
                                                                   NativeMethods.SetForegroundWindow(proc.MainWindowHandle)
                                                               Next
                                                           End If
                                                       Catch ex As Exception
                                                       End Try
                                                   Else
                                                       ' The winner records its own process id so later
                                                       ' launches can find and raise its window.
                                                       If singleInstance Then
                                                           Settings("RunningApp_" & Path.GetFileNameWithoutExtension(TargetApplicationPath)) = CStr(Process.GetCurrentProcess().Id)
                                                       End If

                                                       ' This call binds to the private Boolean overload,
                                                       ' which builds the form and blocks in
                                                       ' Application.Run for the life of the loop.
                                                       ShowSplash(skipCache)
                                                   End If
                                               Catch ex As Exception
                                                   ErrorHandler.ExceptionManager.HandleError(ex)
                                               Finally
                                                   ' Set here as well, so the caller is not left
                                                   ' waiting if the thread exits early, for example on
                                                   ' the other-instance path or after an exception.
                                                   Me.Block.Set()
                                                   If Me.instanceMutex IsNot Nothing Then
                                                       Me.instanceMutex.ReleaseMutex()
                                                   End If
                                               End Try
                                           End Sub)

            With splashThread
                .Name = "ShowSplash"
                ' WinForms and the embedded browser need an STA thread. A background thread does
                ' not keep the process alive after the application exits.
                .SetApartmentState(ApartmentState.STA)
                .IsBackground = True
                .Start()
            End With

            ' Released by Splash_Initialised, by the SplashClosing handler or by the thread's
            ' Finally, whichever comes first.
            Me.Block.WaitOne()

            If returnValue Then Return Nothing

            Return Splash.ClientInfo
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Logs the browser out, deletes the cached client file and clears its setting, then blocks
    ''' until the browser reports the login page (success) or a page error. Without a splash it
    ''' returns False and nothing is restarted.
    ''' </summary>
    Public Function Logout(ByVal restart As Boolean) As Boolean
        Dim success As Boolean = False
        If Splash IsNot Nothing Then
            Dim logoutEvent As New ManualResetEventSlim(False)
            Splash.loginBrowser.Logout()

            Dim cachePath As String = Settings("ClientCachePath")
            If Not String.IsNullOrWhiteSpace(cachePath) Then
                If File.Exists(cachePath) Then
                    File.Delete(cachePath)
                    Settings("ClientCachePath") = ""
                End If
            End If

            AddHandler Splash.loginBrowser.LoginPageLoaded,
                Sub()
                    success = True
                    logoutEvent.Set()
                End Sub

            ' A page error throws inside the handler, but the Finally still sets the event first,
            ' so the waiting thread resumes with success False.
            AddHandler Splash.loginBrowser.PageError,
                Sub(errorCode As HttpStatusCode, loadedUrl As String)
                    Try
                        Throw New Exception("Error logging out: " & Splash.GetBrowserErrorMessage(errorCode, loadedUrl))
                    Finally
                        logoutEvent.Set()
                    End Try
                End Sub

            ' Waits with no timeout; only the two handlers above release it.
            logoutEvent.Wait()
        End If

        If success AndAlso restart Then
            ' Restarts the target executable, not necessarily the current process, only after a
            ' successful logout.
            Process.Start(Me.TargetApplicationPath)
        End If

        Return success
    End Function

    ''' <summary>
    ''' Like HideSplash and CloseSplash, this needs a splash created by ShowSplash; before that,
    ''' Splash is Nothing and the call throws.
    ''' </summary>
    Public Sub SetSplashStatus(ByVal status As String) Implements IStatusText.SetStatusText
        Splash.SetStatusText(status)
    End Sub

    Public Sub HideSplash()
        Splash.Hide()
    End Sub

    Public Sub CloseSplash()
        Splash.Close()
    End Sub
    '''<summary>
    '''Shows the splash screen.
    '''</summary>
    Private Sub ShowSplash(ByVal skipCache As Boolean)
        Try
            'Enable visual styling.
            Application.EnableVisualStyles()

            'Create the form.
            Splash = New SplashScreen
            Splash.SkipCache = skipCache

            'Theme form.
            ThemeForm()

            Dim context As New SplashContext()
            context.MainForm = Splash
            Application.Run(context)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when this process acquires the per-session named mutex within 50 ms. On False
    ''' the mutex is disposed so no handle is kept.
    ''' </summary>
    Private Function IsSingleInstance() As Boolean
        Dim procName As String = Path.GetFileNameWithoutExtension(If(TargetApplicationPath, Process.GetCurrentProcess().MainModule.FileName))
        ' For the process name PB126, the current tick count is appended, so each call builds a
        ' new mutex name that no other instance holds.
        If procName.Equals("PB126", StringComparison.OrdinalIgnoreCase) Then procName &= Date.Now.Ticks.ToString()

        ' Mutex names look like "Global\{WeldaVan.Login[PSCRM7] 1}" for process name PSCRM7 in
        ' session 1. The session id limits the check to one instance per session, even though the
        ' name is in the Global namespace.
        Dim mutexName As String = $"Global\{{{"WeldaVan.Login[" & procName & "] " & System.Diagnostics.Process.GetCurrentProcess().SessionId}}}"

        Dim result As Boolean

        ' Grants everyone full control, so processes running under other accounts can open the
        ' same Global mutex instead of failing on access.
        Dim allowEveryoneRule = New MutexAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), MutexRights.FullControl, AccessControlType.Allow)
        Dim securitySettings = New MutexSecurity()
        securitySettings.AddAccessRule(allowEveryoneRule)

        Me.instanceMutex = New Mutex(False, mutexName, result, securitySettings)

        Dim hasHandle = False
        Try
            hasHandle = Me.instanceMutex.WaitOne(50, False)
        Catch ex As AbandonedMutexException
            hasHandle = True
        End Try

        If hasHandle = False Then
            Me.instanceMutex.Dispose()
            Me.instanceMutex = Nothing
        End If

        Return hasHandle
    End Function

    '''<summary>
    '''The callback invoked when the splash screen closes.
    '''</summary>
    Private Sub Splash_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Splash.FormClosing
        RaiseEvent SplashClosing()
        _splashClosed = True
    End Sub

    '''<summary>
    '''The callback invoked when the splash screen has fully initialised with the browser.
    '''</summary>
    Private Sub Splash_Initialised(ByVal initialisedBrowser As Controls.LoginBrowser) Handles Splash.Initialised
        Me.Browser = initialisedBrowser
        Me.Splash.SetStatusText("Initialising...")
        Me.Block.Set()
    End Sub

    '''<summary>
    '''Themes the form based on the target application.
    '''</summary>
    Private Sub ThemeForm()
        Dim name As String = Path.GetFileNameWithoutExtension(TargetApplicationPath)
        Select Case name.ToLower()
            Case "pscrm7"
                If Splash IsNot Nothing Then
                    Splash.MainText = "CRM"
                    Splash.SubText = ""
                End If
                Me.SplashForm.BackColor = Color.FromArgb(4, 89, 128)
            Case Else
                If Splash IsNot Nothing Then
                    Splash.MainText = "WeldaVan"
                    If OverriddenTitleText IsNot Nothing Then
                        Splash.SubText = OverriddenTitleText
                    Else
                        Splash.SubText = FileVersionInfo.GetVersionInfo(TargetApplicationPath).FileDescription
                    End If
                End If

                If _backColour Is Nothing Then
                    Me.SplashForm.BackColor = Color.FromArgb(64, 64, 64)
                Else
                    Me.SplashForm.BackColor = CType(_backColour, Color)
                End If
        End Select

        'This must happen here to prevent it overriding the app logo settings.
        Using install As New Installation(App.SharedInstance)
            If install.IsDevelopmentEnvironment Then
                Me.SplashForm.BackColor = Themes.Theme.DevColour
            ElseIf install.IsQaEnvironment Then
                Me.SplashForm.BackColor = Themes.Theme.QAColour
            End If
        End Using
        Me.SplashForm.Icon = Icon.ExtractAssociatedIcon(TargetApplicationPath)
    End Sub

    ''' <summary>
    ''' Exposes the splash as a plain Form for the colour and icon setters in ThemeForm.
    ''' </summary>
    Private ReadOnly Property SplashForm As System.Windows.Forms.Form
        Get
            Return Splash
        End Get
    End Property

#Region "Shared methods/properties"

    Public Shared ReadOnly Property CommandLineArgs As IEnumerable(Of String)
        Get
            Return ApplicationArgs.CommandLineArgs
        End Get
    End Property

    Public Shared ReadOnly Property Settings As LoginSettings
        Get
            Return LoginSettings.Instance
        End Get
    End Property

    ''' <summary>
    ''' Singleton view of string values under the installation's settings registry key. Values are
    ''' read and written immediately, with no caching.
    ''' </summary>
    Public NotInheritable Class LoginSettings
        Dim _installation As New Installation(App.SharedInstance)
        Private Shared _instance As New LoginSettings

        Default Public Property Item(ByVal key As String) As String
            Get
                ' Missing values read as Nothing. If the key itself is missing, Registry.GetValue
                ' also returns Nothing rather than the default.
                Return Item(key, Nothing)
            End Get
            Set(ByVal value As String)
                Registry.SetValue(_installation.GetInstallationString(InstallationString.Settings), key, value)
            End Set
        End Property

        Default Public Property Item(ByVal key As String, ByVal defaultValue As String) As String
            Get
                Return CStr(Registry.GetValue(_installation.GetInstallationString(InstallationString.Settings), key, defaultValue))
            End Get
            Set(ByVal value As String)
                ' The default argument plays no part in writing; the value goes through the
                ' one-argument setter.
                Item(key) = value
            End Set
        End Property

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Instance As LoginSettings
            Get
                Return _instance
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Parses command-line flags into properties marked with a Description attribute, and keeps the
    ''' remaining arguments for CommandLineArgs.
    ''' </summary>
    Public Class ApplicationArgs

        Private Sub New()

        End Sub

        <Description("noping")>
        Public Property NoPing As Boolean = False

        <Description("nocompression")>
        Public Property NoCompression As Boolean = False

        Private Shared _cmdArgs As IEnumerable(Of String) = Nothing
        Private Shared _loginArgs As ApplicationArgs = Nothing

        ''' <summary>
        ''' Strips one leading "-" or "/", so "/noping" and "-noping" both match "noping".
        ''' </summary>
        Public Shared Function RemoveArgIdentifier(arg As String) As String
            If arg.StartsWith("-") OrElse arg.StartsWith("/") Then
                Return arg.Substring(1)
            Else
                Return arg
            End If
        End Function

        ''' <summary>
        ''' Matching ignores case. A matched Boolean flag sets its property to True and an absent
        ''' one to False. A matched non-Boolean name takes the following argument as its value.
        ''' Matched arguments are removed. For example, "app.exe /noping foo" leaves NoPing True,
        ''' NoCompression False and CommandLineArgs as {"foo"}.
        ''' </summary>
        Private Shared Sub ProcessArgs()
            Dim argProperties = GetType(ApplicationArgs).GetProperties().ToDictionary(Function(p) p, Function(p) p.GetCustomAttribute(Of DescriptionAttribute)()).Where(Function(kvp) kvp.Value IsNot Nothing)

            Dim cmdLineArgs = Environment.GetCommandLineArgs()

            _loginArgs = New ApplicationArgs()

            Dim deleteList = Environment.GetCommandLineArgs().ToList()
            For Each kvp In argProperties
                Dim namedProperty As Boolean = False

                For i As Integer = 0 To deleteList.Count - 1
                    Dim arg As String = deleteList(i)

                    If namedProperty Then
                        kvp.Key.SetValue(_loginArgs, arg)
                        deleteList.RemoveAt(i)
                        Exit For
                    Else
                        If RemoveArgIdentifier(arg).Equals(kvp.Value.Description, StringComparison.InvariantCultureIgnoreCase) Then
                            deleteList.RemoveAt(i)
                            namedProperty = True

                            If kvp.Key.PropertyType Is GetType(Boolean) Then
                                Exit For
                            Else
                                ' Steps back one place after the removal, so the next pass reads
                                ' the argument that slid into this index as the value.
                                i -= 1
                            End If
                        End If
                    End If
                Next
                If kvp.Key.PropertyType Is GetType(Boolean) Then
                    kvp.Key.SetValue(_loginArgs, namedProperty)
                End If
            Next
            ' Skip(1) drops the executable path, which GetCommandLineArgs puts first.
            _cmdArgs = deleteList.Skip(1)
        End Sub

        Public Shared ReadOnly Property CommandLineArgs As IEnumerable(Of String)
            Get
                ' Either property triggers the single parse, which fills both backing fields.
                If _cmdArgs Is Nothing Then ProcessArgs()
                Return _cmdArgs
            End Get
        End Property

        Public Shared ReadOnly Property Instance As ApplicationArgs
            Get
                If _loginArgs Is Nothing Then ProcessArgs()
                Return _loginArgs
            End Get
        End Property
    End Class

    ''' <summary>
    ''' SilentLogin returns Cancelled when another instance holds the single-instance mutex;
    ''' otherwise it returns OK or throws.
    ''' </summary>
    Public Enum LoginResult
        Cancelled
        OK
    End Enum
#End Region
#Region "Single Sign On"

    ''' <summary>
    ''' Saved logins are laid out as Service Logins\&lt;app&gt;\&lt;profile&gt;\&lt;publisher&gt;.
    ''' For example, ("App", "12", "Pub") gives "HKEY_LOCAL_MACHINE\Software\WeldaVan\Service
    ''' Logins\App\12\Pub".
    ''' </summary>
    Friend Shared Function GetRegistryPath(appName As String) As String
        Return REG_SERVICE_LOGINS & appName
    End Function
    Friend Shared Function GetRegistryPath(appName As String, profile As String) As String
        Return GetRegistryPath(appName) & "\" & profile
    End Function
    Friend Shared Function GetRegistryPath(appName As String, profile As String, publisher As String) As String
        Return GetRegistryPath(appName, profile) & "\" & publisher
    End Function

    ''' <summary>
    ''' Stores the profile description as the profile key's default value and the login name as the
    ''' publisher key's default value. The user id and password go into "u" and "p", encrypted.
    ''' </summary>
    Public Sub StoreLogin(appName As String, userId As String, password As String, profileId As Integer,
                          publisher As String, description As String, name As String)
        Dim path As String = GetRegistryPath(appName, CStr(profileId), publisher)

        Registry.SetValue(GetRegistryPath(appName, CStr(profileId)), "", description)
        Registry.SetValue(path, "", name)
        Registry.SetValue(path, "u", EncryptText(userId))
        Registry.SetValue(path, "p", EncryptText(password))
    End Sub

    ''' <summary>
    ''' Throws ArgumentNullException if either stored value is blank, so callers get an exception
    ''' rather than Nothing for an incomplete login.
    ''' </summary>
    Private Function GetSavedCredentials(appName As String, profileId As String, publisher As String) As AppCredentals
        Dim path As String = GetRegistryPath(appName, profileId, publisher)

        Dim userName As String = CStr(Registry.GetValue(path, "u", ""))
        Dim password As String = CStr(Registry.GetValue(path, "p", ""))

        If String.IsNullOrWhiteSpace(userName) Then Throw New ArgumentNullException("Stored username is null in path " & Trim(path))

        If String.IsNullOrWhiteSpace(password) Then Throw New ArgumentNullException("Stored password is null in path " & Trim(path))

        Return New AppCredentals() With {
            .ProfileId = profileId,
            .UserId = DecryptText(userName),
            .Password = DecryptText(password)
        }
    End Function

    ''' <summary>
    ''' UTF-16 bytes are protected with machine-scope DPAPI and then Base64-encoded for the
    ''' registry. DecryptText reverses both steps, and it works only on the machine that wrote the
    ''' value.
    ''' </summary>
    Private Shared Function EncryptText(data As String) As String
        Return Convert.ToBase64String(Security.Cryptography.ProtectedData.Protect(System.Text.Encoding.Unicode.GetBytes(data), Nothing, Security.Cryptography.DataProtectionScope.LocalMachine))
    End Function
    Private Shared Function DecryptText(data As String) As String
        Return System.Text.Encoding.Unicode.GetString(Security.Cryptography.ProtectedData.Unprotect(Convert.FromBase64String(data), Nothing, Security.Cryptography.DataProtectionScope.LocalMachine))
    End Function


    Public Function TryInitialiseWithSavedInfo(appId As String, devId As String,
                                               appName As String, profile As String, publisher As String) As Boolean
        ' This call sits outside the Try, so a missing stored login throws out of this method.
        ' Only failures inside Initialise are caught and turned into False.
        Dim creds As AppCredentals = GetSavedCredentials(appName, profile, publisher)

        If creds IsNot Nothing Then
            Try
                Dim result As Integer = TryAppInitialise(appId, devId, creds)
                ' Only a result of exactly 1 counts as success; any other value returns False.
                If result = 1 Then
                    Return True
                End If
            Catch ex As Exception

            End Try
        End If
        Return False
    End Function

    Private Function TryAppInitialise(appId As String, devId As String, appCreds As AppCredentals) As Integer
        ' Sets credentials on the shared App, not on a passed object. SetPublisher receives the
        ' credential's Publisher, which GetSavedCredentials leaves at its default.
        App.SharedInstance.SetCredentials(appId, devId, appCreds.ProfileId, appCreds.UserId, appCreds.Password)
        App.SharedInstance.SetPublisher(appCreds.Publisher)

        Return App.SharedInstance.Initialise()
    End Function

    ''' <summary>
    ''' Logs in without a splash using the stored login. Returns Cancelled when another instance
    ''' holds the mutex, and throws when the stored login does not initialise.
    ''' </summary>
    Public Function SilentLogin(appId As String, devId As String, profile As String, publisher As String,
                                Optional applicationName As String = Nothing,
                                Optional singleInstance As Boolean = False) As LoginResult
        If singleInstance AndAlso Not IsSingleInstance() Then Return LoginResult.Cancelled

        If Not TryInitialiseWithSavedInfo(appId, devId, applicationName, profile, publisher) Then
            Throw New Exception("Failed to login with saved credentials.")
        End If
        Return LoginResult.OK
    End Function

    Public Sub HandleErrorCode(code As Integer)
        ' Codes -7998 and -7997 show an upgrade dialog (a required one and an optional one). A
        ' dialog result of 0 opens the software download page built from the installation's
        ' domain. Other codes go to HandleAppInitialiseReturn.
        Try
            'Bit of a hack to deal with old versions and new versions still browsing the old URL.
            If code = -7998 Then
                SetSplashStatus("Please upgrade your CRM installation.")
                ' GetHicon creates an unmanaged icon handle that Icon.FromHandle does not take
                ' over, so the Finally frees it with DestroyIcon.
                Dim downloadHandle As IntPtr = UI.Resources.PSCRM32.icons_general_download_32_download_ascii_png.GetHicon()
                Try
                    Using downloadIcon As Icon = Icon.FromHandle(downloadHandle)
                        Dim browseResult As Integer = UI.Forms.MessageDialog.Show(Config.ParentForm, $"Your CRM Desktop App isn't the same version as the profile you are connecting to.{vbNewLine}{vbNewLine}Would you like to upgrade your App now?", "Upgrade Required", New List(Of String) From {"Upgrade", "Exit"}, downloadIcon)
                        If browseResult = 0 Then
                            Using install As New Installation(App.SharedInstance)
                                Process.Start("https://my." & install.Get365Domain() & "/Software.aspx")
                            End Using
                        End If
                    End Using
                Finally
                    NativeMethods.DestroyIcon(downloadHandle)
                End Try
            ElseIf code = -7997 Then
                SetSplashStatus("CRM Upgrade available")
                Dim downloadHandle As IntPtr = UI.Resources.PSCRM32.icons_general_download_32_download_ascii_png.GetHicon()
                Try
                    Using downloadIcon As Icon = Icon.FromHandle(downloadHandle)
                        Dim browseResult As Integer = UI.Forms.MessageDialog.Show(Config.ParentForm, $"There's a new version available for your CRM Desktop App.{vbNewLine}{vbNewLine}Would you like to download it now?",
                                                                                  "New Version Available",
                                                                                  New List(Of String) From {"Upgrade Now", "Not Now"},
                                                                                  downloadIcon)
                        If browseResult = 0 Then
                            Using install As New Installation(App.SharedInstance)
                                Process.Start("https://my." & install.Get365Domain() & "/Software.aspx")
                            End Using
                        End If
                    End Using
                Finally
                    NativeMethods.DestroyIcon(downloadHandle)
                End Try
            Else
                Utilities.HandleAppInitialiseReturn(code)
            End If

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shaped as a string-array callback for UacHelper. The first element is the application name,
    ''' whose key default value is emptied. Returns 1.
    ''' </summary>
    Public Shared Function ClearDefaultProfile(args As String()) As Integer
        Dim appName As String = args(0)

        Registry.SetValue(GetRegistryPath(appName), "", "")
        Return 1
    End Function

    Public Shared Function HasDefaultProfile(applicationName As String) As Boolean
        ' A missing key reads as Nothing and an unset value as "", so both count as having no
        ' default profile.
        Return Not String.IsNullOrEmpty(CStr(Registry.GetValue(GetRegistryPath(applicationName), "", "")))
    End Function

    ''' <summary>
    ''' Runs the shared clear through UacHelper only when a default profile exists, and returns 1
    ''' straight away when there is none. Writing under HKEY_LOCAL_MACHINE normally needs
    ''' administrator rights.
    ''' </summary>
    Public Function ClearDefaultProfile(Optional applicationName As String = Nothing) As Integer
        Try
            UacHelper.Initialise(AddressOf ClearDefaultProfile, False)
            If HasDefaultProfile(applicationName) Then
                Return UacHelper.[Call](New String() {applicationName})
            Else
                Return 1
            End If
        Catch ex As Win32Exception When ex.NativeErrorCode = 1223
            Return -1
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
            Return -1
        End Try
    End Function
#End Region


#Region "App events"
    ''' <summary>
    ''' Releases a ShowSplash caller when the user closes the splash before it initialises.
    ''' </summary>
    Private Sub LoginProvider_SplashClosing() Handles Me.SplashClosing
        Block.Set()
    End Sub

    Private Sub _app_ConnectionToDatabaseLost(sender As Object, e As Database.DisconnectedEventArgs) Handles _app.ConnectionToDatabaseLost
        Try
            ' Answering Yes sets Retry on the event arguments; any other answer leaves them
            ' unchanged.
            If MessageBox.Show("We have lost connection to the CRM, would you like to try to reconnect again?", "CRM Desktop", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                e.Retry = True
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub _app_Disconnected(sender As Object, e As Database.DisconnectedEventArgs) Handles _app.Disconnected
        Try
            ' Retries only when the silent reconnect returns exactly 1.
            Dim result As Integer = AttemptReconnect()
            If result = 1 Then
                e.Retry = True
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region
End Class
