' Holds a key and its display text, both fixed at construction; ToString returns the description,
' which is what list controls such as a ComboBox show for an item.
Namespace Common
Public Class KeyDescriptionItem
    Private is_key As String
    Private is_description As String

    Public Sub New(ByVal as_key As String, ByVal as_description As String)
        is_key = as_key
        is_description = as_description
    End Sub

    Public ReadOnly Property Key As String
        Get
            Return is_key
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return is_description
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return is_description
    End Function

End Class
End Namespace
