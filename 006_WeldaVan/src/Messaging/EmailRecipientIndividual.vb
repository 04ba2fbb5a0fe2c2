' Email recipient whose RecipientId holds the to-address string, with optional cc and bcc strings
' kept alongside it; none of them are parsed or checked here.
Namespace Messaging

    Public Class EmailRecipientIndividual
        Inherits Recipient

        Public Sub New(toAddresses As String, Optional ccAddresses As String = Nothing, Optional bccAddresses As String = Nothing)

            MyBase.New(toAddresses)
            Me.CcRecipients = ccAddresses
            Me.BccRecipients = bccAddresses

        End Sub

        Public Property CcRecipients As String
        Public Property BccRecipients As String

    End Class

End Namespace
