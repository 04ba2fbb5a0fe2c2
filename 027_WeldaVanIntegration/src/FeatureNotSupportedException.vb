''' <summary>
''' Signals an unsupported feature, with a default message when none is given.
''' </summary>
<Serializable>
Public Class FeatureNotSupportedException
    Inherits NotSupportedException

    Public Sub New()
        MyBase.New("This feature is not currently supported")
    End Sub

    Public Sub New(as_message As String)
        MyBase.New(as_message)
    End Sub
End Class
