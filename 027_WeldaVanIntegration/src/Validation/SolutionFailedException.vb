' Serializable exception carrying only the message text passed to its constructor.
Namespace Validation
<Serializable>
Public Class SolutionFailedException
    Inherits Exception

    Public Sub New(messageText As String)
        MyBase.New(messageText)

    End Sub

End Class
End Namespace
