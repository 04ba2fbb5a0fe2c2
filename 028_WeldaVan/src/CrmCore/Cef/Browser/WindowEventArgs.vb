Namespace CrmCore.Cef.Browser
Public Class WindowEventArgs
    Inherits EventArgs

    Private _eventId As String
    Public Property EventId As String
        Get
            Return _eventId
        End Get
        Private Set(value As String)
            _eventId = value
        End Set
    End Property

    Public Property Properties As Dictionary(Of String, Object)

    ''' <summary>
    ''' The identifier is fixed here, while Properties can still be replaced later.
    ''' </summary>
    Public Sub New(eventId As String, properties As Dictionary(Of String, Object))
        Me.EventId = eventId
        Me.Properties = properties
    End Sub
End Class
End Namespace
