Imports WeldaVan.CrmCore.UI
Imports WeldaVan.STS
Imports WeldaVan.UI.Login

''' <summary>
''' The CRM's start. It plays the part of the CRM's own PowerBuilder frame program, which is not in
''' the suite, and nothing more: it logs in through the login provider's saved login, makes the MDI
''' frame, hands it to the shell (CrmHostForm) and runs until the shell closes.
''' Command line (all optional):
'''   --profile &lt;id&gt; --publisher &lt;name&gt;   the saved login to use (default 1, consolidated)
'''   --appid &lt;id&gt; --devid &lt;id&gt;            the CRM's registered add-in and developer ids
'''                                          (default: environment WELDAVAN_APPID / WELDAVAN_DEVID)
'''   --save-login &lt;user&gt; &lt;password&gt;      stores the saved login first (what the installer does)
'''   --save-profile &lt;name&gt; &lt;token&gt;       stores the profile's token for the profile service first
'''                                          (what the Automation Manager's login does)
''' </summary>
Public Module Program

    Public Const LoginApplicationName As String = "WeldaVan CRM"

    <STAThread>
    Public Function Main(args As String()) As Integer
        System.Windows.Forms.Application.EnableVisualStyles()
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)

        Dim options = StartOptions.Parse(args)
        Dim login As New LoginProvider()
        If options.ProfileToken IsNot Nothing Then
            Dim profiles As New LoginHandler()
            Dim saved As New LoginHandler.ProfilesList
            saved.Profiles.Add(New LoginHandler.Profile With {.Id = CInt(options.Profile), .Name = options.ProfileName, .Token = options.ProfileToken})
            profiles.SaveProfiles(saved)
        End If
        If options.SaveUser IsNot Nothing Then
            login.StoreLogin(LoginApplicationName, options.SaveUser, options.SavePassword, CInt(options.Profile), options.Publisher, "Profile " & options.Profile, options.Publisher)
        End If

        Try
            If login.SilentLogin(options.AppId, options.DevId, options.Profile, options.Publisher, LoginApplicationName) <> LoginProvider.LoginResult.OK Then
                Return 1
            End If
        Catch ex As Exception
            ' No saved login, or the API refused it (the reason is the API's last exception).
            Console.Error.WriteLine(ex.Message & " " & CStr(App.SharedInstance.GetLastException()?.Message))
            Return 1
        End Try

        Dim host = StartShell(args, options)
        System.Windows.Forms.Application.Run(New ApplicationContext(host))
        App.SharedInstance.DisconnectXMLAPI()
        Return 0
    End Function

    ''' <summary>
    ''' What the frame program did once logged in: start the framework helper (its library list and
    ''' the shared cache manager the shell reads its menus through), make its MDI frame, create the
    ''' shell and have it adopt the frame (Initialise), show it (MakeFormVisible), build its ribbon
    ''' (LoadMenu) and start the plug-ins (PluginManager).
    ''' </summary>
    Public Function StartShell(args As String(), options As StartOptions) As CrmHostForm
        Dim framework As New BrileTro.Setup()
        framework.InitialiseFramework(App.SharedInstance.GetInstallation().GetCrmLibraryList())
        Dim cache As New BrileTro.CacheManager()
        cache.MakeShared()
        cache.Initialise()

        Dim clientInfo = options.GetClientInfo()
        App.SharedInstance.SetLoginData(clientInfo)
        Dim frame As New CrmFrame()
        frame.CreateControl()
        Dim host As New CrmHostForm()
        host.Initialise(frame.Handle.ToInt32(), String.Join(" ", args), clientInfo)
        host.MakeFormVisible()
        host.LoadMenu()
        ' The plug-in host: the plug-ins the database lists, behind the API's "xml_api" module licence; once it has run,
        ' the shell's event manager serves the UI library's events and the plug-ins get the login's event.
        If New WeldaVan.CrmCore.Application.PluginManager().Initialise() = DialogResult.OK Then host.GetEventManager().ProcessEvent("application.login.after")
        frame.Host = host
        Return host
    End Function

End Module

''' <summary>
''' The start's command line.
''' </summary>
Public Class StartOptions
    Public Property Profile As String = "1"
    Public Property Publisher As String = "consolidated"
    Public Property AppId As String = Environment.GetEnvironmentVariable("WELDAVAN_APPID")
    Public Property DevId As String = Environment.GetEnvironmentVariable("WELDAVAN_DEVID")
    Public Property SaveUser As String
    Public Property SavePassword As String
    Public Property ProfileName As String
    Public Property ProfileToken As String

    Public Shared Function Parse(args As String()) As StartOptions
        Dim options As New StartOptions()
        Dim i As Integer = 0
        While i < args.Length
            Dim value = Function(offset As Integer) If(i + offset < args.Length, args(i + offset), "")
            Select Case args(i).ToLowerInvariant()
                Case "--profile" : options.Profile = value(1) : i += 1
                Case "--publisher" : options.Publisher = value(1) : i += 1
                Case "--appid" : options.AppId = value(1) : i += 1
                Case "--devid" : options.DevId = value(1) : i += 1
                Case "--save-login" : options.SaveUser = value(1) : options.SavePassword = value(2) : i += 2
                Case "--save-profile" : options.ProfileName = value(1) : options.ProfileToken = value(2) : i += 2
            End Select
            i += 1
        End While
        Return options
    End Function

    ''' <summary>
    ''' The login's client information for the shell and the API (user name, profile and database):
    ''' a saved login has no sign-in page answer, so it is made from the logged-in API; it carries no
    ''' access token for the hosted web services, no licensed products and no roles of the sign-in service.
    ''' </summary>
    Public Function GetClientInfo() As ClientInfo
        Dim app = WeldaVan.App.SharedInstance
        Return New ClientInfo With {
            .Name = app.GetUserID(),
            .Email = "",
            .AccessToken = "",
            .Licences = New ClientLicenceInfo(),
            .InsiderRoles = New ClientInsiderRole() {},
            .Database = New ClientDatabaseInfo With {.UserId = app.GetUserID(), .DataProfile = CInt(Profile), .DataProfileDesc = "Profile " & Profile, .Publisher = Publisher}
        }
    End Function
End Class
