' Asks the queuing manager web service to process waiting batch requests for a profile and
' priority. CreateMessageSenderService builds a basic-HTTP WCF channel to a host named from the
' installation's domain. QueueMessageSenderRequest makes one call on that channel and closes it on
' success. GetEndpointPrefix maps the same domain to a short environment code.
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports WeldaVan.MessageSenderService

Namespace Configuration
Friend Class QueueHandler

    ''' <summary>
    ''' Triggers the invocation of process waiting batch requests
    ''' </summary>
    ''' <param name="profileid">Profile identifier</param>
    ''' <param name="priority">Request priority</param>
    ''' <remarks>
    ''' Calls the Queuing Manager Web Service
    ''' </remarks>
    Public Overloads Shared Sub QueueMessageSenderRequest(profileid As String, priority As String)

        'Call web service to process the next batch request for this profileId and priority
        Dim service As IMessageSenderService = CreateMessageSenderService()
        Dim communicationObject As ICommunicationObject = DirectCast(service, ICommunicationObject)
        Try
            service.ProcessMessages(profileid, priority)
            communicationObject.Close()
        Catch
            ' A failed call may leave the channel faulted, so it is aborted rather than closed,
            ' and the bare Throw rethrows the original exception.
            communicationObject.Abort()
            Throw
        End Try

    End Sub

    Friend Overloads Shared Function GetEndpointPrefix() As String

        Dim domain As String = InstallationShared.Get365Domain()
        Dim endpointPrefix As String = Nothing
        ' Only exact matches count: "crm-qa.example" gives "qa", and any other domain falls
        ' through to "li".
        If domain = "crm-dev.example" Then
            endpointPrefix = "dv"
        ElseIf domain = "crm-qa.example" Then
            endpointPrefix = "qa"
        Else
            endpointPrefix = "li"
        End If
        Return endpointPrefix

    End Function

    Friend Overloads Shared Function CreateMessageSenderService() As IMessageSenderService

        Dim endpointAddress As String = InstallationShared.Get365Domain()
        Dim messageSenderServiceAddress As String = String.Format("http://queuingmanager.{0}/Services/MessageSenderService.svc?wsdl", endpointAddress)
        Dim factory As New ChannelFactory(Of IMessageSenderService)(New BasicHttpBinding, New EndpointAddress(messageSenderServiceAddress))
        Dim channel As IMessageSenderService = factory.CreateChannel
        ' Both Close and Abort end with the channel's Closed event, so the factory is torn down on
        ' either path in QueueMessageSenderRequest.
        AddHandler DirectCast(channel, ICommunicationObject).Closed, Sub(sender, e) factory.Abort()
        Return channel

    End Function

End Class
End Namespace
