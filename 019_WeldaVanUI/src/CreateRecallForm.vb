' Shows the recall window web page inside an embedded Chromium browser that fills the form. The
' constructor reads the web UI version from the database, builds the page address from that
' version and the installation's environment, and creates the browser. It then exposes a
' RecallWindowChannel to page script as AppHost, carrying the token, user code, administrator
' flag, environment and object id and type. Because the channel holds this form, script can close
' it with an OK or Cancel DialogResult, which a caller using ShowDialog can read.
Imports System.Security.Cryptography
Imports CefSharp
Imports CefSharp.WinForms
Imports WeldaVan.UI.Forms
Partial Public Class CreateRecallForm
  Inherits BaseForm

  Private Class BrowserNotInitialisedException
    Inherits Exception
  End Class

  Private _objectId As String
  Private _objectType As String
  Private _domain As String
  Private _environment As String
  Private _browserFrame As ChromiumWebBrowser

  ''' <summary>
  ''' Throws the private BrowserNotInitialisedException when the Chromium control is absent, instead
  ''' of returning Nothing.
  ''' </summary>
  Public ReadOnly Property Browser As IBrowser
    Get
      If _browserFrame Is Nothing Then
        Throw New BrowserNotInitialisedException
      End If

      Return _browserFrame.GetBrowser()
    End Get
  End Property

  ''' <summary>
  ''' objectId must be an integer string because it is converted with CInt for the channel;
  ''' objectType is passed through unchanged.
  ''' </summary>
  Public Sub New(ByVal objectId As String, objectType As String)
    ' The Me.InitializeComponent call is required for Windows Forms designer support.
    Me.InitializeComponent()

    _objectId = objectId
    _objectType = objectType

    ' Add any initialization after the InitializeComponent() call.
    Dim result As String = ""
    Using cm As Database.ConnectionManager = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
      result = cm.ExecuteScalar("select dba.db_webui_version()")
    End Using

    ' Live is tested before QA, and any installation that is neither gets the dev page.
    If App.SharedInstance.GetInstallation().IsLiveEnvironment Then
      _domain = String.Format("https://assets-live.example/crm/{0}/recallwindow/index.html", result)
      _environment = "Live"
    ElseIf App.SharedInstance.GetInstallation().IsQaEnvironment Then
      _domain = String.Format("https://assets-qa.example/crm/{0}/recallwindow/index.html", result)
      _environment = "QA"
    Else
      _domain = String.Format("https://assets-dev.example/crm/{0}/recallwindow/index.html", result)
      _environment = "dev"
    End If

    'Create the browser instance
    _browserFrame = New ChromiumWebBrowser(_domain)
    _browserFrame.Dock = DockStyle.Fill

    ' IsAdministrator is true only when the current user holds the crm_administrator role;
    ' RecallUser always starts empty.
    Dim channel As New RecallWindowChannel(Me) With {
      .AccessToken = App.SharedInstance.AccessToken,
      .UserCode = App.SharedInstance.GetCurrentUser().GetItem(1, "user_usercode"),
      .IsAdministrator = App.SharedInstance.HasRole("crm_administrator"),
      .Environment = _environment,
      .RecallUser = "",
      .ObjectId = CInt(_objectId),
      .ObjectType = _objectType
    }

    ' Registration must happen before the browser initialises for page script to see AppHost, so
    ' it stays ahead of adding the control.
    _browserFrame.RegisterJsObject("AppHost", channel)

    AddHandler _browserFrame.IsBrowserInitializedChanged, Sub(sender As Object, args As IsBrowserInitializedChangedEventArgs)
                                                            If args.IsBrowserInitialized Then
                                                            End If
                                                          End Sub

    Me.Controls.Add(_browserFrame)
  End Sub
End Class
