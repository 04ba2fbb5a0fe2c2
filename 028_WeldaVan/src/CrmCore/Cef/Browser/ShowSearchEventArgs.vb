' Event data carrying an object type, fixed at construction, and an object ID that can be set
' later.
Namespace CrmCore.Cef.Browser
Public Class ShowSearchEventArgs 
    Inherits EventArgs

    Public Property ObjectType As String
        Get
            Return _objectType
        End Get
        Private Set(ByVal value As String)
            _objectType = value
        End Set
    End Property
    Private _objectType As String

    ''' <summary>
    ''' Nothing until assigned, since the constructor leaves it unset.
    ''' </summary>
    Public Property ObjectId As String

    Public Sub New (objectType As String)
        Me.ObjectType = objectType
    End Sub
End Class
End Namespace
