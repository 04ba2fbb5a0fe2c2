' Tests App.Initialise on profile 2, which gets an empty connection string from the test profile
' service because only profile 1 has one. Each test first writes a cached API version to the
' registry key for profile 2, which decides which answer Initialise gives. Dispose removes that
' value. Other tests cover the login of the shared session, the role check from the thread's
' claims principal, and how Utilities turns initialise codes into InitialisationException.
Imports WeldaVan.ErrorHandler
Imports Xunit

''' <summary>
''' Logging in to the API: App.Initialise loads the version-specific API (026) of the profile's
''' database and answers with an InitialiseResponses code. Profile 2 is one the profile service
''' knows no connection string for; its API version comes from the per-user cache.
''' </summary>
Public Class LoginTests
    Implements IDisposable

    ''' <summary>
    ''' Per-user registry key whose "Cache Api Version" value tells Initialise which API version to
    ''' load for profile 2.
    ''' </summary>
    Private Const PROFILE_KEY As String = "HKEY_CURRENT_USER\Software\WeldaVan\Profiles\2"

    Public Sub New()
        ProfileService.EnsureStarted()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\WeldaVan\Profiles\2", True)
            ' The ?. skips a missing key, and passing False to DeleteValue tolerates a missing
            ' value, so Dispose works after any test.
            key?.DeleteValue("Cache Api Version", False)
        End Using
    End Sub

    Private Shared Function NewApp() As App
        Dim app As New App(False)
        ' Profile "2" is passed here; the test profile service answers "" for any profile but 1.
        app.SetCredentials("app", "dev", "2", "dba", "sql")
        Return app
    End Function

    <Fact>
    Public Sub Initialise_WithABlankConnectionString_AnswersConnectionStringBlank()
        ' A cached version whose API loads lets Initialise get as far as the blank connection
        ' string.
        Microsoft.Win32.Registry.SetValue(PROFILE_KEY, "Cache Api Version", "702000000")
        Using app As App = NewApp()
            Assert.Equal(CInt(Enumerations.InitialiseResponses.ConnectionStringBlank), app.Initialise())
            Assert.False(app.IsConnected())
        End Using
    End Sub

    <Fact>
    Public Sub Initialise_WithoutTheVersionSpecificApi_AnswersMissingVersionSpecific()
        ' A cached version for which no version-specific API loads stops Initialise with
        ' MissingVersionSpecific and keeps the exception.
        Microsoft.Win32.Registry.SetValue(PROFILE_KEY, "Cache Api Version", "999999999")
        Using app As App = NewApp()
            Assert.Equal(CInt(Enumerations.InitialiseResponses.MissingVersionSpecific), app.Initialise())
            Assert.NotNull(app.GetLastException())

            ' Utilities.InitialiseApp turns the same failing code into an InitialisationException
            ' that carries the code and a readable message.
            Dim ex = Assert.Throws(Of InitialisationException)(Sub() Utilities.InitialiseApp(app))
            Assert.Equal(CInt(Enumerations.InitialiseResponses.MissingVersionSpecific), ex.Code)
            Assert.StartsWith("The version-specific API for this database could not be loaded.", ex.Message)
        End Using
    End Sub

    <Fact>
    Public Sub Initialise_AfterTheLogin_AnswersAlreadyConnectedAndChecksVersions()
        Dim app As App = XmlApiSession.Initialised()
        Assert.True(app.IsConnected())
        Assert.Equal(CInt(Enumerations.InitialiseResponses.AlreadyConnected), app.Initialise())

        Assert.Equal("702000000", app.GetVersionFromApp())
        ' 699417000 is below the loaded 702000000, so no exception; 800000000 is above it, and
        ' both versions appear in the message in dotted form.
        app.VerifyMinimumVersion("699417000")
        Dim ex = Assert.Throws(Of NotSupportedInVersionException)(Sub() app.VerifyMinimumVersion("800000000"))
        Assert.Contains("The initialised API version is 7.2.0.0 but requires 8.0.0.0.", ex.Message)
    End Sub

    <Fact>
    Public Sub HasRole_ReadsTheRoleClaimsOfTheSignedInUser()
        ' The role name is the last part of the claim type, and the claim only needs to be present
        ' on the principal.
        Dim identity As New Security.Claims.ClaimsIdentity({New Security.Claims.Claim("https://login.claims.example/claimtypes/roles/crm_user", "true")}, "test")
        ' The thread principal is replaced for HasRole and restored in Finally so other tests on
        ' this thread are not affected.
        Dim previous = Threading.Thread.CurrentPrincipal
        Threading.Thread.CurrentPrincipal = New Security.Claims.ClaimsPrincipal(identity)
        Try
            Using app As New App(False)
                Assert.True(app.HasRole("crm_user"))
                Assert.False(app.HasRole("support_admin"))
            End Using
        Finally
            Threading.Thread.CurrentPrincipal = previous
        End Try
    End Sub

    <Fact>
    Public Sub HandleAppInitialiseReturn_LetsSuccessAndAlreadyConnectedPass()
        Utilities.HandleAppInitialiseReturn(Enumerations.InitialiseResponses.Success)
        Utilities.HandleAppInitialiseReturn(Enumerations.InitialiseResponses.AlreadyConnected)
        ' Any other code is thrown as an InitialisationException whose Code is that value.
        Assert.Equal(-9980, Assert.Throws(Of InitialisationException)(Sub() Utilities.HandleAppInitialiseReturn(-9980)).Code)
    End Sub
End Class
