' SMS message that only sets MessageType to SMS, so base validation skips the FromAddress check
' and no subject is required.
Namespace Messaging

    Public Class SMSMessage
        Inherits Message

        Public Sub New()
            Me.New(App.SharedInstance)
        End Sub
        Public Sub New(appObject As App)
            MyBase.New(If(appObject, App.SharedInstance))
            Me.MessageType = MessageType.SMS
        End Sub

    End Class

End Namespace
