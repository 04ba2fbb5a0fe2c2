' Static factory that maps a MessageType to the matching Message and RecipientSet classes, with
' every type other than SMS falling back to email.
Namespace Messaging

    Public NotInheritable Class MessageFactory

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A Nothing appObject is accepted, since the message constructors fall back to
        ''' App.SharedInstance.
        ''' </summary>
        Public Shared Function CreateMessage(appObject As App, type As MessageType) As Message
            Select Case type
                Case MessageType.Email
                    Return New EmailMessage(appObject)
                Case MessageType.SMS
                    Return New SMSMessage(appObject)
                Case Else
                    Return New EmailMessage(appObject)
            End Select
        End Function

        ''' <summary>
        ''' Builds a message with one direct recipient: SMS with a number gives an SMSMessage whose
        ''' single SMSRecipientSet wraps that number.
        ''' </summary>
        Public Shared Function CreateMessage(appObject As App, type As MessageType, recipient As String) As Message
            Dim msg As Message = CreateMessage(appObject, type)
            msg.AddRecipient(CreateRecipientSet(type, recipient))
            Return msg
        End Function

        Public Shared Function CreateRecipientSet(type As MessageType, recipient As String) As RecipientSet
            Select Case type
                Case MessageType.Email
                    Return New EmailRecipientSet(recipient)
                Case MessageType.SMS
                    Return New SMSRecipientSet(recipient)
                Case Else
                    Return New EmailRecipientSet(recipient)
            End Select
        End Function
    End Class

End Namespace
