''' <summary>
''' Holds one UI request as a GUID, action and method string plus a window handle, all fixed by the
''' constructor and read-only afterwards. QueueManager queues these objects and, on dequeue, writes
''' GUID, Action and Method to the registry.
''' </summary>
Public Class UIEvent

    Private is_guid As String
    Private is_action As String
    Private is_method As String
    Private il_handle As Long

    Public Sub New(ByVal as_guid As String, ByVal as_action As String, _
                ByVal as_method As String, ByVal ai_handle As Long)
        is_action = as_action
        is_guid = as_guid
        is_method = as_method
        il_handle = ai_handle
    End Sub

    Public ReadOnly Property GUID() As String
        Get
            Return is_guid
        End Get
    End Property

    Public ReadOnly Property Action() As String
        Get
            Return is_action
        End Get
    End Property

    Public ReadOnly Property Method() As String
        Get
            Return is_method
        End Get
    End Property

    ''' <summary>
    ''' QueueManager uses this value as the target window when it posts or sends its message.
    ''' </summary>
    Public ReadOnly Property Handle() As Long
        Get
            Return il_handle
        End Get
    End Property

End Class
