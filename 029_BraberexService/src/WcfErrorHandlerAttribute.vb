' Applied to a service class, this behaviour acts in ApplyDispatchBehavior, which WCF calls once
' the host has built its channel dispatchers. It creates one instance of the given type and adds
' it to each dispatcher's error handlers. The type needs a public parameterless constructor and
' must implement IErrorHandler; otherwise the creation or the cast throws while the host opens.
Imports System.Collections.ObjectModel
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher

''' <summary>
''' Service behaviour that adds an error handler of the given type (an IErrorHandler) to every
''' channel dispatcher of the service class it decorates.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class WcfErrorHandlerAttribute
    Inherits Attribute
    Implements IServiceBehavior

    Private ReadOnly _errorHandlerType As Type

    Public Sub New(errorHandlerType As Type)
        _errorHandlerType = errorHandlerType
    End Sub

    Public Sub AddBindingParameters(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase, endpoints As Collection(Of ServiceEndpoint), bindingParameters As BindingParameterCollection) Implements IServiceBehavior.AddBindingParameters
    End Sub

    Public Sub ApplyDispatchBehavior(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase) Implements IServiceBehavior.ApplyDispatchBehavior
        ' A single handler instance is shared by every dispatcher, so it must cope with errors
        ' arriving from several endpoints at once.
        Dim handler = CType(Activator.CreateInstance(_errorHandlerType), IErrorHandler)
        For Each dispatcher As ChannelDispatcher In serviceHostBase.ChannelDispatchers
            dispatcher.ErrorHandlers.Add(handler)
        Next
    End Sub

    Public Sub Validate(serviceDescription As ServiceDescription, serviceHostBase As ServiceHostBase) Implements IServiceBehavior.Validate
    End Sub
End Class
