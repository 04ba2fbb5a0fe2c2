' Search configuration for jobs. It supplies the "job" key, the job select and sheet window names,
' the icon path and the title, and a new XmlApi.JobList over AppObject from GetNewListObject.
Namespace CRM.Search.Configuration
Public Class JobSearch
    Inherits SearchBase

    ''' <summary>
    ''' GetObjectType returns this field, so the two always agree.
    ''' </summary>
    Public Shared ReadOnly ObjectType As String = "job"

    Public Sub New()
        MyBase.New(App.SharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_job"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_job"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Job\Job.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return New XmlApi.JobList(AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Job Search"
    End Function

End Class
End Namespace
