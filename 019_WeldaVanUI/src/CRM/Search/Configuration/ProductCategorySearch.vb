' Search configuration for product categories, keyed "prodcatg". Its select and sheet window names
' end in "_offline". GetNewListObject builds a new XmlApi.ProductCatgList each call, and
' ShowOperatingCompany is overridden to return True.
Namespace CRM.Search.Configuration
Public Class ProductCategorySearch
    Inherits SearchBase

    Public Shared ReadOnly ObjectType As String = "prodcatg"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_prodcatg_offline"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_prodcatg_offline"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Prodcateg\Prodcateg.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return New XmlApi.ProductCatgList(Me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Product Category Search"
    End Function

    ''' <summary>
    ''' Returns True here; searches in this folder that do not override it keep SearchBase's answer.
    ''' </summary>
    Public Overrides Function ShowOperatingCompany() As Boolean
        Return True
    End Function

End Class
End Namespace
