Namespace ErrorHandler
''' <summary>
''' This exception is thrown when the API catches an error and requires the user to upgrade to a newer version of the API.
''' </summary>
Public Class NotSupportedInVersionException
    Inherits NotSupportedException

    Public Const CONST_MESSAGE As String = _
        "This feature is not supported in this version of the API.  The initialised API version is {0} but requires {1}."
    Public ActualVer As String
    Public RequiredVer As String


#Region "Constructors, Destructors"
    Public Sub New(ByVal actualVersion As String, ByVal requiredVersion As String)
        ' The message shows both versions run through FormatVersionNumber. ActualVer and
        ' RequiredVer keep the strings exactly as they were passed in.
        MyBase.New(String.Format(CONST_MESSAGE, Utilities.FormatVersionNumber(actualVersion), Utilities.FormatVersionNumber(requiredVersion)))
        ActualVer = actualVersion
        RequiredVer = requiredVersion
    End Sub

#End Region

End Class
End Namespace
