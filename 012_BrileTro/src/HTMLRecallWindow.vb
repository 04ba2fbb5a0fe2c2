' Shows the recall creation form modally over Config.ParentForm for a CRM object and returns 1
' once it closes.
Imports WeldaVan.UI

<ComClass(HTMLRecallWindow.ClassId, HTMLRecallWindow.InterfaceId, HTMLRecallWindow.EventsId)>
Public Class HTMLRecallWindow

#Region "COM GUIDs"
    Public Const ClassId As String = "2707724b-17cd-4f9e-a43f-980c20acc615"
    Public Const InterfaceId As String = "5e2a144c-295a-46fc-8f74-af163ada24aa"
    Public Const EventsId As String = "fef351fb-3016-49a7-a41f-4cd1d0db1282"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Open(ByVal objectid As String, ByVal objectType As String) As Int32
        ' The exact value "contactb2c" is passed on as "contact"; the comparison is
        ' case-sensitive, so any other spelling passes through unchanged.
        objectType = If(String.Equals(objectType, "contactb2c"), "contact", objectType)
        Using recallForm As New CreateRecallForm(objectid, objectType)
            CType(recallForm, Form).ShowDialog(Config.ParentForm)
        End Using
        Return 1
    End Function
End Class
