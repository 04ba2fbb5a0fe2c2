''' <summary>
''' Carries an access token, environment name and object id, and keeps the filter form passed to its
''' constructor.
''' </summary>
Public Class CampaignActivityFilterChannel

    Public Property AccessToken As String
    Public Property Environment As String
    Public Property ObjectId As Integer

    Private _parent As CreateCampaignActivityFilterForm

    Public Sub New(parent As CreateCampaignActivityFilterForm)
        _parent = parent
    End Sub


End Class
