Imports System.ServiceModel
Imports System.ServiceModel.Dispatcher
Imports System.ServiceModel.Channels
Imports System.Reflection


Public Class WcfErrorHandler
    Implements IErrorHandler

    Public Sub ProvideFault(ByVal [error] As System.Exception, ByVal version As System.ServiceModel.Channels.MessageVersion, ByRef fault As System.ServiceModel.Channels.Message) Implements System.ServiceModel.Dispatcher.IErrorHandler.ProvideFault
        ' The fault code is named (Sender, the .NET default): Mono leaves it empty and cannot write the fault.
        Dim fe As New FaultException([error].ToString, New FaultCode("Sender"))
        Dim mf As MessageFault = fe.CreateMessageFault()
        fault = Message.CreateMessage(version, mf, fe.Action)
    End Sub

    Public Function HandleError(ByVal ex As System.Exception) As Boolean Implements System.ServiceModel.Dispatcher.IErrorHandler.HandleError
        If TypeOf ex Is CommunicationException Then
            Dim CommEx As CommunicationException = CType(ex, CommunicationException)

            If CommEx.Message.Contains("There was an error reading from the pipe") Then
                'A bit un-clean to do this, but client processes using the service that die will log this never-the-less.
                Return True
            End If
        End If

        EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error in service: " & ex.ToString, EventLogEntryType.Error)

        Return True
    End Function
End Class
