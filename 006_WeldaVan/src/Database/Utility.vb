#Region "Imports"
Imports System.ServiceModel

Imports WeldaVan.BraberexHostedManagementService
Imports WeldaVan.BraberexClientService
#End Region

Namespace Database
Public Class Utility

    Public Shared Function GetConnectionString(ByVal profileId As Integer, ByVal publisher As String, ByVal userId As String, ByVal password As String, ByVal connectionType As String) As String
        Dim scenario As WeldaVan.Configuration.InstallationScenario = WeldaVan.Configuration.InstallationShared.GetInstallationScenario()
        ' The hosted path makes one call with no retry.
        If scenario = WeldaVan.Configuration.InstallationScenario.BraberexHostedCloud Then
            Dim props As IProfiles = Nothing
            props = CreateHostedManagementService()
            Dim connectionString As String = props.GetConnectionString(CStr(profileId), publisher, True, True, connectionType)
            DirectCast(props, ICommunicationObject).Close()
            Dim IdAndPassword As String
            ' Trim of Nothing returns "", so a missing or blank user id drops the credentials. For
            ' example, user id sa with password x gives "UID=sa;PWD=x;".
            If Not (Trim(userId) = "") Then
                IdAndPassword = "UID=" + userId + ";PWD=" + password + ";"
            Else
                IdAndPassword = ""
            End If
            Return connectionString.Replace("{CREDENTIALS}", IdAndPassword)
        Else
            Dim result As String = Nothing
            ' Up to 10 attempts. The service is started only when its status is Stopped.
            For retry = 1 To 10
                Try
                    Dim profileHandler As IProfileHandler = Nothing
                    profileHandler = CreateProfileClient()
                    result = profileHandler.GetConnectionString(profileId, publisher, userId, password, connectionType)
                    Exit For
                Catch ex As Exception
                    Dim sc As New System.ServiceProcess.ServiceController("Braberex Client Service")
                    Dim status As ServiceProcess.ServiceControllerStatus
                    ' Without a service control manager (Mono) the service cannot be started from here,
                    ' so the failure to reach it stands.
                    Try
                        status = sc.Status
                    Catch
                        System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex).Throw()
                    End Try
                    If status = ServiceProcess.ServiceControllerStatus.Stopped Then
                        sc.Start()
                        Try
                            ' A 30 s start timeout is ignored, and the next attempt shows whether
                            ' the service is reachable.
                            sc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 0, 30))
                        Catch
                            'Silently Ignore
                        End Try
                    End If
                    ' Waits 10 s after the first failure, rising to 100 s after the tenth, 550 s
                    ' in all before the last exception is rethrown.
                    System.Threading.Thread.Sleep(1000 * retry * 10)
                    If retry = 10 Then
                        Throw
                    End If
                End Try
            Next
            Return result
        End If
    End Function

    ''' <summary>
    ''' The factory is returned through ByRef so the caller can close it. The parameterless overload
    ''' discards it.
    ''' </summary>
    Public Shared Function CreateProfileClient(ByRef factory As ChannelFactory(Of IProfileHandler)) As IProfileHandler
        ' Mono's net.tcp listener can miss a connection (its accept queue takes no lock), and its client then waits
        ' for the answer to its preamble for ever: a channel not open within the binding's OpenTimeout is aborted
        ' and a new one connects, three times at most (the caller's retry waits on a service controller, which
        ' Mono has not).
        For attempt As Integer = 1 To 3
            factory = New ChannelFactory(Of IProfileHandler)(CreateProfileHandlerBinding(), New EndpointAddress(ProfileHandlerAddress))
            Dim channel As IProfileHandler = factory.CreateChannel()
            Dim client As IClientChannel = CType(channel, IClientChannel)
            Dim opening As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub() client.Open())
            If Threading.Tasks.Task.WaitAny({opening}, factory.Endpoint.Binding.OpenTimeout) >= 0 Then
                opening.GetAwaiter().GetResult()
                Return channel
            End If
            client.Abort()
            factory.Abort()
        Next
        Throw New TimeoutException("The profile service at " & ProfileHandlerAddress & " did not answer within " & factory.Endpoint.Binding.OpenTimeout.ToString())

    End Function

    ''' <summary>
    ''' The one place that sets the address of the profile service (IProfileHandler) for its host and
    ''' all its clients. Named pipes do not work on Mono, so it is TCP on this machine's loopback.
    ''' </summary>
    Public Const ProfileHandlerAddress As String = "net.tcp://localhost:8733/WeldaVan/ClientProfileHandler"

    ''' <summary>
    ''' The notification service's address (019's Notifications.Client), on the same footing: TCP on loopback with
    ''' the binding of CreateProfileHandlerBinding, instead of the named pipe net.pipe://WeldaVan/Notification.
    ''' </summary>
    Public Const NotificationAddress As String = "net.tcp://localhost:8737/WeldaVan/Notification"

    ''' <summary>
    ''' The binding that goes with ProfileHandlerAddress, unsecured like the named pipe it replaces.
    ''' </summary>
    Public Shared Function CreateProfileHandlerBinding() As Channels.Binding
        Dim binding As New NetTcpBinding(SecurityMode.None)
        binding.MaxReceivedMessageSize = Integer.MaxValue
        Return binding
    End Function

    Public Shared Function CreateProfileClient() As IProfileHandler
        Dim factory As ChannelFactory(Of IProfileHandler) = Nothing
        Return CreateProfileClient(factory)
    End Function


    Friend Shared Function CreateHostedManagementService() As BraberexHostedManagementService.IProfiles
        ' The installation setting ManagementServiceAddress points the client at another host (as 029 does).
        Dim address As String = CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ManagementServiceAddress", ""))
        If String.IsNullOrEmpty(address) Then address = "https://ws." + WeldaVan.Configuration.InstallationShared.Get365Domain() + "/BraberexManagementService.Controller.svc"
        Dim binding As Channels.Binding = If(address.StartsWith("http:", StringComparison.OrdinalIgnoreCase), New BasicHttpBinding(), New BasicHttpsBinding())
        Dim channelFactory As New ChannelFactory(Of BraberexHostedManagementService.IProfiles)(binding, New EndpointAddress(address))
        Dim channel As BraberexHostedManagementService.IProfiles = channelFactory.CreateChannel()
        AddHandler DirectCast(channel, ICommunicationObject).Closed, Sub(sender, e) channelFactory.Abort()
        Return channel
    End Function

End Class
End Namespace
