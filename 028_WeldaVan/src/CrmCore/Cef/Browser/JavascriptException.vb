' Wraps any object as an exception payload, set once by the constructor and read-only to callers
' afterwards.
Namespace CrmCore.Cef.Browser
Public Class JavascriptException
    Inherits Exception

    Public Property [Error] As Object
        Get
            Return _error
        End Get
        Private Set(ByVal value As Object)
            _error = value
        End Set
    End Property
    Private _error As Object

    Public Sub New(ByVal obj As Object)
        [Error] = obj
    End Sub
End Class
End Namespace
