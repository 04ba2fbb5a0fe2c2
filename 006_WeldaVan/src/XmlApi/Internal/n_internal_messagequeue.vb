' Collects outgoing messages in Messages and writes all of them to the system_messagequeue table
' in one SubmitMessages call. Ids for every message are drawn from the system's primary-key
' sequence before any row is inserted. Each row starts with status 'P' and five send attempts
' remaining. The priority depends on how many messages are queued, and in the hosted cloud
' installation a sender request is raised afterwards.
Option Explicit On

Imports System.Collections.Generic
Imports WeldaVan.Configuration
Imports WeldaVan.Messaging

Namespace XmlApi.Internal
    Friend Class n_internal_messagequeue
        Inherits BaseObject

        Public Messages As List(Of MessageData)

        Public Sub New(appObject As App)
            MyBase.New(appObject)
            Messages = New List(Of MessageData)
        End Sub

        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function

        Public Sub SubmitMessages()
            Dim sqlCommand As String
            Dim priority As MessagePriority

            Using psys As New PsSystem(Me.AppObject)
                For Each message As MessageData In Me.Messages
                    message.Id = psys.GetNextPrimary("system_messagequeue.itemid")
                Next

                sqlCommand = "INSERT INTO ""DBA"".""system_messagequeue"" " &
                    "(itemid,type,fromaddress,fromname,toaddresses,ccaddresses,bccaddresses,subject,stddocument,bodycontent," &
                    "mergefieldsobjtype,mergefieldsobjid,documentid,sendattemptsremaining,statusflag,priority,mergedata) " &
                    "VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,5,'P',?,?)"

                ' More than one message marks the whole batch Bulk; a single message, or an empty
                ' list, is Immediate. Every row in one call gets the same priority.
                If Me.Messages.Count > 1 Then
                    priority = MessagePriority.Bulk
                Else
                    priority = MessagePriority.Immediate
                End If

                ' Messages is not cleared afterwards, so calling SubmitMessages again inserts the
                ' same messages under fresh ids.
                For Each message As MessageData In Me.Messages
                    Me.AppObject.GetConnectionFactory() _
                                .GetConnectionManager() _
                                .ExecuteNonQuery(sqlCommand,
                                                message.Id,
                                                message.Type.ToString.ToLower(),
                                                message.FromAddress,
                                                message.FromName,
                                                message.ToAddresses,
                                                message.CcAddresses,
                                                message.BccAddresses,
                                                message.Subject,
                                                message.StdDocument,
                                                message.BodyContent,
                                                message.MergeFieldsObjType,
                                                message.MergeFieldObjId,
                                                message.DocumentId,
                                                priority,
                                                message.MergeData)
                Next

                'Trigger QueueMessageSender
                If InstallationShared.GetInstallationScenario = InstallationScenario.BraberexHostedCloud Then
                    ' Raised once per call with the batch priority, even when the list was empty.
                    QueueHandler.QueueMessageSenderRequest(Me.AppObject.GetProfile(), priority)
                End If
            End Using

        End Sub

    End Class
End Namespace
