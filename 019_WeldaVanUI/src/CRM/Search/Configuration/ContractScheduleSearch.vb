' Search configuration for contract schedules. Fixed overrides supply the "contractschedule" key,
' the select and sheet window names, the icon path and the title. GetNewListObject returns a newly
' built XmlApi.contractscheduleList tied to the current AppObject.
Namespace CRM.Search.Configuration
Public Class ContractScheduleSearch
    Inherits SearchBase

    Public Shared ReadOnly ObjectType As String = "contractschedule"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_contractschedule"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_contractschedule"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Contract-Schedule\Contract-Schedule.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        ' Builds a new list per call, so callers never share list state.
        Return New XmlApi.contractscheduleList(me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return objectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Contract Schedule Search"
    End Function

End Class
End Namespace
