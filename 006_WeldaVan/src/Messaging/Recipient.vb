' Abstract recipient: an ObjectKey that also carries, as RecipientId, the address or phone number
' a message is sent to.
Imports WeldaVan.XmlApi.Common

Namespace Messaging

    Public MustInherit Class Recipient
        Inherits ObjectKey

        Protected Sub New(recipient As String)
            Me.RecipientId = recipient
        End Sub
        Public Overridable Property RecipientId As String

    End Class

End Namespace
