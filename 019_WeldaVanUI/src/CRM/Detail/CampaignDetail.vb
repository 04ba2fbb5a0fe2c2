' Detail definition for campaign records. A campaign takes no parent ids, depends only on the user
' data section, and receives a new id when row 1 lacks a positive one.
Imports WeldaVan.XmlApi

Namespace CRM.Detail
Public Class CampaignDetail
    Inherits BaseDetail


#Region " Constructors "
    Public Sub New()
        MyBase.New("campaign")
    End Sub
#End Region


#Region " Overrides "
    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As Ancestor)

    End Sub

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New Campaign(AppObject)
    End Function

    Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
        Return {"datavalues\user"}
    End Function

    Protected Overrides Sub SetPrimaryKeys()
        Dim ls_id As String = GetDetailReport().GetItem(1, "campaign_campaignid")
        AppObject.GetLogger().WriteLine("SetPrimaryKeys-campaignid: " & ls_id, LOG_SECTION)

        ' Example: an empty value or "0" draws the next "campaign.campaignid" value, while "5" is
        ' left as it is.
        If Not IsNumeric(ls_id) OrElse CInt(ls_id) < 1 Then
            ls_id = AppObject.GetPsSystem().GetNextPrimary("campaign.campaignid")
            AppObject.GetLogger().WriteLine("SetPrimaryKeys-New campaignid: " & ls_id, LOG_SECTION)
            GetDetailReport().SetItem(1, "campaign_campaignid", ls_id)
            SetObjectId(ls_id, False)
        End If
    End Sub
#End Region
End Class
End Namespace
