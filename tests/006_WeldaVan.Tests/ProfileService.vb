Imports System.ServiceModel
Imports WeldaVan.BraberexClientService

''' <summary>
''' Plays the profile service (029) for the tests: hands out the connection string of the CRM
''' database (DSN WeldaVanCRM) on the address and binding that 006's clients use.
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
Public Class ProfileService
    Implements IProfileHandler

    Public Const ConnectionString As String = "DSN=WeldaVanCRM;UID=dba;PWD=sql"
    Private Shared _host As ServiceHost
    Private Shared ReadOnly _lock As New Object

    ''' <summary>Starts the service once for the test run.</summary>
    Public Shared Sub EnsureStarted()
        SyncLock _lock
            If _host IsNot Nothing Then Return
            ' Another test process of the run may hold the address: wait up to 20 s for it, then
            ' leave the answers to that process's profile service (it serves the same database).
            For attempt As Integer = 1 To 20
                _host = New ServiceHost(New ProfileService())
                _host.AddServiceEndpoint(GetType(IProfileHandler), WeldaVan.Database.Utility.CreateProfileHandlerBinding(), WeldaVan.Database.Utility.ProfileHandlerAddress)
                ' Each App's client keeps its session open until it is collected, and Mono's WCF accepts no more
                ' than 10 open sessions by default: beyond that a test's login would wait for ever.
                _host.Description.Behaviors.Add(New Description.ServiceThrottlingBehavior With {.MaxConcurrentSessions = Integer.MaxValue, .MaxConcurrentCalls = Integer.MaxValue})
                Try
                    _host.Open()
                    AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() _host.Abort()
                    Exit For
                Catch ex As Exception
                    _host.Abort()
                    Threading.Thread.Sleep(1000)
                End Try
            Next
        End SyncLock
    End Sub

    Public Function GetConnectionString(profileId As Integer, publisher As String, username As String, password As String, connectionType As String) As String Implements IProfileHandler.GetConnectionString
        If profileId <> 1 Then Return ""
        ' The user's own login is handed on, so the database checks the password.
        Dim cs As String = If(String.IsNullOrEmpty(username), ConnectionString, "DSN=WeldaVanCRM;UID=" & username & ";PWD=" & password)
        If connectionType = "powerbuilder" Then Return "ConnectString='" & cs & "'"
        Return cs
    End Function

    Public Function GetContactProfiles(contno As Integer, cwskey As String, profileid As Integer?) As ProfileConfiguration Implements IProfileHandler.GetContactProfiles
        Throw New NotSupportedException()
    End Function

    Public Sub ReloadProfilesFromWeb() Implements IProfileHandler.ReloadProfilesFromWeb
    End Sub

    Public Sub InitialiseStunnelConfig() Implements IProfileHandler.InitialiseStunnelConfig
    End Sub

    Public Sub UpdateStunnelConfig() Implements IProfileHandler.UpdateStunnelConfig
    End Sub

    Public Function Ping(profile As Integer, database As BraberexClientService.Database, force As Boolean) As PingResult Implements IProfileHandler.Ping
        Throw New NotSupportedException()
    End Function

    Public Sub ClearPingCache() Implements IProfileHandler.ClearPingCache
    End Sub

    Public Sub InstallPlugins() Implements IProfileHandler.InstallPlugins
    End Sub

    Public Function GetInsiderFeatures() As Dictionary(Of String, String) Implements IProfileHandler.GetInsiderFeatures
        Return New Dictionary(Of String, String)
    End Function
End Class
