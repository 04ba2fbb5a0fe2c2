' Detail definition for campaign activity records. It links a new activity to its ancestor
' campaign, names the data sections it depends on, and assigns a primary key when the record has
' none.
Imports WeldaVan.XmlApi

Namespace CRM.Detail
Public Class CampaignActivityDetail
    Inherits BaseDetail


#Region " Constructors "
    Public Sub New()
        MyBase.New("campaignactivity")
    End Sub
#End Region


#Region " Overrides "
    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As Ancestor)
        ' The campaign id is taken from the ancestor chain and written into row 1. Example: "42"
        ' is stored, while "", "0" or text throws KeyNotFoundException, so an activity is never
        ' saved without a parent.
        Dim ls_parentid As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("campaign")
        If IsNumeric(ls_parentid) AndAlso CInt(ls_parentid) > 0 Then
            Me.GetDetailReport().SetItem(1, "campaignactivity_campaignid", ls_parentid)
        Else
            Throw New KeyNotFoundException("Failed to locate the parent campaign for this new campaign activity")
        End If
    End Sub

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New CampaignActivity(AppObject)
    End Function

    Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
        Return {"datavalues\campaignactivityanalysis1",
                "datavalues\user"}
    End Function

    Protected Overrides Sub SetPrimaryKeys()
        Dim ls_id As String = GetDetailReport().GetItem(1, "campaignactivity_campaignactivityid")
        AppObject.GetLogger().WriteLine("SetPrimaryKeys-campaignactivityid: " & ls_id, LOG_SECTION)

        ' IsNumeric is checked before CInt so that non-numeric text cannot throw. Example: "" or
        ' "0" gets a new id from the sequence, while "17" is kept.
        If Not IsNumeric(ls_id) OrElse CInt(ls_id) < 1 Then
            ls_id = AppObject.GetPsSystem().GetNextPrimary("campaignactivity.campaignactivityid")
            AppObject.GetLogger().WriteLine("SetPrimaryKeys-New campaignactivityid: " & ls_id, LOG_SECTION)
            GetDetailReport().SetItem(1, "campaignactivity_campaignactivityid", ls_id)
            ' The new id is also applied to the object, so the record and the object agree on the
            ' key.
            SetObjectId(ls_id, False)
        End If
    End Sub
#End Region
End Class
End Namespace
