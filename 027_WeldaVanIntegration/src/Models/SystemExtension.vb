' Public fields only, no properties or logic, so the class just carries data.
Imports System
Namespace Models
    Public Class SystemExtension
        Public ExtensionId As String
        Public ApplicationName As String
        Public InitialisationObject As String
        Public Description As String
        Public Sequence As Integer
        Public Obsolete As Integer
        ''' <summary>
        ''' Non-nullable Date: an unset value reads as Date.MinValue, not Nothing.
        ''' </summary>
        Public Created As Date
        Public CreatedByUserId As String
        Public LastUpdated As Date
        Public LastUpdatedByUserId As String
        Public LastUpdatedTimestamp As Date
    End Class
End Namespace
