' Plain data holder for one extension record, with integer Sequence and Obsolete fields and no
' logic of its own.
Namespace Models

Public Class SystemExtension
    Property ApplicationName As String
    Property InitialisationObject As String
    Property Description As String
    Property DictionaryCode As String
    Property ExtensionId As String
    Property CacheId As String
    Property Sequence As Integer
    Property Obsolete As Integer
End Class

End Namespace
