' Wraps a WebException raised by an OData request in an application-level error type.
Imports System.Net
Public Class ODataRequestException
    Inherits ApplicationException

    Public Sub New(message As String, innerException As WebException)
        MyBase.New(message, innerException)
    End Sub
End Class
