' Search configuration for product items, keyed "proditem". The window names carry the "_offline"
' suffix, GetNewListObject returns a fresh XmlApi.ProductItemList for Me.AppObject, and
' ShowOperatingCompany is overridden to return True.
Namespace CRM.Search.Configuration
Public Class ProductSearch
    Inherits SearchBase

    Public Shared ReadOnly ObjectType As String = "proditem"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_proditem_offline"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_proditem_offline"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Product-Item\Product-Item.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return New XmlApi.ProductItemList(Me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Product Search"
    End Function

    ''' <summary>
    ''' Returns True; searches that do not override this member fall back to SearchBase's answer.
    ''' </summary>
    Public Overrides Function ShowOperatingCompany() As Boolean
        Return True
    End Function

End Class
End Namespace
