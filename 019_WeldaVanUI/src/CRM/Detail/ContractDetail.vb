' Two detail types handle contracts and their schedules. A new contract must take its division
' from the parent chain and draws its own contract id. A schedule must take its contract from the
' parent chain. It also owns an address datastore, retrieved by the ancestor division, which Save
' writes before the schedule row so that the schedule can reference the saved address. Keys are
' drawn only when the current value is non-numeric or below 1, and the new key becomes the object
' id.
Imports WeldaVan.DataWindow

Namespace CRM.Detail
Public Class ContractDetail
    Inherits BaseDetail

    Sub New()
        MyBase.New("contract")
    End Sub

    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As XmlApi.Ancestor)
        ' A missing or non-positive division id throws KeyNotFoundException, so a contract is
        ' never created without a parent division.
        Dim divno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
        If IsNumeric(divno) AndAlso CInt(divno) > 0 Then
            GetDetailReport.SetItem(1, "contract_divno", divno)
        Else
            Throw New KeyNotFoundException("Failed to locate the parent division for this new contract")
        End If
    End Sub

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New XmlApi.Contract(AppObject)
    End Function

    Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
        Return New String() {"datavalues\contracttype"}
    End Function

    Protected Overrides Sub SetPrimaryKeys()
        Dim contractid As String = GetDetailReport.GetItem(1, "contract_contractid")
        AppObject.GetLogger.WriteLine("contractid: " & contractid, LOG_SECTION)
        If Not IsNumeric(contractid) OrElse CInt(contractid) < 1 Then
            ' The key is requested as "table.column", unlike the table-only names used for
            ' contacts and addresses.
            contractid = AppObject.GetPsSystem.GetNextPrimary("contract.contractid")
            AppObject.GetLogger.WriteLine("New contractid: " & contractid, LOG_SECTION)
            GetDetailReport().SetItem(1, "contract_contractid", contractid)
            SetObjectId(contractid, False)
        End If
    End Sub

End Class

Public Class ContractScheduleDetail
    Inherits BaseDetail

    Sub New()
        MyBase.New("contractschedule")
    End Sub

    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As XmlApi.Ancestor)
        ' The parent contract id goes into contractschedule_contractid; without a positive one,
        ' creation stops with KeyNotFoundException.
        Dim contno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("contract")
        If IsNumeric(contno) AndAlso CInt(contno) > 0 Then
            GetDetailReport.SetItem(1, "contractschedule_contractid", contno)
        Else
            Throw New KeyNotFoundException("Failed to locate the parent contract for this new contractschedule")
        End If
    End Sub

    Public Overrides Sub CreateNew(ByVal parentAncestorDataStore As XmlApi.Ancestor)
        MyBase.CreateNew(parentAncestorDataStore)

        ' The address is retrieved by the ancestor division, not by the parent contract.
        Dim divno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
        AppObject.GetLogger.WriteLine("Parent Division Number: " & divno, LOG_SECTION)

        _detail2Report = GetNewDetail2Report()
        Dim returnValue As Integer = _detail2Report.Retrieve("", divno)
        AppObject.GetLogger.WriteLine("Address retrieve: " & returnValue, LOG_SECTION)
    End Sub

    Public Overrides Function Save(ByVal fullStates() As Sybase.DataWindow.DataWindowFullState) As Integer
        ' Slot 0 holds the schedule state and slot 1 the address state, so fewer than two states
        ' throws before any save.
        If fullStates.Count < 2 Then
            Throw New ArgumentException("FullStates should bave two items in the array when saving.")
        End If

        Dim addressDwds As DataStore = GetDetail2Report()
        addressDwds.SetFullState(fullStates(1))
        Dim addrno As String
        ' Only a new address row gets a fresh number; an existing address keeps its number.
        If addressDwds.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
            addrno = addressDwds.GetItem(1, "address_addrno")
            AppObject.GetLogger.WriteLine("Address: " & addrno, LOG_SECTION)
            If Not IsNumeric(addrno) OrElse CInt(addrno) < 1 Then
                addrno = AppObject.GetPsSystem.GetNextPrimary("Address")
                AppObject.GetLogger.WriteLine("New Address: " & addrno, LOG_SECTION)
                addressDwds.SetItem(1, "address_addrno", addrno)
            End If
        End If

        Dim returnVal As Integer

        returnVal = addressDwds.Save(True)
        AppObject.GetLogger.WriteLine("Address Save: " & returnVal, LOG_SECTION)
        ' A failed address save is returned as it is, and the schedule is left unsaved.
        If returnVal < 1 Then Return returnVal

        Dim dwds As DataStore = GetDetailReport()
        dwds.SetFullState(fullStates(0))

        If dwds.GetRowStatus(1, Sybase.DataWindow.DataBuffer.Primary) = Sybase.DataWindow.RowStatus.NewModified Then
            SetPrimaryKeys()
        End If

        'Set the addrno
        addrno = addressDwds.GetItem(1, "address_addrno")
        ' The saved address number is written to the schedule's main address id only when it
        ' differs.
        If dwds.GetItem(1, "contractschedule_mainaddressid") <> addrno Then
            AppObject.GetLogger.WriteLine("Setting Contract Schedule main address id: " & addrno, LOG_SECTION)
            dwds.SetItem(1, "contractschedule_mainaddressid", addrno)
        End If

        ' No database error is caught here, so any exception from this save reaches the caller.
        returnVal = dwds.Save(True)
        AppObject.GetLogger.WriteLine("Contract Schedule Save: " & returnVal, LOG_SECTION)
        Return returnVal
    End Function

    Protected Overrides Function GetNewDetail2Report() As WeldaVan.DataWindow.DataStore
        Return AppObject.GetCacheManager.LoadCachedReport( _
                    New Configuration.CacheManager.LoadCachedReportParameters() With _
                        {.ReportName = "d_detail_address_contractschedule", _
                         .DependantSections = New String() {"datavalues\country"}, _
                         .RetrievalArguments = New Object() {-1, -1}})
    End Function

    Protected Overrides Function GetDetail2RetrievalArguments() As System.Collections.Generic.IEnumerable(Of Object)
        Return New Object() {GetObjectId, "-1"}
    End Function

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New WeldaVan.XmlApi.ContractSchedule(AppObject)
    End Function

    Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
        ' An empty array means no value sections are loaded for schedules.
        Return New String() {}
    End Function

    Protected Overrides Sub SetPrimaryKeys()
        Dim scheduleid As String = GetDetailReport.GetItem(1, "contractschedule_scheduleid")
        AppObject.GetLogger.WriteLine("scheduleid: " & scheduleid, LOG_SECTION)
        ' For example, a scheduleid of "" or "0" is replaced by the next
        ' contractschedule.scheduleid primary and becomes the object id.
        If Not IsNumeric(scheduleid) OrElse CInt(scheduleid) < 1 Then
            scheduleid = AppObject.GetPsSystem.GetNextPrimary("contractschedule.scheduleid")
            AppObject.GetLogger.WriteLine("New scheduleid: " & scheduleid, LOG_SECTION)
            GetDetailReport().SetItem(1, "contractschedule_scheduleid", scheduleid)
            SetObjectId(scheduleid, False)
        End If
    End Sub
End Class
End Namespace
