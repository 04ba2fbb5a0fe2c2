' Holds an object's type and identifier as a pair of strings.
Namespace XmlApi.Common
    Public Class ObjectKey
        Public ObjectType As String
        Public ObjectId As String
    End Class
End Namespace
