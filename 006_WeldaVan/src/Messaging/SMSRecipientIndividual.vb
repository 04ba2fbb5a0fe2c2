' SMS recipient whose RecipientId is the phone number.
Namespace Messaging

    Public Class SMSRecipientIndividual
        Inherits Recipient

        Public Sub New(phoneNumber As String)
            MyBase.New(phoneNumber)
        End Sub

    End Class

End Namespace
