' Exception type for failed OData requests, carrying only a message string.
Namespace ODataExceptions
Public Class ODataRequestException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)

    End Sub

End Class
End Namespace
