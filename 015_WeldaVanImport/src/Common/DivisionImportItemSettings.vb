' Holds the division import's company type, account manager, role code and quarantine choice,
' stores them through the base settings, and restores them by matching stored keys against lookup
' lists read from three DataStores. LoadSettings fills the lists first so each stored key can be
' turned back into the matching list item. SaveSettings writes the keys only after the base save
' returns 1. The operating company is the only source retrieval argument.
Namespace Common
Public Class DivisionImportItemSettings
    Inherits ProcessListItemSettings

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' DivisionImportItem.Start requires CompanyType, AccountManager and RoleCode to hold a
    ''' non-empty key.
    ''' </summary>
    Public Property CompanyType As KeyDescriptionItem
    Public Property AccountManager As KeyDescriptionItem
    ''' <summary>
    ''' Stored as "1" or "0"; True gives new companies and divisions status Q instead of A.
    ''' </summary>
    Public Property MarkAsQuarantine As Boolean
    Public Property RoleCode As KeyDescriptionItem

    ''' <summary>
    ''' A property left as Nothing is skipped, while the quarantine flag is always written.
    ''' </summary>
    Public Overrides Function SaveSettings() As Long

        Dim ll_rc As Long
        ll_rc = MyBase.SaveSettings()
        If ll_rc = 1 Then
            If Me.CompanyType IsNot Nothing Then Me.StoreSetting("companytype", Me.CompanyType.Key)
            If Me.AccountManager IsNot Nothing Then Me.StoreSetting("accountmanager", Me.AccountManager.Key)
            Dim is_quarantine As String
            If Me.MarkAsQuarantine = True Then
                is_quarantine = "1"
            Else
                is_quarantine = "0"
            End If
            Me.StoreSetting("markasquarantine", is_quarantine)
            If Me.RoleCode IsNot Nothing Then Me.StoreSetting("rolecode", Me.RoleCode.Key)
        End If

        Return ll_rc

    End Function

    ''' <summary>
    ''' Lists are loaded first so stored keys can be matched. A key with no match in its list leaves
    ''' the property as it was, which is Nothing on a new object. Account manager and role code
    ''' default to an empty key, and company type has its own default key. The base load runs last.
    ''' </summary>
    Public Overrides Function LoadSettings() As Long

        Me.LoadLists()

        Dim ls_value As String
        ls_value = Me.LoadSetting("accountmanager", "")
        For Each lk_accountManager In Me.AccountMgrList
            If lk_accountManager.Key = ls_value Then
                Me.AccountManager = lk_accountManager
                Exit For
            End If
        Next
        ls_value = Me.LoadSetting("companytype", "???")
        For Each lk_companyType In Me.CompanyTypeList
            If lk_companyType.Key = ls_value Then
                Me.CompanyType = lk_companyType
                Exit For
            End If
        Next
        ls_value = Me.LoadSetting("markasquarantine", "0")
        If ls_value = "1" Then
            Me.MarkAsQuarantine = True
        Else
            Me.MarkAsQuarantine = False
        End If
        ls_value = Me.LoadSetting("rolecode", "")
        For Each lk_roleCode In Me.RoleCodeList
            If lk_roleCode.Key = ls_value Then
                Me.RoleCode = lk_roleCode
                Exit For
            End If
        Next

        Return MyBase.LoadSettings()

    End Function

    Public Overrides Function GetNewVisualComponent() As Integration.IntegrationItemSettingsControl
        Return New DivisionImportItemSettingsControl
    End Function

    Private io_companyTypeList As List(Of KeyDescriptionItem)
    Private io_accountMgrList As List(Of KeyDescriptionItem)
    Private io_roleCodeList As List(Of KeyDescriptionItem)

    ''' <summary>
    ''' Rebuilds all three lists on every call, pairing a code column with its description, e.g.
    ''' comptypecd with cotypedesc and usercode with username.
    ''' </summary>
    Private Sub LoadLists()

        Me.io_companyTypeList = New List(Of KeyDescriptionItem)
        Using ldw_companyTypes As New WeldaVan.DataWindow.DataStore("d_ddl_comptype")
            Dim ll_retrieve As Long
            ll_retrieve = ldw_companyTypes.Retrieve()

            Dim ll_rowCount As Integer

            ll_rowCount = ldw_companyTypes.RowCount()

            For ll_row = 1 To ll_rowCount
                Me.io_companyTypeList.Add(New KeyDescriptionItem(ldw_companyTypes.GetItem(ll_row, "comptypecd"), ldw_companyTypes.GetItem(ll_row, "cotypedesc")))
            Next
        End Using

        Me.io_accountMgrList = New List(Of KeyDescriptionItem)
        Using ldw_accountMgrs As New WeldaVan.DataWindow.DataStore("d_ddl_acctmgr")
            Dim ll_retrieve As Long
            ll_retrieve = ldw_accountMgrs.Retrieve()

            Dim ll_rowCount As Integer

            ll_rowCount = ldw_accountMgrs.RowCount()

            For ll_row = 1 To ll_rowCount
                Me.io_accountMgrList.Add(New KeyDescriptionItem(ldw_accountMgrs.GetItem(ll_row, "usercode"), ldw_accountMgrs.GetItem(ll_row, "username")))
            Next
        End Using

        Me.io_roleCodeList = New List(Of KeyDescriptionItem)
        Using ldw_roleCodes As New WeldaVan.DataWindow.DataStore("d_ddl_role")
            Dim ll_retrieve As Long
            ll_retrieve = ldw_roleCodes.Retrieve()

            Dim ll_rowCount As Integer

            ll_rowCount = ldw_roleCodes.RowCount()

            For ll_row = 1 To ll_rowCount
                Me.io_roleCodeList.Add(New KeyDescriptionItem(ldw_roleCodes.GetItem(ll_row, "rolecd"), ldw_roleCodes.GetItem(ll_row, "roledesc")))
            Next
        End Using

    End Sub

    ''' <summary>
    ''' Nothing until LoadSettings has run LoadLists.
    ''' </summary>
    Public ReadOnly Property CompanyTypeList As List(Of KeyDescriptionItem)
        Get
            Return Me.io_companyTypeList
        End Get
    End Property

    Public ReadOnly Property AccountMgrList As List(Of KeyDescriptionItem)
        Get
            Return Me.io_accountMgrList
        End Get
    End Property

    Public ReadOnly Property RoleCodeList As List(Of KeyDescriptionItem)
        Get
            Return Me.io_roleCodeList
        End Get
    End Property

    ''' <summary>
    ''' Gets the arguments that retrieve the import data from the source database.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetSourceRetrievalArguments() As Object()
        ' Passes a single argument, the operating company of the owning integration item.
        Return {Me.GetIntegrationItem.OperatingCompany}
    End Function


End Class
End Namespace
