' SMS recipient set holding one direct phone-number recipient; it adds no cc or bcc fields, and
' EmailMessage would not read them from it.
Namespace Messaging

    Public Class SMSRecipientSet
        Inherits RecipientSet

        Public Sub New(phoneNumber As String)
            Me.New(New SMSRecipientIndividual(phoneNumber))
        End Sub

        Public Sub New(recipient As SMSRecipientIndividual)
            MyBase.New(recipient)
        End Sub

    End Class

End Namespace
