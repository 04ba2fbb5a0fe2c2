' Tests LoginProvider's saved-login paths, the default-profile registry value and the reconnect on
' a lost connection. Most tests store a login under AppName, then disconnect the shared App, so
' each login call must connect afresh. AppId and DeveloperId come from ApiLogin, which registers
' the test add-in before giving its encrypted ids. The tests run in the "profile service"
' collection with a ServiceFixture injected.
Imports Microsoft.Win32

''' <summary>
''' The logins that need no browser: saved logins (StoreLogin, TryInitialiseWithSavedInfo, SilentLogin), the
''' default profile and the reconnect path. The shared App logs in through 029's connection string to the
''' stand-in database.
''' </summary>
<Collection("profile service")>
Public Class LoginTests
    Private Const AppName As String = "WeldaVan Login Tests"
    Private ReadOnly _fx As ServiceFixture

    Public Sub New(fx As ServiceFixture)
        _fx = fx
    End Sub

    Private Shared Sub Disconnect()
        ' Disconnects only when connected, so calling it on a disconnected App does nothing.
        If App.SharedInstance.IsConnected() Then App.SharedInstance.DisconnectXMLAPI()
    End Sub

    <Fact>
    Public Sub SavedLogin_InitialisesTheAppThroughTheProfileService()
        Dim provider As New LoginProvider()
        provider.StoreLogin(AppName, "dba", "sql", 1, "consolidated", "Test Profile", "Consolidated")
        Disconnect()

        ' The failure message carries the App's last exception, showing why the login failed.
        Assert.True(provider.TryInitialiseWithSavedInfo(AppId(), DeveloperId(), AppName, "1", "consolidated"), CStr(App.SharedInstance.GetLastException()?.ToString()))
        Assert.True(App.SharedInstance.IsConnected())
        Disconnect()
        ' The App is disconnected again, so SilentLogin has to connect from the stored login
        ' itself.
        Assert.Equal(LoginProvider.LoginResult.OK, provider.SilentLogin(AppId(), DeveloperId(), "1", "consolidated", AppName))
    End Sub

    <Fact>
    Public Sub SilentLogin_AsASingleInstanceBeforeAnySplashLogsIn()
        Dim provider As New LoginProvider()
        provider.StoreLogin(AppName, "dba", "sql", 1, "consolidated", "Test Profile", "Consolidated")
        Disconnect()

        Assert.Equal(LoginProvider.LoginResult.OK, provider.SilentLogin(AppId(), DeveloperId(), "1", "consolidated", AppName, True))
    End Sub

    <Fact>
    Public Sub SavedLogin_WithoutAStoredLoginThrows()
        ' "never-stored" has no saved login, and TryInitialiseWithSavedInfo answers with
        ' ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Function() New LoginProvider().TryInitialiseWithSavedInfo(AppId(), DeveloperId(), AppName, "1", "never-stored"))
    End Sub

    <Fact>
    Public Sub ClearDefaultProfile_BlanksTheApplicationsDefault()
        ' The registry key's default value "1" makes HasDefaultProfile true; ClearDefaultProfile
        ' returns 1 and blanks it. Writing under HKEY_LOCAL_MACHINE needs rights to that hive.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\WeldaVan\Service Logins\" & AppName, "", "1")
        Assert.True(LoginProvider.HasDefaultProfile(AppName))

        Assert.Equal(1, New LoginProvider().ClearDefaultProfile(AppName))
        Assert.False(LoginProvider.HasDefaultProfile(AppName))
    End Sub

    <Fact>
    Public Sub Disconnected_ReconnectsTheAppAndAsksForARetry()
        Dim provider As New LoginProvider()
        provider.StoreLogin(AppName, "dba", "sql", 1, "consolidated", "Test Profile", "Consolidated")
        ' OrElse accepts an App that is already connected, since only a connection is needed
        ' before the disconnect.
        Assert.True(provider.TryInitialiseWithSavedInfo(AppId(), DeveloperId(), AppName, "1", "consolidated") OrElse App.SharedInstance.IsConnected())
        Disconnect()

        ' The connection manager raises Disconnected when the database connection is lost.
        Dim e As New WeldaVan.Database.DisconnectedEventArgs()
        ' OnDisconnected is called directly with a fresh args object, as the event would call it.
        SplashDriver.Invoke(App.SharedInstance, "OnDisconnected", e)

        ' The handler sets Retry and reconnects the App, which both asserts require.
        Assert.True(e.Retry)
        Assert.True(App.SharedInstance.IsConnected())
    End Sub
End Class
