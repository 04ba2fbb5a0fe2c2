''' <summary>
''' COM-visible holder for a status change outcome: SetStatusChange stores the status code, detail
''' code and hook together, and the getters return them unchanged.
''' </summary>
<ComClass("a64beeb2-7bcc-4c1b-a793-cb6c3040813c", "9d177c63-5d48-440f-bb89-ed22d63df935", "38e33148-ec81-480b-b0b3-501abece2f68")>
Public Class StatusChangeResult
    ''' <summary>
    ''' These three values must match the GUIDs in the ComClass attribute.
    ''' </summary>
    Public Const ClassId As String = "a64beeb2-7bcc-4c1b-a793-cb6c3040813c"
    Public Const InterfaceId As String = "9d177c63-5d48-440f-bb89-ed22d63df935"
    Public Const EventsId As String = "38e33148-ec81-480b-b0b3-501abece2f68"


    ''' <summary>
    ''' All three stay Nothing until SetStatusChange is called.
    ''' </summary>
    Private _statusCode, _detailCode, _hook As String

    Public Sub New()

    End Sub

    Public Sub SetStatusChange(ByVal statusCode As String, ByVal detailCode As String, ByVal hook As String)
        _statusCode = statusCode
        _detailCode = detailCode
        _hook = hook
    End Sub

    Public Function GetStatusCode() As String
        Return _statusCode
    End Function

    Public Function GetDetailCode() As String
        Return _detailCode
    End Function

    Public Function GetHookUsed() As String
        Return _hook
    End Function

End Class
