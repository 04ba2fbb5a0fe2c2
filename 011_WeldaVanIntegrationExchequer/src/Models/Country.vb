' Plain country data object with no per-property JSON attributes, so nulls follow the serializer's
' own settings.
Namespace Models
    Public Class Country
        Property CountryCode As String
        Property CountryName As String
        Property Sequence As Integer
        Property Obsolete As Integer
        Property PostcodeLookup As Boolean
    End Class
End Namespace
