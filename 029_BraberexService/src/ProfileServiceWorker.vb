' Runs a periodic service task that hosts one shared ProfileHandler as a WCF service and refreshes
' its profile data every six hours. TaskSetup subscribes to network address changes, builds and
' opens the host, then loads profiles once. PerformTask reloads profiles and fetches insider
' features on each interval. TaskCleanup closes the host and drops the subscription. Because the
' handler object is created once in the constructor, the host, the network event and the periodic
' task all act on the same instance and its state.
Imports System.Net.NetworkInformation
Imports System.ServiceModel
Imports System.ServiceModel.Configuration
Imports System.ServiceModel.Description
Imports BraberexService.Profiles


Public Class ProfileServiceWorker
    Inherits ServiceWorker

    Private _profileHandler As ProfileHandler
    Private _host As ServiceHost

    Public ReadOnly Property ProfileHandler As ProfileHandler
        Get
            Return _profileHandler
        End Get
    End Property

    Public Sub New()
        Interval = TimeSpan.FromHours(6)
        _profileHandler = New ProfileHandler
    End Sub

    Protected Overrides Sub TaskSetup()
        MyBase.TaskSetup()

        AddHandler NetworkChange.NetworkAddressChanged, AddressOf NetworkAddressChanged

        ' Outside the live environment an extra HTTP endpoint with metadata GET enabled is exposed
        ' under a localhost base address. In live the host gets no base address, so only the
        ' endpoint added below is served.
        If Not WeldaVan.App.SharedInstance.GetInstallation.IsLiveEnvironment Then
            Dim baseAddress As New Uri("http://localhost/braberexClientService/")
            ' Passing an instance rather than a type makes the host serve this one handler object
            ' to every call. WCF accepts this only when the service is marked single-instance.
            _host = New ServiceHost(_profileHandler, New Uri() {baseAddress})

            _host.AddServiceEndpoint(GetType(IProfileHandler), New NetHttpBinding, "PS365ProfileHandler_http")
            Dim smb As New ServiceMetadataBehavior
            smb.HttpGetEnabled = True
            _host.Description.Behaviors.Add(smb)
        Else
            _host = New ServiceHost(_profileHandler, New Uri() {})
        End If

        ' The one address and binding of IProfileHandler that every client uses (006 Database.Utility).
        _host.AddServiceEndpoint(GetType(IProfileHandler), WeldaVan.Database.Utility.CreateProfileHandlerBinding(), WeldaVan.Database.Utility.ProfileHandlerAddress)
        ' ServiceHost adds a ServiceDebugBehavior by default, so First finds one. Clients then
        ' receive exception details in faults.
        _host.Description.Behaviors.OfType(Of ServiceDebugBehavior).First.IncludeExceptionDetailInFaults = True
        ' .NET Framework's default throttles (Mono's allow only 10 sessions, and each client keeps its session open).
        _host.Description.Behaviors.Add(New ServiceThrottlingBehavior With {.MaxConcurrentCalls = 16 * Environment.ProcessorCount,
                                                                             .MaxConcurrentSessions = 100 * Environment.ProcessorCount,
                                                                             .MaxConcurrentInstances = 116 * Environment.ProcessorCount})
        ' Open must come after all endpoints and behaviors are added, because the description
        ' cannot change once the host is open. With 4 processors the throttles above allow 64
        ' calls, 400 sessions and 464 instances.
        _host.Open()

        ' Loads profiles at startup so clients do not wait a full six-hour interval for the first
        ' load.
        _profileHandler.ReloadProfilesFromWeb()
    End Sub

    Protected Overrides Sub TaskCleanup()
        ' The host is closed before the base cleanup runs, which leaves the worker's shared state
        ' available while open calls finish.
        _host.Close()
        RemoveHandler NetworkChange.NetworkAddressChanged, AddressOf NetworkAddressChanged

        MyBase.TaskCleanup()
    End Sub

    Private Sub NetworkAddressChanged(sender As Object, e As EventArgs)
        _profileHandler.NetworkAddressChanged()
    End Sub

    Protected Overrides Sub PerformTask()
        _profileHandler.ReloadProfilesFromWeb()
        _profileHandler.GetInsiderFeatures()
    End Sub


End Class
