' Search configuration for problems. The overrides return constants for the key, window names,
' icon and title, and GetNewListObject creates a fresh XmlApi.ProblemList over Me.AppObject on
' every call.
Namespace CRM.Search.Configuration
Public Class ProblemSearch
    Inherits SearchBase

    ''' <summary>
    ''' Shared so the key is readable without an instance; GetObjectType returns it unchanged.
    ''' </summary>
    Public Shared ReadOnly ObjectType As String = "problem"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_problem"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_problem"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Problem\Problem.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return New XmlApi.ProblemList(Me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Problem Search"
    End Function

End Class
End Namespace
