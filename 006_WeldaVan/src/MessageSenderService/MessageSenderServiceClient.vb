' Client-side WCF proxy for a remote service that processes queued messages and cleans them up.
' The constructors pick the endpoint from configuration, from configuration with an override
' address, or from a binding and address given in code. Every operation forwards its arguments
' unchanged to the ClientBase channel for IMessageSenderService, either blocking or returning the
' channel's Task.
Option Strict On
Option Explicit On


Namespace MessageSenderService
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class MessageSenderServiceClient
        Inherits System.ServiceModel.ClientBase(Of WeldaVan.MessageSenderService.IMessageSenderService)
        Implements WeldaVan.MessageSenderService.IMessageSenderService
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Passes profileId and priority as strings exactly as given, and the service side
        ''' interprets them.
        ''' </summary>
        Public Sub ProcessMessages(ByVal profileId As String, ByVal priority As String) Implements WeldaVan.MessageSenderService.IMessageSenderService.ProcessMessages
            MyBase.Channel.ProcessMessages(profileId, priority)
        End Sub
        
        ''' <summary>
        ''' Returns the channel's Task directly, so failures surface when the caller awaits it.
        ''' </summary>
        Public Function ProcessMessagesAsync(ByVal profileId As String, ByVal priority As String) As System.Threading.Tasks.Task Implements WeldaVan.MessageSenderService.IMessageSenderService.ProcessMessagesAsync
            Return MyBase.Channel.ProcessMessagesAsync(profileId, priority)
        End Function
        
        ''' <summary>
        ''' Takes no arguments, so its scope is decided entirely by the remote service.
        ''' </summary>
        Public Sub CleanupMessages() Implements WeldaVan.MessageSenderService.IMessageSenderService.CleanupMessages
            MyBase.Channel.CleanupMessages
        End Sub
        
        ''' <summary>
        ''' Asynchronous form of CleanupMessages that returns the pending Task without waiting on
        ''' it.
        ''' </summary>
        Public Function CleanupMessagesAsync() As System.Threading.Tasks.Task Implements WeldaVan.MessageSenderService.IMessageSenderService.CleanupMessagesAsync
            Return MyBase.Channel.CleanupMessagesAsync
        End Function
    End Class
End Namespace
