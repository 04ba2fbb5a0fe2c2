' Event arguments for a lost database connection and for changed user credentials; handlers can
' set Retry, and disconnection also reports the exception and SQL code.
Namespace Database
#Region "DisconnectedEventArgs Class"
Public Class DisconnectedEventArgs
    Inherits EventArgs
    Public Property Exception() As Exception
    Public Property SqlDBCode() As Integer
    Public Property Retry() As Boolean
End Class 'DisconnectedEventArgs
#End Region

#Region "CredentialsChangedEventArgs Class"
Public Class UserCredentialsChangedEventArgs
    Inherits EventArgs
    Public Property Retry() As Boolean
End Class 'UserCredentialsChangedEventArgs
#End Region
End Namespace
