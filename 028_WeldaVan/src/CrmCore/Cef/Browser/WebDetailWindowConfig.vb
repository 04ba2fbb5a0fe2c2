' Plain settings for opening a detail window: identifiers, ancestor values, entity naming, the
' target object, an image and a parent window handle.
Namespace CrmCore.Cef.Browser
Public Class WebDetailWindowConfig
    Public Property Id As Integer
    Public Property Ancestors As Dictionary(Of String, String)

    Public Property EntityName As String
    Public Property EntityPlural As String
    Public Property EntityKey As String

    Public Property ObjectId As String
    Public Property ObjectType As String

    Public Property Image As String

    Public Property ParentHandle As Integer

End Class
End Namespace
