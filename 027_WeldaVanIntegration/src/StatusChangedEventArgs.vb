''' <summary>
''' Event arguments holding a status text that is set in the constructor and can only be read
''' afterwards.
''' </summary>
Public Class StatusChangedEventArgs
    Inherits EventArgs

    Private is_statusText As String

    Public Sub New(as_statusText As String)
        is_statusText = as_statusText
    End Sub

    Public ReadOnly Property StatusText As String
        Get
            Return is_statusText
        End Get
    End Property
End Class
