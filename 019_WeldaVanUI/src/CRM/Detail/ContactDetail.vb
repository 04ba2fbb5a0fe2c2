' Two detail types edit a contact record together with a separate address datastore. Save expects
' two full states: index 0 for the contact report and index 1 for the address. It saves the
' address first so that its number can be copied into the contact row before that row is saved.
' Keys are drawn from GetNextPrimary only when the current value is non-numeric or below 1.
' ContactB2cDetail also keys and fills in company and division rows itself. A contact save
' rejected as a duplicate email becomes -2 with a message in _saveErrorText.
Imports WeldaVan.DataWindow

Namespace CRM.Detail
Public Class ContactB2cDetail
    Inherits BaseDetail

    Sub New()
        MyBase.New("contactb2c")

    End Sub

    ''' <summary>
    ''' Nothing is taken from the parent chain here; SetPrimaryKeys gives the company, division and
    ''' contact rows their own keys instead.
    ''' </summary>
    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As WeldaVan.XmlApi.Ancestor)
        ' No parent id to set
    End Sub

    Public Overrides Sub CreateNew(ByVal parentAncestorDataStore As XmlApi.Ancestor)
        MyBase.CreateNew(parentAncestorDataStore)

        ' After the base set-up, the address datastore is swapped for a fresh one. Its single
        ' inserted row is marked NewModified, so Save treats it as new and draws an address number
        ' for it.
        Dim addressDwds As DataStore = GetNewDetail2Report()
        addressDwds.InsertRow()
        addressDwds.SetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary, Sybase.DataWindow.RowStatus.NewModified)
        SetDetail2Report(addressDwds)
    End Sub

    Public Overrides Function Save(ByVal fullStates() As Sybase.DataWindow.DataWindowFullState) As Integer
        ' Both array slots are read, so fewer than two states throws before anything is written.
        If fullStates.Count < 2 Then
            Throw New ArgumentException("FullStates should bave two items in the array when saving.")
        End If

        Dim addressDwds As DataStore = GetDetail2Report()
        addressDwds.SetFullState(fullStates(1))
        Dim addrno As String
        ' Only a new address row gets a key. For example, an addrno of "" or "0" is replaced by
        ' the next "address" primary, while an existing address keeps its number.
        If addressDwds.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
            addrno = addressDwds.GetItem(1, "address_addrno")
            AppObject.GetLogger.WriteLine("Address: " & addrno, LOG_SECTION)
            If Not IsNumeric(addrno) OrElse CInt(addrno) < 1 Then
                addrno = AppObject.GetPsSystem.GetNextPrimary("address")
                AppObject.GetLogger.WriteLine("New Address: " & addrno, LOG_SECTION)
                addressDwds.SetItem(1, "address_addrno", addrno)
            End If
        End If

        Dim returnVal As Integer

        returnVal = addressDwds.Save(True)
        AppObject.GetLogger.WriteLine("Address Save: " & returnVal, LOG_SECTION)
        ' If the address save fails, its return code is passed back and the contact state is never
        ' loaded or saved.
        If returnVal < 1 Then Return returnVal

        Dim dwds As DataStore = GetDetailReport()
        dwds.SetFullState(fullStates(0))

        ' Keys are filled in only when the contact row is new; an existing row keeps its stored
        ' keys.
        If dwds.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
            SetPrimaryKeys()
        End If
        ' When no company owner is set, both the owner and the division account manager get the
        ' placeholder "_*_".
        If dwds.GetItem(1, "company_owner") = "" Then
            dwds.SetItem(1, "company_owner", "_*_")
            dwds.SetItem(1, "division_account_mgr", "_*_")
        End If

        'Set the addrno
        addrno = addressDwds.GetItem(1, "address_addrno")
        ' The address number read back after the address save is copied into both the contact and
        ' the division rows. It is only written when it differs, so an unchanged row is not
        ' modified.
        If dwds.GetItem(1, "contact_addrno") <> addrno Then
            AppObject.GetLogger.WriteLine("Setting contact addrno: " & addrno, LOG_SECTION)
            dwds.SetItem(1, "contact_addrno", addrno)
        End If

        If dwds.GetItem(1, "division_addrno") <> addrno Then
            AppObject.GetLogger.WriteLine("Setting division addrno: " & addrno, LOG_SECTION)
            dwds.SetItem(1, "division_addrno", addrno)
        End If

        Try
            ' The When filter groups as (code -209 or -1091 with "email_unique" in the text) or
            ' (code -196 with "contact_email" in the text). Any other database error propagates to
            ' the caller.
            returnVal = dwds.Save(True)
        Catch ex As Sybase.DataWindow.DbErrorException When (ex.SqlDbCode = -209 Or ex.SqlDbCode = -1091) And _
            ex.SqlErrorText.Contains("email_unique") Or _
            ex.SqlDbCode = -196 And ex.SqlErrorText.Contains("contact_email")
            _saveErrorText = "The email address specified is not unique; if the contact " & _
                "doesn't have a personal email address, please enter their 'group' email " & _
                "address in the 'Add Email' tab instead."
            ' The -2 result is distinct from an ordinary failed save; the caller can then show
            ' _saveErrorText.
            Return -2
        End Try
        AppObject.GetLogger.WriteLine("Contact Save: " & returnVal, LOG_SECTION)
        Return returnVal
    End Function

    Protected Overrides Function GetNewDetail2Report() As WeldaVan.DataWindow.DataStore
        ' The address report is loaded through the cache manager with retrieval arguments -1 and
        ' -1 and with the country values as a dependent section.
        Return AppObject.GetCacheManager.LoadCachedReport( _
                     New Configuration.CacheManager.LoadCachedReportParameters() With _
                         {.ReportName = "d_detail_address_contact", _
                          .DependantSections = New String() {"datavalues\country"}, _
                          .RetrievalArguments = New Object() {-1, -1}})
    End Function

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New WeldaVan.XmlApi.ContactB2C(AppObject)
    End Function

    Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
        Return New String() {"datavalues\role", "datavalues\user"}
    End Function

    Protected Overrides Function GetDetail2RetrievalArguments() As System.Collections.Generic.IEnumerable(Of Object)
        ' The address report is retrieved by this detail's object id together with "-1".
        Return New Object() {GetObjectId, "-1"}
    End Function

    ''' <summary>
    ''' Company, division and contact keys are checked in that order, and each is drawn only if it
    ''' is non-numeric or below 1. Only the contact number also becomes the object id.
    ''' </summary>
    Protected Overrides Sub SetPrimaryKeys()
        Dim pkey As String
        'SET COMPNO
        pkey = GetDetailReport.GetItem(1, "company_compno")
        AppObject.GetLogger.WriteLine("compno: " & pkey, LOG_SECTION)
        If Not IsNumeric(pkey) OrElse CInt(pkey) < 1 Then
            pkey = AppObject.GetPsSystem.GetNextPrimary("company")
            AppObject.GetLogger.WriteLine("GetNextPrimary for company: " & pkey)
            GetDetailReport().SetItem(1, "company_compno", pkey)
        End If

        'SET DIVNO
        pkey = GetDetailReport.GetItem(1, "division_divno")
        AppObject.GetLogger.WriteLine("divno: " & pkey, LOG_SECTION)
        If Not IsNumeric(pkey) OrElse CInt(pkey) < 1 Then
            pkey = AppObject.GetPsSystem.GetNextPrimary("division")
            AppObject.GetLogger.WriteLine("GetNextPrimary for division: " & pkey)
            GetDetailReport().SetItem(1, "division_divno", pkey)
        End If

        'SET CONTNO
        pkey = GetDetailReport.GetItem(1, "contact_contno")
        AppObject.GetLogger.WriteLine("contno: " & pkey, LOG_SECTION)
        If Not IsNumeric(pkey) OrElse CInt(pkey) < 1 Then
            pkey = AppObject.GetPsSystem.GetNextPrimary("contact")
            AppObject.GetLogger.WriteLine("GetNextPrimary for contact: " & pkey)
            GetDetailReport().SetItem(1, "contact_contno", pkey)
            SetObjectId(pkey, False)
        End If
    End Sub
End Class

Public Class ContactDetail
    Inherits BaseDetail

    Sub New()
        MyBase.New("contact")

    End Sub

    ''' <summary>
    ''' A new contact must sit under a division with a numeric id above 0, which is written to
    ''' contact_divno; otherwise a KeyNotFoundException is thrown.
    ''' </summary>
    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As WeldaVan.XmlApi.Ancestor)
        Dim divno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
        If IsNumeric(divno) AndAlso CInt(divno) > 0 Then
            GetDetailReport.SetItem(1, "contact_divno", divno)
        Else
            Throw New Collections.Generic.KeyNotFoundException("Failed to locate the parent division for this new contact")
        End If
    End Sub

    Public Overrides Sub CreateNew(ByVal parentAncestorDataStore As WeldaVan.XmlApi.Ancestor)
        MyBase.CreateNew(parentAncestorDataStore)

        Dim divno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
        AppObject.GetLogger.WriteLine("Parent Division Number: " & divno, LOG_SECTION)

        ' The address datastore is retrieved with "" and the parent division number. The retrieve
        ' result is only written to the log.
        _detail2Report = GetNewDetail2Report()
        Dim returnValue As Integer = _detail2Report.Retrieve("", divno)
        AppObject.GetLogger.WriteLine("Address retrieve: " & returnValue, LOG_SECTION)
    End Sub

    ''' <summary>
    ''' This follows the same order as ContactB2cDetail.Save: address first, then contact. It
    ''' differs in that it sets no owner defaults and copies the address number into contact_addrno
    ''' only.
    ''' </summary>
    Public Overrides Function Save(ByVal fullStates() As Sybase.DataWindow.DataWindowFullState) As Integer
        If fullStates.Count < 2 Then
            Throw New ArgumentException("FullStates should bave two items in the array when saving.")
        End If

        Dim addressDwds As DataStore = GetDetail2Report()
        addressDwds.SetFullState(fullStates(1))
        Dim addrno As String
        If addressDwds.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
            addrno = addressDwds.GetItem(1, "address_addrno")
            AppObject.GetLogger.WriteLine("Address: " & addrno, LOG_SECTION)
            If Not IsNumeric(addrno) OrElse CInt(addrno) < 1 Then
                addrno = AppObject.GetPsSystem.GetNextPrimary("address")
                AppObject.GetLogger.WriteLine("New Address: " & addrno, LOG_SECTION)
                addressDwds.SetItem(1, "address_addrno", addrno)
            End If
        End If

        Dim returnVal As Integer

        returnVal = addressDwds.Save(True)
        AppObject.GetLogger.WriteLine("Address Save: " & returnVal, LOG_SECTION)
        If returnVal < 1 Then Return returnVal

        Dim dwds As DataStore = GetDetailReport()
        dwds.SetFullState(fullStates(0))

        If dwds.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
            SetPrimaryKeys()
        End If

        'Set the addrno
        addrno = addressDwds.GetItem(1, "address_addrno")
        If dwds.GetItem(1, "contact_addrno") <> addrno Then
            AppObject.GetLogger.WriteLine("Setting contact addrno: " & addrno, LOG_SECTION)
            dwds.SetItem(1, "contact_addrno", addrno)
        End If
        Try
            returnVal = dwds.Save(True)
        Catch ex As Sybase.DataWindow.DbErrorException When (ex.SqlDbCode = -209 Or ex.SqlDbCode = -1091) And _
            ex.SqlErrorText.Contains("email_unique") Or _
            ex.SqlDbCode = -196 And ex.SqlErrorText.Contains("contact_email")
            _saveErrorText = "The email address specified is not unique; if the contact " & _
                "doesn't have a personal email address, please enter their 'group' email " & _
                "address in the 'Add Email' tab instead."
            Return -2
        End Try
        AppObject.GetLogger.WriteLine("Contact Save: " & returnVal, LOG_SECTION)
        Return returnVal
    End Function

    Protected Overrides Function GetNewDetail2Report() As WeldaVan.DataWindow.DataStore
        Return AppObject.GetCacheManager.LoadCachedReport( _
                     New Configuration.CacheManager.LoadCachedReportParameters() With _
                         {.ReportName = "d_detail_address_contact", _
                          .DependantSections = New String() {"datavalues\country"}, _
                          .RetrievalArguments = New Object() {-1, -1}})
    End Function

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New WeldaVan.XmlApi.Contact(AppObject)
    End Function

    Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
        Return New String() {"datavalues\role", "datavalues\user"}
    End Function

    Protected Overrides Function GetDetail2RetrievalArguments() As System.Collections.Generic.IEnumerable(Of Object)
        Return New Object() {GetObjectId, "-1"}
    End Function

    ''' <summary>
    ''' Only the contact number is drawn here, and it also becomes the object id. The division comes
    ''' from SetParentRecordIds.
    ''' </summary>
    Protected Overrides Sub SetPrimaryKeys()
        Dim pkey As String
        'SET CONTNO
        pkey = GetDetailReport.GetItem(1, "contact_contno")
        AppObject.GetLogger.WriteLine("contno: " & pkey, LOG_SECTION)
        If Not IsNumeric(pkey) OrElse CInt(pkey) < 1 Then
            pkey = AppObject.GetPsSystem.GetNextPrimary("contact")
            AppObject.GetLogger.WriteLine("GetNextPrimary for contact: " & pkey)
            GetDetailReport().SetItem(1, "contact_contno", pkey)
            SetObjectId(pkey, False)
        End If
    End Sub
End Class
End Namespace
