' Prepares and keys job records. A new job copies up to five ancestor ids into its row, and each
' id is written only if it is numeric and above 0. It also records the current user as job_user.
' Creation throws only when neither a division nor a contact ancestor has a positive id. The job
' id is drawn from GetNextPrimary when missing.
Namespace CRM.Detail
Public Class JobDetail
    Inherits UI.CRM.Detail.BaseDetail

    Sub New()
        MyBase.New("job")
    End Sub

    Protected Overrides Sub SetParentRecordIds(ByVal parentAncestorDataStore As XmlApi.Ancestor)
        Dim divno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
        Dim contno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("contact")

        ' The flag is set when no usable division is found and is checked after the contact
        ' lookup, so the job needs at least one of the two ids.
        Dim valid As Boolean
        AppObject.GetLogger.WriteLine("Division: " & divno, LOG_SECTION)
        If IsNumeric(divno) AndAlso CInt(divno) > 0 Then
            GetDetailReport.SetItem(1, "job_divno", divno)
        Else
            valid = True
        End If
        AppObject.GetLogger.WriteLine("Contact: " & contno, LOG_SECTION)
        If IsNumeric(contno) AndAlso CInt(contno) > 0 Then
            GetDetailReport.SetItem(1, "job_contno", contno)
        Else
            ' For example, divno "" with contno "55" sets only job_contno and does not throw. When
            ' both ids are missing, a KeyNotFoundException is thrown.
            If valid Then
                Throw New KeyNotFoundException("Failed to locate the parent division for this new job")
            End If
        End If

        ' The lead, problem and quote ancestors are optional; when an id is absent or not
        ' positive, its column is left as it is.
        Dim leadno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("lead")
        AppObject.GetLogger.WriteLine("Lead: " & leadno, LOG_SECTION)
        If IsNumeric(leadno) AndAlso CInt(leadno) > 0 Then
            GetDetailReport.SetItem(1, "job_leadno", leadno)
        Else

        End If

        Dim problemno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("problem")
        AppObject.GetLogger.WriteLine("Problem: " & problemno, LOG_SECTION)
        If IsNumeric(problemno) AndAlso CInt(problemno) > 0 Then
            GetDetailReport.SetItem(1, "job_probno", problemno)
        Else

        End If

        Dim quoteno As String = parentAncestorDataStore.GetAncestorObjectIdByObjectType("quote")
        AppObject.GetLogger.WriteLine("Quote: " & quoteno, LOG_SECTION)
        If IsNumeric(quoteno) AndAlso CInt(quoteno) > 0 Then
            GetDetailReport.SetItem(1, "job_quoteno", quoteno)
        Else

        End If

        ' The current user id is written on every call, whatever ancestors were found.
        GetDetailReport().SetItem(1, "job_user", AppObject.GetUserID)
    End Sub

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New XmlApi.Job(AppObject)
    End Function

    Protected Overrides Function GetDependantSections() As System.Collections.Generic.IEnumerable(Of String)
        Return New String() {"datavalues\inventorystatus", "datavalues\inventorymanufacturer", "inventorytype"}
    End Function

    ''' <summary>
    ''' The key drawn here is the job id, and it also becomes the object id.
    ''' </summary>
    Protected Overrides Sub SetPrimaryKeys()
        Dim objectid As String = GetDetailReport.GetItem(1, "job_jobid")
        AppObject.GetLogger.WriteLine("jobid: " & objectid, LOG_SECTION)
        ' An id of "" or "0" is replaced; an existing positive id is kept and the object id is not
        ' reset.
        If Not IsNumeric(objectid) OrElse CInt(objectid) < 1 Then
            objectid = AppObject.GetPsSystem.GetNextPrimary("job.jobid")
            AppObject.GetLogger.WriteLine("New jobid: " & objectid, LOG_SECTION)
            GetDetailReport().SetItem(1, "job_jobid", objectid)
            SetObjectId(objectid, False)
        End If
    End Sub
End Class
End Namespace
