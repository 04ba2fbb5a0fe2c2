' Email recipient set that wraps an EmailRecipientIndividual as its DirectRecipient. It keeps the
' cc and bcc strings on the set itself, which is where EmailMessage reads them.
Namespace Messaging

    Public Class EmailRecipientSet
        Inherits RecipientSet

        Public Sub New(toAddresses As String, Optional ccAddresses As String = Nothing, Optional bccAddresses As String = Nothing)
            ' The individual is created with its to-address only, so the set's cc and bcc values
            ' are the ones used when data is built.
            Me.New(New EmailRecipientIndividual(toAddresses), ccAddresses, bccAddresses)
            Me.CcRecipients = ccAddresses
            Me.BccRecipients = bccAddresses
        End Sub
        Public Sub New(toAddresses As EmailRecipientIndividual, Optional ccAddresses As String = Nothing, Optional bccAddresses As String = Nothing)
            MyBase.New(toAddresses)
            Me.CcRecipients = ccAddresses
            Me.BccRecipients = bccAddresses
        End Sub

        Public Property CcRecipients As String
        Public Property BccRecipients As String

    End Class

End Namespace
