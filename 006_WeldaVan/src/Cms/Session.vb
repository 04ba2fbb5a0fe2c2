Imports System.Xml

Namespace Cms
Public Class Session
    Implements IDisposable

    Public Property xml As XmlHandler
    Public Property App As App
    Public Property SessionID As String
    Public Property OperatingCompany As String
    Public Property ConnectionCache As String
    Public Property DomainCode As String

    Private _pluginProps As Hashtable
    Private _arguments As Hashtable
    Private _instanceAttributes As Hashtable
    Private _cookies As Hashtable

    Private _applicationProfile As String
    Private _contno As String
    Private _divno As String
    Private _compno As String
    Private _sharedbaskets As Boolean?
    Private _impersonatelicense As Boolean?
    Private _impersonator As String
    Private _internalSession As InternalSession
    Private _accesszones As List(Of Integer)


    Public Sub New(ByVal xml As String, Optional ByRef appobject As App = Nothing)
        Load(xml, appobject)
    End Sub

    Public Sub Load(ByVal xml As String)
        Load(xml, Nothing)
    End Sub

    Public Sub InitialiseTelemetry()
    End Sub

    Public Sub Load(ByVal xml As String, Optional ByRef appObject As App = Nothing)
        Me.xml = New XmlHandler(xml)
        ' The lazy caches are reset so the getters reparse the newly loaded XML and not the
        ' previous request.
        _pluginProps = Nothing
        _arguments = Nothing
        _instanceAttributes = Nothing
        _cookies = Nothing


        Me.SessionID = Me.xml.GetValue("/cmsXML/sessionObject/sessionID")
        Me.OperatingCompany = Me.xml.GetValue("/cmsXML/domainOptions/opcode")
        Me.ConnectionCache = Me.xml.GetValue("/cmsXML/domainOptions/cachename")
        Me.DomainCode = Me.xml.GetValue("/cmsXML/domainCode")

        WeldaVan.Configuration.Diagnostics.SetAdditionalProperty("SessionID", Me.SessionID)


        'added support for APP to be passed in 
        If appObject Is Nothing And (Me.App Is Nothing Or _applicationProfile <> Me.ConnectionCache) Then
            If Me.App IsNot Nothing Then
                'application object already loaded, dispose of it before we replace it.....
                Me.App.Dispose()
                Me.App = Nothing
            End If

            Me.App = New App(False)
            Me.App.SetProfile(Me.ConnectionCache)
            Me.App.SetDeveloperID("YOUR_DEVELOPER_ID")
            Me.App.SetApplicationID("YOUR_APPLICATION_ID")

            Try
                Utilities.InitialiseApp(Me.App)
                'with new base classes accessing base without datawindows needs the impersonate user, 
                Me.App.ImpersonateUser("WWW")
            Catch ex As Exception
                ' The wrapped exception carries the App's last initialise error, using the SQL
                ' error text for DataWindow database and transaction errors.
                Dim appexception As String = ""
                If Me.App.GetLastException() IsNot Nothing Then
                    If TypeOf Me.App.GetLastException() Is Sybase.DataWindow.DbErrorException Then
                        Dim lastException As Sybase.DataWindow.DbErrorException = Me.App.GetLastException()
                        appexception = vbNewLine & "Last initialise exception: " & lastException.SqlErrorText
                    ElseIf TypeOf Me.App.GetLastException() Is Sybase.DataWindow.TransactionException Then
                        Dim lastException As Sybase.DataWindow.TransactionException = Me.App.GetLastException()
                        appexception = vbNewLine & "Last initialise exception: " & lastException.SqlErrorText
                    Else
                        appexception = vbNewLine & "Last initialise exception: " & Me.App.GetLastException().Message
                    End If
                End If
                Throw New Exception(ex.Message & appexception, ex)
            End Try
            ' appObject is ByRef, so the caller gets back the App built here and can pass it to
            ' later sessions.
            appObject = Me.App
            _applicationProfile = Me.ConnectionCache
        ElseIf appObject IsNot Nothing Then
            Me.App = appObject
        Else
            'application object already loaded skip initialise
        End If

    End Sub

    Public Function GetSessionXML() As String
        Dim sessionXML As String = GetInternalObject().GetSessionXML(Me.SessionID)
        ' An empty or missing value becomes an empty root element, so callers can always parse the
        ' result.
        If String.IsNullOrEmpty(sessionXML) Then sessionXML = "<sessionXML></sessionXML>"
        Return sessionXML
    End Function

    Public Function SetSessionXML(ByVal sessionXML As String) As Integer
        Return GetInternalObject().SetSessionXml(Me.SessionID, sessionXML)
    End Function


    ''' <summary>
    ''' Every requestObject child except headerObject becomes an argument, and the first key seen
    ''' wins. A node with several children is stored under its last element child's name, holding
    ''' every element child's text. A node with text is also stored under its own name with its full
    ''' InnerText. So &lt;a&gt;&lt;v&gt;1&lt;/v&gt;&lt;v&gt;2&lt;/v&gt;&lt;/a&gt; gives "v" = [1, 2]
    ''' and "a" = ["12"]. A node with a single child is stored only by its text.
    ''' </summary>
    Private Sub LoadArguments()
        _arguments = New Hashtable

        For Each requestChild As XmlNode In Me.xml.GetDocument().SelectSingleNode("/cmsXML/requestObject").ChildNodes
            If requestChild.Name <> "headerObject" Then

                Dim items As New Generic.List(Of String)
                Dim itemType As String = ""

                If requestChild.ChildNodes.Count > 1 Then
                    'If there is more than one child then child nodes is the list of values. 
                    For Each child As XmlNode In requestChild.ChildNodes
                        If child.NodeType <> XmlNodeType.Text AndAlso child.NodeType <> XmlNodeType.CDATA Then
                            items.Add(child.InnerText)
                            itemType = child.Name
                        End If
                    Next
                    If itemType <> "" Then
                        If _arguments.ContainsKey(itemType) = False Then
                            _arguments.Add(itemType, items) 'If we have multiple args, then add them to the dictionary by the node name (due to the child level). 
                        End If
                    End If
                End If

                If requestChild.InnerText <> "" Then
                    items = New Generic.List(Of String)
                    items.Add(requestChild.InnerText)
                    itemType = requestChild.Name
                    If _arguments.ContainsKey(itemType) = False Then
                        _arguments.Add(itemType, items) 'If the node has some inner text then the first one in the list is that value but always add it to the dictionary.
                    End If
                End If
            End If

        Next
    End Sub

    Private Sub LoadPluginProperties()
        _pluginProps = New Hashtable
        Dim pluginProps As XmlNode = Me.xml.GetDocument().SelectSingleNode("/cmsXML/pluginprops")
        If pluginProps Is Nothing = False Then
            For Each plugin As XmlNode In pluginProps.ChildNodes
                ' Plugin properties with empty text are skipped, so asking for one returns "".
                If plugin.InnerText <> "" Then
                    If _pluginProps.ContainsKey(plugin.Name) = False Then
                        _pluginProps.Add(plugin.Name, plugin.InnerText)
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub LoadInstanceAttributes()
        _instanceAttributes = New Hashtable
        Dim pluginProps As XmlNode = Me.xml.GetDocument().SelectSingleNode("/cmsXML/pluginprops")
        If pluginProps Is Nothing = False Then
            For Each pluginProp As XmlAttribute In pluginProps.Attributes
                If _instanceAttributes.ContainsKey(pluginProp.Name) = False Then
                    _instanceAttributes.Add(pluginProp.Name, pluginProp.Value)
                End If
            Next
        End If
    End Sub

    Private Sub LoadCookies()
        _cookies = New Hashtable
        For Each cookie As XmlNode In Me.xml.GetDocument().SelectNodes("/cmsXML/Cookies/Cookie")
            ' Every Cookie element needs a name attribute; one without it throws here. A repeated
            ' name keeps the first value.
            If _cookies.ContainsKey(cookie.Attributes("name").Value) = False Then
                _cookies.Add(cookie.Attributes("name").Value, cookie.InnerText)
            End If
        Next
    End Sub


    Public ReadOnly Property Arguments As Hashtable
        Get
            If _arguments Is Nothing Then
                LoadArguments()
            End If
            Return _arguments
        End Get
    End Property

    Public ReadOnly Property PluginProperties As Hashtable
        Get
            If _pluginProps Is Nothing Then
                LoadPluginProperties()
            End If
            Return _pluginProps
        End Get
    End Property

    Public ReadOnly Property InstanceAttributes As Hashtable
        Get
            If _instanceAttributes Is Nothing Then
                LoadInstanceAttributes()
            End If
            Return _instanceAttributes
        End Get
    End Property

    Public ReadOnly Property Cookies As Hashtable
        Get
            If _cookies Is Nothing Then
                LoadCookies()
            End If
            Return _cookies
        End Get
    End Property

    Public Function GetCookie(ByVal cookieName As String) As String
        If Me.Cookies.ContainsKey(cookieName) Then
            Return Me.Cookies(cookieName)
        End If
        Return ""
    End Function

    Public Function GetInstanceAttribute(ByVal attributeName As String) As String
        If Me.InstanceAttributes.ContainsKey(attributeName) Then
            Return Me.InstanceAttributes(attributeName)
        End If
        Return ""
    End Function

    Public Function GetMenuID() As String
        Return Me.GetInstanceAttribute("MenuId")
    End Function

    Public Function GetContentID() As String
        Return Me.GetInstanceAttribute("ContentNo")
    End Function

    Public Function GetPluginProperty(ByVal propertyName As String) As String
        If Me.PluginProperties.ContainsKey(propertyName) Then
            Return Me.PluginProperties(propertyName)
        End If
        Return ""
    End Function

    Public Function GetArgument(ByVal argument As String) As String
        ' Never fails on a missing argument, because the list always has at least one item and a
        ' missing key gives [""]. Only the first value of a multi-value argument is returned.
        Return Me.GetArgumentList(argument)(0)
    End Function

    Public Function GetArgumentList(ByVal argument As String) As Generic.List(Of String)
        If Me.Arguments.ContainsKey(argument) Then
            Return Me.Arguments(argument)
        End If
        Return New Generic.List(Of String) From {""}
    End Function


    ''' <summary>
    ''' Gets the logged in contacts identity number (contno).  If this is the first call then the session is
    ''' interrogated for the current database definition of the users sessionid that may have been done
    ''' by another plugin ealier in the pageload process.  If this is the second call in the current
    ''' page then lookihng at the session database every time can be a performance hog, so only do the 
    ''' lookup once and cache the information received from the database for future calls to prevent this.
    ''' </summary>
    ''' <returns>Identity number of the currently logged in person.</returns>
    ''' <remarks></remarks>
    Public Function GetLoggedInContactNo() As String
        ' Any call to GetLoginData fills all the cached login fields at once. "" means nobody is
        ' logged in, and Nothing means not yet asked.
        If _contno Is Nothing Then
            'only check with backend the first time a webpage reference is made to the contact no
            GetLoginData()
            Return _contno
        Else
            Return _contno
        End If
    End Function

    Public Function GetLoggedInDivisionNo() As String
        If _divno Is Nothing Then
            'only check with backend the first time a webpage reference is made to the division no
            GetLoginData()
            Return _divno
        Else
            Return _divno
        End If
    End Function

    Public Function GetLoggedInCompanyNo() As String
        If _compno Is Nothing Then
            'only check with backend the first time a webpage reference is made to the company no
            GetLoginData()
            Return _compno
        Else
            Return _compno
        End If
    End Function
    Private _crmusercode As String
    Public Function GetCrmUserCode() As String
        If _crmusercode Is Nothing Then
            'only check with backend the first time a webpage reference is made to the crm user code
            GetLoginData()
            Return _crmusercode
        Else
            Return _crmusercode
        End If
    End Function

    Public Function GetSharedBasketsFlag() As String
        If _sharedbaskets Is Nothing = True Then
            GetLoginData()
        End If
        ' Returns the text form of the flag, "True" or "False".
        Return CStr(_sharedbaskets.Value)
    End Function

    Private Function HasImpersonateLicense() As Boolean
        If _impersonatelicense Is Nothing = True Then
            GetLoginData()
        End If
        Return _impersonatelicense
    End Function

    ''' <summary>
    ''' Determines if there is a current user logged in who is authorised to access information of requiredAuthLevel
    ''' (defaults to 0) and sets the cached login data accordingly
    ''' </summary>
    ''' <returns>The authentication result of the current session.</returns>
    ''' <remarks></remarks>
    Private Function GetLoginData(Optional ByVal requiredAuthLevel As Decimal = 0,
                                  Optional ByVal requireCRMUser As Boolean = False) As AuthenticateResult
        Dim result As AuthenticateResult = AuthenticateResult.NotLoggedIn
        Dim internals As InternalSession = Me.GetInternalObject()
        ' Always asks the back end, even when values are already cached, so every call refreshes
        ' the cache.
        result = ConvertPBResponseToAuthenticateResult(internals.AuthenticateSession(Me.SessionID, requiredAuthLevel, requireCRMUser))
        ' Success, ForcePasswordChange and NoAuthority load the session's values. NotLoggedIn,
        ' OnHold and ActivationPending cache empty values instead.
        If (result <> AuthenticateResult.NotLoggedIn And result <> AuthenticateResult.OnHold And result <> AuthenticateResult.ActivationPending) Then
            'grab the values from the backend session and assign them into the private fields for the session.
            SetLoginData(internals.GetSessionData("contact_e_sessions_contno"),
                                     internals.GetSessionData("division_divno"),
                                     internals.GetSessionData("company_compno"),
                                     internals.GetSessionData("division_usesharedbaskets") = "1",
                                     internals.GetSessionData("user_epros_login") = "1",
                                     internals.GetSessionData("contact_e_sessions_impersonator"),
                                     internals.GetSessionData("user_usercode"))
        Else
            SetLoginData("", "", "", False, False, "", "")
        End If


        Return result
    End Function

    Private Function GetInternalObject() As InternalSession
        If _internalSession Is Nothing Then _internalSession = New InternalSession(Me.App)
        Return _internalSession
    End Function
    ''' <summary>
    ''' Sets the internal session variables for the logged in user.
    ''' </summary>
    ''' <param name="contno">Contacts Identification Number.</param>
    ''' <param name="divno">Division No linked to the contact record.</param>
    ''' <param name="compno">Company No linked to the contact record.</param>
    ''' <param name="sharedbaskets">Flag to determine if baskets are shared amongst a company.</param>
    ''' <param name="impersonatelicense">Flag to determine if we can impersonate or not.</param>
    ''' <param name="impersonator">Holds the information to record if we have successfully impersonated a user (for auditing).</param>
    ''' <param name="crmusercode">CRM user code of the logged in user.</param>
    ''' <remarks></remarks>
    Private Sub SetLoginData(ByVal contno As String, ByVal divno As String, ByVal compno As String,
                             ByVal sharedbaskets As Boolean, ByVal impersonatelicense As Boolean, ByVal impersonator As String, ByVal crmusercode As String)
        _contno = contno
        _divno = divno
        _compno = compno
        _sharedbaskets = sharedbaskets
        _impersonatelicense = impersonatelicense
        _impersonator = impersonator
        _crmusercode = crmusercode
        ' Access zones depend on the contact and user code, so they are rebuilt on the next
        ' request.
        _accesszones = Nothing
    End Sub


    Public Sub ClearCachedLoginData()
        SetLoginData(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub


    Public Function Login(ByVal emailAddress As String, ByVal password As String, Optional ByVal timeout As Long = 0, Optional ByVal restrictToOpco As Boolean = True) As AuthenticateResult
        Dim response As AuthenticateResult
        response = Me.AuthenticateLogin()
        ' If the session is already signed in, the current result is returned and the credentials
        ' are not checked.
        If response <> AuthenticateResult.NotLoggedIn Then Return response
        ' A timeout of 0 means the default of 12 * 60 * 60 = 43200.
        If timeout = 0 Then timeout = 12 * 60 * 60

        Dim opco As String
        If restrictToOpco Then
            opco = Me.OperatingCompany
        Else
            opco = ""
        End If

        Dim internals As InternalSession = Me.GetInternalObject()
        response = ConvertPBResponseToAuthenticateResult(internals.Login(emailAddress, password, timeout, opco, Me.SessionID))
        ' The cache is cleared after the login so the next getter reads the new session from the
        ' back end.
        ClearCachedLoginData()
        Return response
    End Function


    ''' <summary>
    ''' Sets login data against session without validating
    ''' password, login failed attempts do not count.  Use this when a known
    ''' user is pre-validated, eg. checking password in another system, then logging
    ''' user in here (for use in tasks/jobs rather than interactive system).
    ''' This ALSO removes any other session (users) logged into the same
    ''' database record, and ALSO assigns any baskets of this session attached to the
    ''' unidentified basket contact to the newly logged in user.
    ''' </summary>
    ''' <param name="contno">Identity number of the contact record.</param>
    ''' <param name="timeout">Expiry time of the session.</param>
    ''' <remarks></remarks>
    Public Function Login(ByVal contno As Integer, Optional ByVal timeout As Integer = 60) As AuthenticateResult
        ' Removes any session for this contact or this session ID first, so the insert leaves
        ' exactly one row for each.
        Me.App.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("delete from dba.contact_e_sessions where contno = ? or sessionid = ?", contno, Me.SessionID)
        Me.App.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("insert into dba.contact_e_sessions (contno, sessionid, lastaction, timeout) values (?, ?, now(), ?)", contno, Me.SessionID, timeout)
        ' Moves this session's baskets that belong to the unidentified basket contact onto the new
        ' contact. This must follow the session insert.
        Me.App.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("Update dba.quotehdr set quotehdr.contno = ?, quotehdr.createdcontact = ?, quotehdr.enddate = today()-1, quotehdr.deliverynotes2 = '' where quotehdr.sessionid = ? And quotehdr.contno = dba.admin_get_option('unidentified basket contact', ?)", contno, contno, Me.SessionID, Me.OperatingCompany)
        ' Reads the new session back, which also refills the cached login data.
        Return Me.AuthenticateLogin()
    End Function


    Public Sub Logout()
        Dim internals As InternalSession = Me.GetInternalObject()
        internals.Logout(Me.SessionID)
        ClearCachedLoginData()
    End Sub

    Public Function AuthenticateLogin(Optional ByVal requiredAuthLevel As Decimal = 0, Optional ByVal requireCRMUser As Boolean = False) As AuthenticateResult
        Dim result As AuthenticateResult = AuthenticateResult.NotLoggedIn


        result = Me.GetLoginData(requiredAuthLevel, requireCRMUser)
        ' OnHold and ActivationPending sessions are logged out and reported as NotLoggedIn, so
        ' callers never see those two values from here.
        If result = AuthenticateResult.OnHold Or result = AuthenticateResult.ActivationPending Then
            'if we get a onhold response then we have to logout that session
            Logout()
            Return AuthenticateResult.NotLoggedIn
        End If
        Return result
    End Function


    Private Function ConvertPBResponseToAuthenticateResult(ByVal response As Integer) As AuthenticateResult
        ' Maps the back end's numeric codes. Any unknown code is treated as NotLoggedIn.
        Select Case response
            Case 0
                Return AuthenticateResult.NotLoggedIn
            Case 1
                Return AuthenticateResult.Success
            Case 2
                Return AuthenticateResult.OnHold
            Case 3
                Return AuthenticateResult.ActivationPending
            Case 4
                Return AuthenticateResult.ForcePasswordChange
            Case 5
                Return AuthenticateResult.NoAuthority
            Case Else
                Return AuthenticateResult.NotLoggedIn
        End Select
    End Function

    Public Function GetOpenBasket(Optional ByVal contNo As String = Nothing, Optional ByVal createNew As Boolean = False,
                                  Optional ByVal basketType As String = "100", Optional ByVal defaultsource As String = "",
                                  Optional ByVal sourcetext As String = "", Optional ByVal fromcampaign As Boolean = False,
                                  Optional ByVal useShared As Boolean = False) As String

        If contNo Is Nothing Then
            contNo = GetLoggedInContactNo()
        End If
        Dim sharedbaskets = GetSharedBasketsFlag()


        Dim openBasketQuoteNo As String = ""
        Dim internals As InternalSession = Me.GetInternalObject
        openBasketQuoteNo = internals.GetOpenBasket(contNo, Me.OperatingCompany, basketType, useShared, Me.SessionID)
        ' A new basket is created when none is open and either createNew is set or a contact is
        ' known. An anonymous visitor therefore gets one only with createNew, and it is owned by
        ' the unidentified basket contact.
        If String.IsNullOrEmpty(openBasketQuoteNo) And (createNew Or contNo <> "") Then
            'There are no baskets available and the person wants a new one, so lets create one now.
            Dim usecontact As String = contNo
            If contNo = "" Then
                usecontact = internals.GetUnidentifiedBasketContact(Me.OperatingCompany)
            End If
            openBasketQuoteNo = CreateOpenBasket(usecontact, basketType, defaultsource, sourcetext, fromcampaign)
        End If

        Return openBasketQuoteNo
    End Function

    Private Function CreateOpenBasket(contNo As String, ByVal basketType As String, ByVal defaultSource As String, ByVal sourceText As String, ByVal fromCampaign As Boolean) As String
        Using quote As New XmlApi.Quote(Me.App)
            quote.NewRecord()
            quote.SetItem(1, "quotehdr_contno", contNo)
            ' Defaults are calculated once the contact is set, and the fixed values below are set
            ' after them, so those values win.
            quote.CalculateDefaults(1)
            quote.SetItem(1, "quotehdr_temporder", basketType)
            quote.SetItem(1, "quotehdr_createdby", "WWW")
            quote.SetItem(1, "quotehdr_quotetype", "WEB")
            quote.SetItem(1, "quotehdr_sessionid", Me.SessionID)
            quote.SetItem(1, "quotehdr_domaincode", Me.DomainCode)
            quote.SetItem(1, "quotehdr_ipaddress", _xml.GetValue("/cmsXML/requestObject/headerObject/IpAddress"))
            quote.SetItem(1, "quotehdr_websitedomain", _xml.GetValue("/cmsXML/requestObject/headerObject/host"))
            ' The source text goes to the activity column for campaigns and to the "other" column
            ' otherwise. Neither is set without a default source.
            If defaultSource <> "" Then
                quote.SetItem(1, "quotehdr_enquirysource", defaultSource)
                If fromCampaign Then
                    quote.SetItem(1, "quotehdr_enquirysourceactivity", sourceText)
                Else
                    quote.SetItem(1, "quotehdr_enquirysourceother", sourceText)
                End If
            End If
            quote.Save(True)
            Return quote.GetItem(1, "quotehdr_quoteno")
        End Using
    End Function

    Public Function ValidatePassword(ByVal password As String) As Boolean
        Dim internals As InternalSession = Me.GetInternalObject()
        Me.App.VerifyMinimumVersion("651004000")
        ' Only a result above 0 counts as a match. AlterPassword instead treats any result of 0 or
        ' more as success.
        Return internals.VerifyPassword(Me.GetLoggedInContactNo(), password) > 0
    End Function


    Public Function AlterPassword(ByVal contNo As Integer, ByVal password As String) As Boolean
        Me.App.VerifyMinimumVersion("651004000")
        Dim internals As InternalSession = Me.GetInternalObject()
        Return internals.AlterPassword(contNo, password) >= 0
    End Function

    Public Function AlterPassword(ByVal password As String) As Boolean
        Return AlterPassword(Me.GetLoggedInContactNo(), password)
    End Function

    Public Function LoginWithToken(ByVal token As String, Optional ByVal timeout As Long = 0, Optional ByVal restrictToOpco As Boolean = True) As AuthenticateResult

        Me.App.VerifyMinimumVersion("651004000")

        Dim response As AuthenticateResult
        response = Me.AuthenticateLogin()
        If response <> AuthenticateResult.NotLoggedIn Then Return response

        ' The token's last "_" segment must be a 14-digit yyyyMMddHHmmss stamp read in the
        ' invariant culture. A stamp that will not parse throws, while one older than 30 minutes
        ' returns StaleToken.
        Dim stamp As String = token.Split("_").LastOrDefault()
        Dim issued As Date
        If (Date.TryParseExact(stamp, "yyyyMMddHHmmss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, issued) = True) Then
            If (Now - issued).TotalMinutes > 30 Then Return AuthenticateResult.StaleToken
        Else
            Throw New Exception("Invalid Token (could not parse timeout)")
        End If

        If timeout = 0 Then timeout = 12 * 60 * 60

        Dim opco As String
        If restrictToOpco Then
            opco = Me.OperatingCompany
        Else
            opco = ""
        End If

        Dim internals As InternalSession = Me.GetInternalObject()
        ' Email and password are empty, so the back end authenticates by the token alone.
        response = ConvertPBResponseToAuthenticateResult(internals.Login("", "", timeout, opco, Me.SessionID, token))
        ClearCachedLoginData()
        Return response
    End Function

    Public Function GetImpersonator() As String
        Me.App.VerifyMinimumVersion("651004000")
        If _impersonator Is Nothing Then
            GetLoginData()
            Return _impersonator
        End If
        Return _impersonator
    End Function


    Public Function CanUseImpersonate() As Boolean
        Me.App.VerifyMinimumVersion("651004000")
        Dim internals As InternalSession = Me.GetInternalObject()
        'note this function is the only functionality that should be allowed if we are sitting in an impersonation session
        If GetImpersonator() <> "" Then Return True
        If HasImpersonateLicense() Then Return True
        Return False
    End Function

    Public Function SetImpersonate(ByVal targetContNo As String) As Boolean
        Me.App.VerifyMinimumVersion("651004000")
        Dim internals As InternalSession = Me.GetInternalObject()
        If Not CanUseImpersonate() Then Throw New Exception("The current user cannot impersonate")
        ' While impersonating, only an empty target is accepted, which ends the impersonation.
        If GetImpersonator() <> "" AndAlso targetContNo <> "" Then
            Throw New Exception("You cannot impersonate someone while already impersonating, please unimpersonate first")
        End If
        ' The cache is cleared before switching, so later getters read the identity the back end
        ' now holds.
        ClearCachedLoginData()

        ' An empty target is sent as 0. Any other target must be numeric, or CInt throws.
        If targetContNo = "" Then targetContNo = "0"

        Return internals.SetImpersonate(Me.SessionID, CInt(targetContNo)) >= 0
    End Function

    Public Function GetAccessZones() As List(Of Integer)
        '1 = logged in contact (websites)
        '2 = logged in crm user 
        If _accesszones Is Nothing Then
            Dim contno As String = GetLoggedInContactNo()
            Dim usercode As String = GetCrmUserCode()
            _accesszones = New List(Of Integer)
            If contno <> "" Then _accesszones.Add(1)
            If usercode <> "" Then _accesszones.Add(2)
        End If
        Return _accesszones
    End Function


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Disposes the App even when it was passed in by the caller, so a shared App is no
                ' longer usable after this.
                If Me.App IsNot Nothing Then
                    Me.App.Dispose()
                    Me.App = Nothing
                End If
                If _internalSession IsNot Nothing Then
                    _internalSession.Dispose()
                    _internalSession = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
