' Search configuration for contracts. Each override returns a constant, apart from
' GetNewListObject, which instantiates a fresh XmlApi.contractList over Me.AppObject. The
' "contract" key is exposed both as the shared field and through GetObjectType.
Namespace CRM.Search.Configuration
Public Class ContractSearch
    Inherits SearchBase

    Public Shared ReadOnly ObjectType As String = "contract"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_contract"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_contract"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Contract\Contract.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        ' A new instance on every call, with no caching.
        Return New XmlApi.contractList(Me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return objectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Contract Search"
    End Function

End Class
End Namespace
