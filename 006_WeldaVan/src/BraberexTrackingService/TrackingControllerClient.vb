' Client-side proxy that sends activity-tracking events to a remote tracking service over WCF. The
' constructors only choose where the endpoint comes from: application configuration, configuration
' plus an override address, or a binding and address given in code. Each operation passes its
' arguments unchanged, in the same order, to the channel that ClientBase creates for the
' ITrackingController contract. The synchronous methods block until the call completes. The Async
' methods hand back the channel's Task without awaiting it.
Option Strict On
Option Explicit On


Namespace BraberexTrackingService
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these pass-through members, so breakpoints
    ''' inside them are skipped when stepping.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class TrackingControllerClient
        Inherits System.ServiceModel.ClientBase(Of WeldaVan.BraberexTrackingService.ITrackingController)
        Implements WeldaVan.BraberexTrackingService.ITrackingController
        
        ''' <summary>
        ''' Takes the endpoint for the ITrackingController contract from the application
        ''' configuration file.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects the endpoint element whose name attribute matches endpointConfigurationName.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Uses the named configuration for binding and behaviours but sends calls to remoteAddress
        ''' instead of the configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Needs no configuration file, because the binding and address are supplied entirely in
        ''' code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Blocks until the service call finishes, and faults or communication errors are thrown
        ''' here to the caller.
        ''' </summary>
        Public Sub TrackActivity(ByVal eventName As String, ByVal contNo As String, ByVal profileId As String, ByVal fullName As String, ByVal email As String, ByVal newSession As Boolean, ByVal metadata As String) Implements WeldaVan.BraberexTrackingService.ITrackingController.TrackActivity
            MyBase.Channel.TrackActivity(eventName, contNo, profileId, fullName, email, newSession, metadata)
        End Sub
        
        ''' <summary>
        ''' Errors from the remote call appear only when the returned Task is awaited or inspected,
        ''' not at this call.
        ''' </summary>
        Public Function TrackActivityAsync(ByVal eventName As String, ByVal contNo As String, ByVal profileId As String, ByVal fullName As String, ByVal email As String, ByVal newSession As Boolean, ByVal metadata As String) As System.Threading.Tasks.Task Implements WeldaVan.BraberexTrackingService.ITrackingController.TrackActivityAsync
            Return MyBase.Channel.TrackActivityAsync(eventName, contNo, profileId, fullName, email, newSession, metadata)
        End Function
        
        ''' <summary>
        ''' Same as TrackActivity with compNo added as the third argument, and the argument order
        ''' here must match the contract's parameter order.
        ''' </summary>
        Public Sub TrackActivityByCompany(ByVal eventName As String, ByVal contNo As String, ByVal compNo As String, ByVal profileId As String, ByVal fullName As String, ByVal email As String, ByVal newSession As Boolean, ByVal metadata As String) Implements WeldaVan.BraberexTrackingService.ITrackingController.TrackActivityByCompany
            MyBase.Channel.TrackActivityByCompany(eventName, contNo, compNo, profileId, fullName, email, newSession, metadata)
        End Sub
        
        Public Function TrackActivityByCompanyAsync(ByVal eventName As String, ByVal contNo As String, ByVal compNo As String, ByVal profileId As String, ByVal fullName As String, ByVal email As String, ByVal newSession As Boolean, ByVal metadata As String) As System.Threading.Tasks.Task Implements WeldaVan.BraberexTrackingService.ITrackingController.TrackActivityByCompanyAsync
            Return MyBase.Channel.TrackActivityByCompanyAsync(eventName, contNo, compNo, profileId, fullName, email, newSession, metadata)
        End Function
    End Class
End Namespace
