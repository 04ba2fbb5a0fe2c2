' Gives COM callers an Open method that shows the campaign activity filter form modally over
' Config.ParentForm for one object id and disposes the form when the dialog closes.
Imports WeldaVan.UI

<ComClass(HTMLCampaignActivityFilterWindow.ClassId, HTMLCampaignActivityFilterWindow.InterfaceId, HTMLCampaignActivityFilterWindow.EventsId)>
Public Class HTMLCampaignActivityFilterWindow

#Region "COM GUIDs"
    Public Const ClassId As String = "1c45b236-25b0-4ba2-ac8a-e1b7cbe59c9c"
    Public Const InterfaceId As String = "4d41c884-3de4-4379-bbac-df7eef2ee404"
    Public Const EventsId As String = "65b09095-2d6e-4584-8c68-6baab58f07f9"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Open(ByVal objectid As String) As Object
        Using activityFilterForm As New CreateCampaignActivityFilterForm(objectid)
            CType(activityFilterForm, Form).ShowDialog(Config.ParentForm)
        End Using
        ' Returns 1 however the dialog was closed, so the caller gets no dialog result.
        Return 1
    End Function
End Class
