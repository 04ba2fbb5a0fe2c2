Namespace Messaging

    Public MustInherit Class RecipientSet

        ' Every message must have at least a direct recipient.  If the message
        ' requires cc or bcc, then the specific recipient set class for the
        ' message's communication medium should be used.

        Protected Sub New(recipient As Recipient)
            ' Nothing is not rejected here, and the property stays publicly settable.
            DirectRecipient = recipient
        End Sub

        Public Property DirectRecipient As Recipient

    End Class

End Namespace
