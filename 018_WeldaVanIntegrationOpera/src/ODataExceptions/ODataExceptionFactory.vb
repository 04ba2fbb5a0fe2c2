' Builds an ODataRequestException whose message gathers the request URL, the data sent, the
' response code and the response message.
Namespace ODataExceptions
Public Class ODataExceptionFactory
    Public Shared Function CreateODataRequestException(ByVal requestUrl As String, ByVal data As String, ByVal responseCode As String, ByVal responseMessage As String) As ODataRequestException
        Dim message As String

        ' Each part sits on its own labelled line, so a multi-line response message still reads
        ' clearly after the code.
        message = "OData request to: " + requestUrl + ControlChars.NewLine +
            "with data: " + data + ControlChars.NewLine +
            "failed with response code: " + responseCode + ControlChars.NewLine +
            "and message: " + responseMessage

        Return New ODataRequestException(message)
    End Function
End Class
End Namespace
