' Search configuration for inventory. Every override returns a constant except GetNewListObject,
' which builds a fresh XmlApi.InventoryList over Me.AppObject on each call. The "inventory" key is
' the shared ObjectType.
Namespace CRM.Search.Configuration
Public Class InventorySearch
    Inherits SearchBase

    Public Shared ReadOnly ObjectType As String = "inventory"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_inventory"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_inventory"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Inventory\Inventory.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        ' A new list per call rather than a reused one.
        Return New XmlApi.InventoryList(Me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Inventory Search"
    End Function

End Class
End Namespace
