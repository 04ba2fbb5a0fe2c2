' Search configuration for campaign activities: a SearchBase subclass whose overrides return fixed
' values (type key, select and sheet window names, icon path and title) plus a new
' XmlApi.CampaignActivityList bound to AppObject.
Namespace CRM.Search.Configuration
Public Class CampaignActivitySearch
    Inherits SearchBase

    ''' <summary>
    ''' Shared so the key can be read without an instance; GetObjectType returns this same field, so
    ''' the two never differ.
    ''' </summary>
    Public Shared ReadOnly ObjectType As String = "campaignactivity"

    Public Sub New()
        MyBase.New(App.SharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_campaignactivity"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_campaignactivity"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Campaign-Activity\Campaign-Activity.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return New XmlApi.CampaignActivityList(AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        Return ObjectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Campaign Activity Search"
    End Function

End Class
End Namespace
