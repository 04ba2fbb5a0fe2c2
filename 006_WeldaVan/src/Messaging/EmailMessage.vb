' Email variant of Message, adding a sender display name and a subject. It requires a subject
' unless a standard document is given. When building each recipient's MessageData, it copies the
' subject and sender name and, for EmailRecipientSet entries, their cc and bcc strings.
Namespace Messaging

    Public Class EmailMessage
        Inherits Message

        Public FromName As String

        Public Subject As String

        Public Sub New()
            Me.New(App.SharedInstance)
        End Sub
        Public Sub New(appObject As App)
            MyBase.New(If(appObject, App.SharedInstance))
            ' Setting the type to Email makes base validation demand a FromAddress when no
            ' standard document is given.
            MessageType = MessageType.Email
        End Sub

        Public Sub ClearRecipients(type As RecipientType)
            ' The loop variable casts each set, so a non-email set such as an SMSRecipientSet in
            ' Recipients throws InvalidCastException.
            For Each recipientSet As EmailRecipientSet In Recipients
                Select Case (type)
                    Case RecipientType.Direct
                        recipientSet.DirectRecipient = Nothing
                    Case RecipientType.Cc
                        recipientSet.CcRecipients = Nothing
                    Case RecipientType.Bcc
                        recipientSet.BccRecipients = Nothing
                End Select
            Next
        End Sub

        Protected Overrides Sub ValidateBeforeSend()
            MyBase.ValidateBeforeSend()

            ' A standard document stands in for the subject as well as for the body.
            If String.IsNullOrEmpty(Subject) AndAlso String.IsNullOrEmpty(StandardDocument) Then
                Throw New Exception("Subject cannot be null or empty.")
            End If
        End Sub

        Protected Overrides Sub SetMessageData(recipient As RecipientSet, messageData As MessageData)
            MyBase.SetMessageData(recipient, messageData)

            messageData.FromName = FromName
            messageData.Subject = Subject

            Dim emailRecipient = TryCast(recipient, EmailRecipientSet)
            ' Recipient sets that are not EmailRecipientSet leave cc and bcc unset.
            If emailRecipient IsNot Nothing Then
                messageData.BccAddresses = emailRecipient.BccRecipients
                messageData.CcAddresses = emailRecipient.CcRecipients
            End If
        End Sub

    End Class

End Namespace
