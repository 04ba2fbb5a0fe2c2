' Carries the ErrorObject that raised ShowErrorDialog, so handlers can read it through
' GetErrorObject.
Namespace ErrorHandler
Public Class ShowErrorDialogEventArgs
    Inherits EventArgs

    Private _errorObject As ErrorObject
    Sub New(errorObject As ErrorObject)
        _errorObject = errorObject
    End Sub

    Public Function GetErrorObject() As ErrorObject
        Return _errorObject
    End Function

End Class
End Namespace
