' WCF service contract for a message sender service that processes queued messages for a profile
' and priority and cleans up messages. Each operation has a blocking form and a Task form under
' the same Action, so on the wire both are one operation and a client may call either. Profile id
' and priority travel as strings. ConfigurationName ties the contract to the matching client
' endpoint in configuration.
Option Strict On
Option Explicit On


Namespace MessageSenderService
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="MessageSenderService.IMessageSenderService")>  _
	Public Interface IMessageSenderService
		
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IMessageSenderService/ProcessMessages", ReplyAction:="http://tempuri.org/IMessageSenderService/ProcessMessagesResponse")>  _
		Sub ProcessMessages(ByVal profileId As String, ByVal priority As String)
		
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IMessageSenderService/ProcessMessages", ReplyAction:="http://tempuri.org/IMessageSenderService/ProcessMessagesResponse")>  _
		Function ProcessMessagesAsync(ByVal profileId As String, ByVal priority As String) As System.Threading.Tasks.Task
		
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IMessageSenderService/CleanupMessages", ReplyAction:="http://tempuri.org/IMessageSenderService/CleanupMessagesResponse")>  _
		Sub CleanupMessages()
		
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IMessageSenderService/CleanupMessages", ReplyAction:="http://tempuri.org/IMessageSenderService/CleanupMessagesResponse")>  _
		Function CleanupMessagesAsync() As System.Threading.Tasks.Task
	End Interface
	
End Namespace
