Imports mshtml
Imports System.Net
Imports WeldaVan.STS

Namespace Controls
Partial Class LoginBrowser

#Region " Consts, Variables and Properties "

  Public Enum StsLoginProvider
    Google
    Facebook
    Microsoft
  End Enum

  Private _hasAutenticated As Boolean
  Private _emptyRetryCount As Integer
  Private _loggedInClientXML As String
  Private _load As Boolean
  Private _hasError As Boolean
  Private _loginPageLoaded As Boolean
  Private _statusCode As HttpStatusCode
  Private _statusOther As String
  Private _anyPageLoaded As Boolean
  Private _365domain As String
  Private _cancelNavigation As Boolean
  Private _navigationTimeout As System.Threading.Timer
  ''' <summary>A window of the browser's (the splash's) thread that outlives a closed splash: the time-out is raised there.</summary>
  Private ReadOnly _browserThread As New Control()

  Private WithEvents _webDocument As System.Windows.Forms.HtmlDocument


  Private STS_BASE_URL As String

  Private PS365_SIGNIN_URL As String
  Private PS365_LOGOUT_URL As String
  Private PS365_REDIRECT_URL As String
  Private CRM_BASE_CLIENT_LOGIN_URL As String
  Private CRM_CLIENT_INFO_PAGE As String
  Private CRM_CLIENT_INFO_RESPONSE_PAGE As String
  Private CRM_CLIENT_INFO_LOGOUT_PAGE As String

  ''' <summary>
  ''' The sign-in addresses are built from the installation's domain (EnvironmentDomain): the STS on
  ''' login.&lt;domain&gt;, the CRM client login pages on crm.&lt;domain&gt;. The page loads once the
  ''' control gets its back colour.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
    Dim browserThreadWindow = _browserThread.Handle ' made now, on the browser's thread

    Using install As New Global.WeldaVan.Configuration.Installation(Global.WeldaVan.App.SharedInstance)
      _365domain = install.Get365Domain()
    End Using
    STS_BASE_URL = "https://login." & _365domain & "/"
    PS365_SIGNIN_URL = STS_BASE_URL & "account/signin"
    PS365_LOGOUT_URL = STS_BASE_URL & "account/signout"
    PS365_REDIRECT_URL = STS_BASE_URL & "account/redirect"
    CRM_BASE_CLIENT_LOGIN_URL = "https://crm." & _365domain & "/clientlogin/"
    CRM_CLIENT_INFO_PAGE = CRM_BASE_CLIENT_LOGIN_URL & "clientinfo"
    CRM_CLIENT_INFO_RESPONSE_PAGE = CRM_BASE_CLIENT_LOGIN_URL & "clientinforesponse"
    CRM_CLIENT_INFO_LOGOUT_PAGE = CRM_BASE_CLIENT_LOGIN_URL & "logout?wreply=" & Uri.EscapeDataString(PS365_LOGOUT_URL)
    _load = True
  End Sub

#End Region

#Region " Events "

  Public Event Authenticated As EventHandler
  Public Event PageError(ByVal statusCode As HttpStatusCode, ByVal other As String)
  Event LoginPageLoaded As EventHandler
  Event ProviderSelected(ByVal provider As StsLoginProvider)

#End Region

#Region " Public Methods, Properties "

  Public ReadOnly Property AnyPageLoaded As Boolean
    Get
      Return _anyPageLoaded
    End Get
  End Property

  Public ReadOnly Property IsLoginPageLoaded As Boolean
    Get
      Return _loginPageLoaded
    End Get
  End Property
  Public ReadOnly Property HasError As Boolean
    Get
      Return _hasError
    End Get
  End Property
  Public ReadOnly Property StatusCode As HttpStatusCode
    Get
      Return _statusCode
    End Get
  End Property
  Public ReadOnly Property StatusOther As String
    Get
      Return _statusOther
    End Get
  End Property
  Public ReadOnly Property IsAuthenticated As Boolean
    Get
      Return _hasAutenticated
    End Get
  End Property
Public ReadOnly Property ClientXml As String
    Get
      Return _loggedInClientXML
    End Get
  End Property

  ''' <summary>
  ''' When this control is in authenticated state the client object can be retrieved 
  ''' via this property.
  ''' </summary>
  Public ReadOnly Property AuthenticatedClient As ClientInfo
    Get
      Return ClientInfo.FromXml(_loggedInClientXML)
    End Get
  End Property
#End Region

#Region " Private Methods, Properties "
  ''' <summary>
  ''' Every branch does the same thing: it records the status and raises PageError with Nothing as
  ''' the message. That Nothing tells this case apart from the connection failure raised in
  ''' wbLogin_Navigating. StatusCode arrives as an Object and is cast to HttpStatusCode.
  ''' </summary>
  Private Sub axBrowser_NavigateError(ByVal pDisp As Object, ByRef URL As Object, ByRef Frame As Object, ByRef StatusCode As Object, ByRef Cancel As Boolean)
    If URL.ToString().StartsWith(STS_BASE_URL) AndAlso StatusCode <> 409 AndAlso StatusCode <> 403 Then
      _hasError = True
      _statusCode = CType(StatusCode, HttpStatusCode)
      RaiseEvent PageError(CType(StatusCode, HttpStatusCode), Nothing)
    ElseIf URL.ToString().StartsWith(CRM_BASE_CLIENT_LOGIN_URL) Then
      _hasError = True
      _statusCode = CType(StatusCode, HttpStatusCode)
      RaiseEvent PageError(CType(StatusCode, HttpStatusCode), Nothing)
    Else
      _hasError = True
      _statusCode = CType(StatusCode, HttpStatusCode)
      RaiseEvent PageError(CType(StatusCode, HttpStatusCode), Nothing)
    End If
  End Sub
  ''' <summary>
  ''' A null or empty collection returns at once. Otherwise every element is checked on its own, so
  ''' one collection may hold both buttons and fields.
  ''' </summary>
  Private Sub RestyleLoginControlElements(ByVal elements As IHTMLElementCollection)

    If elements Is Nothing OrElse elements.length < 1 Then Return

    Dim domElement As IHTMLElement
    Dim attributeValue As String

    For i As Integer = 0 To elements.length - 1

      domElement = elements.item(i)
      ' Clearing all classes drops the page's own button styling, so only the inline colour and
      ' height below apply.
      If Not String.IsNullOrWhiteSpace(domElement.className) AndAlso domElement.className.Contains("btn") Then
        domElement.className = ""
        domElement.style.color = "#000000"
        domElement.style.height = "35px"
      End If
      attributeValue = domElement.getAttribute("type", 0)
      ' The type is compared case-insensitively. Select elements have no type and are matched by
      ' tag name instead.
      If Not String.IsNullOrWhiteSpace(attributeValue) AndAlso (attributeValue.ToLower() = "text" OrElse
                                                                attributeValue.ToLower() = "password") Then
        domElement.style.height = "32px"
        domElement.style.paddingTop = "0"
        domElement.style.paddingBottom = "0"
        domElement.style.paddingLeft = "5px"
        domElement.style.paddingRight = "5px"
      ElseIf Not String.IsNullOrWhiteSpace(domElement.tagName) AndAlso domElement.tagName.ToLower() = "select" Then
        domElement.style.height = "32px"
        domElement.style.paddingTop = "0"
        domElement.style.paddingBottom = "0"
        domElement.style.paddingLeft = "5px"
        domElement.style.paddingRight = "0"
      End If
    Next

  End Sub

  ''' <summary>
  ''' A click inside the page lifts the Backspace block, so link navigation is not cancelled.
  ''' </summary>
  Private Sub _webDocument_Click(ByVal sender As Object, ByVal e As HtmlElementEventArgs) Handles _webDocument.Click
    _cancelNavigation = False
  End Sub

  Private Sub wbLogin_DocumentCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles wbLogin.DocumentCompleted
    ' The handle is taken again on every completed document, so the Click handler follows the
    ' current page.
    _webDocument = wbLogin.Document
    _cancelNavigation = False

    ' Restyling failures are swallowed so that the state tracking below always runs.
    Try
      If e.Url.ToString().StartsWith(STS_BASE_URL) Then

        Dim htmlDoc = TryCast(wbLogin.Document.DomDocument, mshtml.HTMLDocument)
        Dim doc2 = TryCast(wbLogin.Document.DomDocument, IHTMLDocument2)
        If htmlDoc IsNot Nothing AndAlso doc2 IsNot Nothing Then


          ' Design mode is on only while the styles below are applied, and is switched off after
          ' the last change.
          doc2.designMode = "On"
          Try

          Dim element = htmlDoc.getElementById("loginlogo")
          If element IsNot Nothing Then
            element.style.display = "None"
          End If

          Dim divs = htmlDoc.getElementsByTagName("div")
          Dim div As IHTMLElement
          Dim fcolor = "#FFFFFF"
          ' Each channel becomes two uppercase hex digits. For example, BackColor (45, 45, 48)
          ' gives "#2D2D30".
          Dim bcolor = "#" + Me.BackColor.R.ToString("X2") + Me.BackColor.G.ToString("X2") + Me.BackColor.B.ToString("X2")

          ' Every div takes the control's colours so the page blends into the panel.
          For i As Integer = 0 To divs.length - 1
            div = CType(divs(i), IHTMLElement)
            div.style.color = fcolor
            div.style.backgroundColor = bcolor
            If Not String.IsNullOrWhiteSpace(div.className) AndAlso div.className.Contains("form-group") Then
              div.style.marginBottom = "10px"
            End If
          Next

          RestyleLoginControlElements(htmlDoc.getElementsByTagName("input"))
          RestyleLoginControlElements(htmlDoc.getElementsByTagName("select"))

          div = htmlDoc.getElementById("redirectUrlLink")
          If Not div Is Nothing AndAlso Not String.IsNullOrWhiteSpace(div.className) Then
            div.className = ""
            div.style.color = fcolor
            div.style.textDecorationUnderline = True
          End If

          Finally
          doc2.designMode = "Off"
          End Try
        End If
      End If
    Catch ex As Exception
    End Try

    ' Nothing here clears _hasError, so after any recorded error later pages no longer set
    ' AnyPageLoaded.
    If Not _hasError Then
      _anyPageLoaded = True
    End If

    Dim url = e.Url.AbsoluteUri


    If url.StartsWith(CRM_CLIENT_INFO_RESPONSE_PAGE) Then
      'When the user sucessfully authenticates we come back to the crm client info URL
      'This is detected here and the client xmal fetched from it
      _loggedInClientXML = System.Net.WebUtility.HtmlDecode(wbLogin.Document.Body.InnerText)

      ' An empty body reloads the info page, at most twice over the control's life. A third empty
      ' response still raises Authenticated, with blank XML.
      If String.IsNullOrWhiteSpace(_loggedInClientXML) AndAlso _emptyRetryCount < 2 Then
        _emptyRetryCount += 1
        wbLogin.Url = New Uri(CRM_CLIENT_INFO_PAGE)
      Else
        OnAuthenticated()
      End If
      ' LoginPageLoaded is signalled whether a retry is pending or authentication has finished.
      OnPageLoadedToBeDisplayed()

    ElseIf url.StartsWith(PS365_LOGOUT_URL) OrElse url.StartsWith(PS365_REDIRECT_URL) Then
      OnPageLoadedToBeDisplayed()
    Else

      ' Any page other than the info response or logout pages drops the authenticated state.
      If _hasAutenticated Then _hasAutenticated = False


      If url.StartsWith("https://login." + _365domain) Then
        ' Show the login form directly
        wbLogin.Document.BackColor = Me.BackColor
        wbLogin.ScrollBarsEnabled = False

      ElseIf url.StartsWith("https://accounts.google.com") Then
        ' The user has selected the login provider and is being re-directed
        ' to the  provider.  Changing the UI blindly here and assumming all goes
        ' well as we are technically not allowed into the login provider sites.

        RaiseEvent ProviderSelected(StsLoginProvider.Google)

      ElseIf url.StartsWith("https://login.microsoftonline.com") Then
        ' The user has selected the login provider and is being re-directed
        ' to the  provider.  Changing the UI blindly here and assumming all goes
        ' well as we are technically not allowed into the login provider sites.

        RaiseEvent ProviderSelected(StsLoginProvider.Microsoft)
      End If

    End If

    ' This check runs after the branches above, for any URL carrying wctx=.
    If url.Contains("wctx=") Then
      ' This is when we navigate away from the login site to the
      ' provider login page
      OnPageLoadedToBeDisplayed()
    End If


  End Sub

  ''' <summary>
  ''' LoginPageLoaded is raised once per load cycle. LoadLoginPage and Logout start a new cycle.
  ''' </summary>
  Private Sub OnPageLoadedToBeDisplayed()
    If Not _loginPageLoaded Then
      _loginPageLoaded = True

      RaiseEvent LoginPageLoaded(Me, EventArgs.Empty)
    End If
  End Sub

  ''' <summary>
  ''' The flag is set before raising, so handlers already see IsAuthenticated as True.
  ''' </summary>
  Protected Sub OnAuthenticated()
    _hasAutenticated = True
    RaiseEvent Authenticated(Me, EventArgs.Empty)
  End Sub

#End Region

  Protected Overrides Sub OnBackColorChanged(e As System.EventArgs)
    MyBase.OnBackColorChanged(e)

    ' Loading waits for a non-transparent BackColor, because the restyling copies that colour into
    ' the page. Clearing _load keeps later colour changes from reloading.
    If _load AndAlso Me.BackColor <> Color.Transparent Then
      _load = False
      LoadLoginPage()
      ' The border is the back colour lightened by 20%.
      pnlBorder.BackColor = System.Windows.Forms.ControlPaint.Light(Me.BackColor, 0.2F)
    End If
  End Sub

  ''' <summary>
  ''' Loading starts at the client info page. Errors from building the Uri are swallowed.
  ''' </summary>
  Public Sub LoadLoginPage()
    Try
      _loginPageLoaded = False
      wbLogin.Url = New Uri(CRM_CLIENT_INFO_PAGE)
      StartNavigationTimeout(CRM_CLIENT_INFO_PAGE)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' State is cleared before navigating, so nothing reads the previous client during logout.
  ''' </summary>
  Public Sub Logout()
    _hasAutenticated = False
    _loggedInClientXML = Nothing
    _loginPageLoaded = False

    wbLogin.Url = New Uri(CRM_CLIENT_INFO_LOGOUT_PAGE)
    StartNavigationTimeout(CRM_CLIENT_INFO_LOGOUT_PAGE)
  End Sub

  ''' <summary>
  ''' axBrowser_NavigateError handles the browser's NavigateError (DWebBrowserEvents2), which a browser without an
  ''' engine (Mono's WebBrowser) never raises: it never starts loading the page. A page that has not begun to load
  ''' 10 seconds after it was asked for is reported there as a time-out (408), as a server that does not answer is.
  ''' </summary>
  Private Sub StartNavigationTimeout(url As String)
    If _navigationTimeout IsNot Nothing Then _navigationTimeout.Dispose()
    Dim timedOut As System.Threading.SendOrPostCallback =
      Sub(state)
        If _loginPageLoaded OrElse wbLogin.ReadyState <> WebBrowserReadyState.Uninitialized Then Return
        axBrowser_NavigateError(Nothing, CObj(url), Nothing, CObj(HttpStatusCode.RequestTimeout), False)
      End Sub
    ' Raised on the browser's own thread, as its events are.
    _navigationTimeout = New System.Threading.Timer(Sub(state) _browserThread.BeginInvoke(timedOut, state),
                                                    Nothing, 10000, System.Threading.Timeout.Infinite)
  End Sub
  Private Sub wbLogin_Navigating(sender As System.Object, e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles wbLogin.Navigating
    ' After a Backspace press the next navigation is cancelled. A click, any other key, or a
    ' completed document clears the block.
    If _cancelNavigation Then
      e.Cancel = True
    End If
    ' This is the browser's built-in page for a failed navigation. It is reported as SeeOther
    ' together with a text message.
    If e.Url.AbsoluteUri.StartsWith("res://ieframe.dll/navcancl") Then
      _statusOther = "Please check your internet connection"
      _statusCode = HttpStatusCode.SeeOther
      RaiseEvent PageError(_statusCode, _statusOther)
    End If
  End Sub

  ''' <summary>
  ''' Copy, Paste and Delete are forwarded by hand because the designer turns the browser shortcuts
  ''' off.
  ''' </summary>
  Private Sub wbLogin_PreviewKeyDown(sender As System.Object, e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles wbLogin.PreviewKeyDown
    If e.KeyCode = Keys.Back Then
      _cancelNavigation = True
    Else
      _cancelNavigation = False
    End If

    ' The following code is required for Ctrl+C, Ctrl+V, Del to work in the 
    ' web browser since that is disabled above
    If e.Control AndAlso e.KeyCode = Keys.C Then
      Try
        wbLogin.Document.ExecCommand("Copy", False, Nothing)
      Catch ex As Exception
      End Try
    ElseIf e.Control AndAlso e.KeyCode = Keys.V Then
      Try
        wbLogin.Document.ExecCommand("Paste", False, Nothing)
      Catch ex As Exception
      End Try
    ElseIf e.KeyCode = Keys.Delete Then
      Try
        wbLogin.Document.ExecCommand("Delete", False, Nothing)
      Catch ex As Exception
      End Try
    End If

  End Sub


End Class
End Namespace
