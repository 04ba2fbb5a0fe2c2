' Search configuration for contacts. Each override returns a fixed string, and GetNewListObject
' constructs a new XmlApi.contactList for Me.AppObject on every call; the shared ObjectType holds
' the "contact" key.
Namespace CRM.Search.Configuration
Public Class ContactSearch
    Inherits SearchBase

    Public Shared ReadOnly ObjectType As String = "contact"

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_select_contact"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_list_contact"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        Return new XmlApi.contactList(Me.AppObject)
    End Function

    Public Overrides Function GetObjectType() As String
        ' Returns the shared ObjectType field; VB names are case-insensitive, so objectType here
        ' is that field.
        Return objectType
    End Function

    Public Overrides Function GetTitleText() As String
        Return "Contact Search"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\Objects\Contact\Contact.png"
    End Function
End Class
End Namespace
