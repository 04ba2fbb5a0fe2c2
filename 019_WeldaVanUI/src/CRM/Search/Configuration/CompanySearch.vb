' Search configuration for companies. The SearchBase overrides supply the "company" key, the
' company window names, the icon and the title, and GetNewListObject creates a new
' XmlApi.CompanyList each call.
Namespace CRM.Search.Configuration
Public Class CompanySearch
    Inherits SearchBase

    ''' <summary>
    ''' GetObjectType returns this field, so callers can use either the shared value or the instance
    ''' method.
    ''' </summary>
    Public Shared ReadOnly ObjectType As String = "company"

    Public Sub New()
        MyBase.New(App.SharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_company"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_company"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Company\Company.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return New XmlApi.CompanyList(AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Company Search"
    End Function

End Class
End Namespace
