' Tests the login splash through SplashDriver, which runs ShowSplash on a thread of its own and
' reaches the splash's private members by reflection. Each test builds a driver, reads or calls
' the splash only through OnUi or BeginInvoke, and calls Close in a Finally so the splash's
' message loop has ended before the next test starts. Cached logins come from WriteCache, which
' encrypts a serialised ClientInfo to a temporary file and puts that file's path in the shared
' LoginProvider.Settings. The profile-list test sets the authenticated contact and the browser's
' loaded flag directly, so the splash behaves as it does after an answered sign-in page.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports WeldaVan.STS

''' <summary>
''' The splash: status text, the cached login and its expiry check, the profile and database list with
''' ping states (reached behind the login, as after an accepted sign-in), and logout.
''' </summary>
<Collection("profile service")>
Public Class SplashTests
    Private ReadOnly _fx As ServiceFixture

    ''' <summary>
    ''' LoginProvider.Settings is shared, static state, so each test instance blanks the database
    ''' choice and the cache path; otherwise a test would see the cache file an earlier test wrote.
    ''' </summary>
    Public Sub New(fx As ServiceFixture)
        _fx = fx
        LoginProvider.Settings("ClientDbSelection") = ""
        LoginProvider.Settings("ClientCachePath") = ""
    End Sub

    ''' <summary>The contact of company 1 with profile 1, as the sign-in page hands it over.</summary>
    Private Shared Function Contact(expiry As Date) As ClientInfo
        ' ExpiryEpoch is the number of seconds from 1970-01-01 UTC to the expiry. For example, an
        ' expiry one day in the past gives a value 86400 below the one for the current moment.
        Return New ClientInfo With {.Compno = 1, .Contno = 1, .Name = "Test Contact",
            .ExpiryEpoch = (expiry - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds,
            .Licences = New ClientLicenceInfo With {.CRMUser = True},
            .Database = New ClientDatabaseInfo With {.DataProfile = 1, .DataProfileDesc = "Test Profile", .UserId = "dba", .Password = "sql"}}
    End Function

    ''' <summary>Writes the client cache as the splash writes it after a sign-in (DPAPI, current user).</summary>
    Private Shared Function WriteCache(info As ClientInfo) As String
        Dim xml As New StringWriter
        Call New XmlSerializer(GetType(ClientInfo)).Serialize(xml, info)
        ' A fresh GUID name gives every test its own cache file, which that test deletes in its
        ' Finally.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".client")
        ' The XML is stored as UTF-16 bytes, protected with DPAPI for the current user and no
        ' extra entropy. This matches the form the summary above gives for the splash's own cache.
        File.WriteAllBytes(path, ProtectedData.Protect(Encoding.Unicode.GetBytes(xml.ToString()), Nothing, DataProtectionScope.CurrentUser))
        LoginProvider.Settings("ClientCachePath") = path
        Return path
    End Function

    Private Shared Function StatusText(driver As SplashDriver) As String
        ' lblInfo belongs to the splash's UI thread, so its Text is read inside OnUi and not from
        ' the test thread.
        Return driver.OnUi(Function() CType(SplashDriver.Member(driver.Splash, "lblInfo"), Control).Text)
    End Function

    <Fact>
    Public Sub ShowSplash_ShowsTheStatusTextTheCallerSets()
        Dim driver As New SplashDriver()
        Try
            driver.Provider.SetSplashStatus("Logging Into API")
            ' SetSplashStatus is called from the test thread. The pause gives the UI thread time
            ' to show the new text before it is read.
            Thread.Sleep(300)
            Assert.Equal("Logging Into API", StatusText(driver))
        Finally
            driver.Close()
        End Try
        ' Close has joined the UI thread, so by this point the provider should report the splash
        ' as closed.
        Assert.True(driver.Provider.IsSplashClosed())
    End Sub

    <Fact>
    Public Sub CachedLogin_AnExpiredClientInfoIsRefused()
        Dim path = WriteCache(Contact(Date.UtcNow.AddDays(-1)))
        Dim driver As New SplashDriver()
        Try
            ' The same expired cache passes when the argument is False and is refused when it is
            ' True. This pins the expiry check to that argument.
            Assert.NotNull(driver.OnUi(Function() SplashDriver.Invoke(driver.Splash, "LoadCachedData", False)))
            Assert.Null(driver.OnUi(Function() SplashDriver.Invoke(driver.Splash, "LoadCachedData", True)))
            ' Refused, the splash goes on to the web sign-in instead of loading the cached contact's profiles.
            Thread.Sleep(3000)
            ' Three seconds after the refusal, no ClientInfo is set and the status never reached
            ' "Loading profiles...". This shows that the expired contact's profiles were not
            ' loaded.
            Assert.Null(driver.OnUi(Function() SplashDriver.Member(driver.Splash, "ClientInfo")))
            Assert.NotEqual("Loading profiles...", StatusText(driver))

            ' Working offline, the refusal is told with the code's message box.
            SplashDriver.SetField(driver.Splash, "_workingOffline", True)
            ' BeginInvoke is used here, not OnUi, because the refusal's message box is modal. A
            ' blocking Invoke would not return until the box closed, and only this thread closes
            ' it, through CloseMessageBox.
            driver.Splash.BeginInvoke(Sub() SplashDriver.Invoke(driver.Splash, "LoadCachedData", True))
            Assert.Equal("Your license has expired", SplashDriver.CloseMessageBox())
        Finally
            driver.Close()
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub SignInPageThatNeverLoads_TimesOutToThePageError()
        Dim driver As New SplashDriver()
        Try
            ' Mono's WebBrowser has no engine, so the sign-in page never answers.
            Assert.Equal("Contacting authentication server...", StatusText(driver))
            ' The status is polled every half second for up to 20 seconds, until it moves past the
            ' initial text.
            Dim until = Date.Now.AddSeconds(20)
            While StatusText(driver) = "Contacting authentication server..." AndAlso Date.Now < until
                Thread.Sleep(500)
            End While
            ' Either message passes, so the test does not depend on which error the splash reports
            ' after the page fails.
            Assert.Contains(StatusText(driver), {"Error loading page - 408 Request Timeout", "An internet connection is required in order to log in"})
        Finally
            driver.Close()
        End Try
    End Sub

    <Fact>
    Public Sub GetProfiles_ListsTheDatabasesWithTheirPingState()
        Dim driver As New SplashDriver()
        Try
            ' Both fields are set on the UI thread before GetProfiles runs there, so GetProfiles
            ' finds a signed-in contact and a loaded page.
            driver.OnUi(Function()
                            SplashDriver.SetField(driver.Splash, "_authenticatedContact", Contact(Date.UtcNow.AddDays(30)))
                            ' As after an answered sign-in page.
                            SplashDriver.SetField(SplashDriver.Member(driver.Splash, "loginBrowser"), "_loginPageLoaded", True)
                            Return SplashDriver.Invoke(driver.Splash, "GetProfiles")
                        End Function)

            Dim items As List(Of Control) = Nothing
            Dim until = Date.Now.AddSeconds(30)
            Do
                Thread.Sleep(500)
                ' Descendants walks the whole control tree because the list items can sit inside
                ' nested containers. The list is rebuilt on every poll, so newly added items are
                ' counted.
                items = driver.OnUi(Function() SplashDriver.Descendants(driver.Splash).Where(Function(c) c.GetType().Name = "DatabaseListItem").ToList())
                If items.Count = 2 AndAlso items.All(Function(i) CInt(SplashDriver.Member(i, "State")) <> 4) Then Exit Do ' 4 = Loading
            Loop While Date.Now < until

            ' The status text is the failure message, so if the poll times out the report shows
            ' where the splash stopped.
            Assert.True(items.Count = 2, StatusText(driver))
            ' Each item becomes "publisher=state", sorted so that the order of the list does not
            ' matter. For example, two items give "consolidated=OK remote=OK".
            Dim states = items.Select(Function(i) CStr(SplashDriver.Member(SplashDriver.Member(i, "Database"), "Publisher")) & "=" & SplashDriver.Member(i, "State").ToString()).OrderBy(Function(x) x)
            Assert.Equal("consolidated=OK remote=OK", String.Join(" ", states))
            Assert.Equal("Please select a database", StatusText(driver))
        Finally
            driver.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Logout_DeletesTheCachedClientInfo()
        Dim path = WriteCache(Contact(Date.UtcNow.AddDays(30)))
        Dim driver As New SplashDriver()
        Try
            ' Logout then waits for the sign-in page, which Mono's WebBrowser (no engine) never loads.
            Dim t As New Thread(Sub() driver.Provider.Logout(False)) With {.IsBackground = True}
            t.Start()
            Dim until = Date.Now.AddSeconds(10)
            ' The cache file is polled every 100 ms for up to 10 seconds.
            While File.Exists(path) AndAlso Date.Now < until
                Thread.Sleep(100)
            End While
            Assert.False(File.Exists(path))
            ' Logout also blanks the cache path setting, so the next login does not look for the
            ' deleted file.
            Assert.Equal("", LoginProvider.Settings("ClientCachePath"))
        Finally
            driver.Close()
        End Try
    End Sub
End Class
