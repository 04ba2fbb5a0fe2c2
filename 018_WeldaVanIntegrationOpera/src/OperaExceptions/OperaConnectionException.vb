' Two exception types for Opera problems: a failed connection, which may wrap its cause, and a
' connection string that could not be parsed.
Namespace OperaExceptions
Public Class OperaConnectionFailed
    Inherits Exception

    Public Sub New(ByVal ex As Exception)
        MyBase.New("Unable to connect to Opera DBC.", ex)

    End Sub

    ''' <summary>
    ''' Used when no cause is available, and the message says so.
    ''' </summary>
    Public Sub New()
        MyBase.New("Unable to connect to Opera DBC. No inner exception")

    End Sub

End Class

Public Class InvalidConnectionString
    Inherits Exception

    Public Sub New()
        MyBase.New("Failed to parse connection string. Should be just the DBC file path. Or in the format created by the CRM.")

    End Sub

End Class
End Namespace
