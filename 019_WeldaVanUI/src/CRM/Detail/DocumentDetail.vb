' Builds the document detail, a BaseDetail on the "document" section backed by an XmlApi.Document.
' Parent record numbers from the ancestor chain are copied into the first row of the detail
' report, and the current user is recorded; a division or a contact is required. A missing or
' non-positive document number is replaced by the next primary value for "document". That number
' also becomes the default original document number and the object id.
Imports WeldaVan.Data

Namespace CRM.Detail
Public Class DocumentDetail
    Inherits BaseDetail

    Public Sub New()
        MyBase.New("document")
    End Sub

    Protected Overrides Function GetDependantSections() As IEnumerable(Of String)
        Return New String(-1) {}
    End Function

    Protected Overrides Function GetNewDetailObject() As DetailObject
        Return New XmlApi.Document(AppObject)
    End Function

    Protected Overrides Sub SetParentRecordIds(parentAncestorDataStore As XmlApi.Ancestor)
        Dim parentDivisionId = parentAncestorDataStore.GetAncestorObjectIdByObjectType("division")
        Dim parentLeadDivisionId = parentAncestorDataStore.GetAncestorObjectIdByObjectType("contact")
        Dim divNotSet As Boolean
        AppObject.GetLogger().WriteLine("Division: " + parentDivisionId, LOG_SECTION)
        ' Each ancestor id is written only when it is numeric and above zero; an empty,
        ' non-numeric, zero or negative id leaves the column untouched.
        If IsNumeric(parentDivisionId) AndAlso CType(parentDivisionId, Integer) > 0 Then
            Me.GetDetailReport.SetItem(1, "document_divno", parentDivisionId)
        Else
            divNotSet = True
        End If
        AppObject.GetLogger().WriteLine("Contact: " + parentLeadDivisionId, LOG_SECTION)
        ' The contact id goes into document_contno. A document needs a division or a contact:
        ' division "0" with contact "" throws, while division "12" with contact "" sets only
        ' document_divno and continues.
        If IsNumeric(parentLeadDivisionId) AndAlso CType(parentLeadDivisionId, Integer) > 0 Then
            Me.GetDetailReport.SetItem(1, "document_contno", parentLeadDivisionId)
        Else
            If divNotSet Then
                Throw New KeyNotFoundException("Failed to locate the parent division for this new document")
            End If
        End If

        ' Lead, problem, quote, contract schedule, inventory and job links are optional; a missing
        ' one is simply skipped.
        Dim parentLeadId = parentAncestorDataStore.GetAncestorObjectIdByObjectType("lead")
        AppObject.GetLogger().WriteLine("Lead: " + parentLeadId, LOG_SECTION)
        If IsNumeric(parentLeadId) AndAlso CType(parentLeadId, Integer) > 0 Then
            Me.GetDetailReport.SetItem(1, "document_leadno", parentLeadId)
        Else
        End If

        Dim parentProblemId = parentAncestorDataStore.GetAncestorObjectIdByObjectType("problem")
        AppObject.GetLogger().WriteLine("Problem: " + parentProblemId, LOG_SECTION)
        If IsNumeric(parentProblemId) AndAlso CType(parentProblemId, Integer) > 0 Then
            Me.GetDetailReport.SetItem(1, "document_probno", parentProblemId)
        Else
        End If

        Dim parentQuoteId = parentAncestorDataStore.GetAncestorObjectIdByObjectType("quote")
        AppObject.GetLogger().WriteLine("Quote: " + parentQuoteId, LOG_SECTION)
        If IsNumeric(parentQuoteId) AndAlso CType(parentQuoteId, Integer) > 0 Then
            Me.GetDetailReport.SetItem(1, "document_quoteno", parentQuoteId)
        Else
        End If

        Dim parentScheduleId = parentAncestorDataStore.GetAncestorObjectIdByObjectType("contractschedule")
        AppObject.GetLogger().WriteLine("Contract Schedule: " + parentScheduleId, LOG_SECTION)
        If IsNumeric(parentScheduleId) AndAlso CType(parentScheduleId, Integer) > 0 Then
            Me.GetDetailReport.SetItem(1, "document_scheduleid", parentScheduleId)
        Else
        End If

        Dim parentInventoryId = parentAncestorDataStore.GetAncestorObjectIdByObjectType("inventory")
        AppObject.GetLogger().WriteLine("Inventory: " + parentInventoryId, LOG_SECTION)
        If IsNumeric(parentInventoryId) AndAlso CType(parentInventoryId, Integer) > 0 Then
            Me.GetDetailReport.SetItem(1, "document_inventoryid", parentInventoryId)
        Else
        End If

        Dim parentJobId = parentAncestorDataStore.GetAncestorObjectIdByObjectType("job")
        AppObject.GetLogger().WriteLine("Job: " + parentJobId, LOG_SECTION)
        If IsNumeric(parentJobId) AndAlso CType(parentJobId, Integer) > 0 Then
            Me.GetDetailReport.SetItem(1, "document_jobid", parentJobId)
        Else
        End If

        'default any associations
        GetDetailReport.SetItem(1, "document_user", AppObject.GetUserID())
    End Sub

    Protected Overrides Sub SetPrimaryKeys()
        Dim documentNo = GetDetailReport().GetItem(1, "document_documentno")
        AppObject.GetLogger().WriteLine("documentno: " + documentNo, LOG_SECTION)
        ' Runs only when the document has no usable number yet; a row already holding 42 keeps its
        ' number, original document and object id unchanged.
        If Not IsNumeric(documentNo) OrElse CType(documentNo, Integer) < 1 Then
            ' For a blank number, a next primary of 501 sets document_documentno to 501 and, if
            ' document_originaldoc is unset, sets that to 501 as well.
            documentNo = AppObject.GetPsSystem().GetNextPrimary("document")
            AppObject.GetLogger().WriteLine("New documentno: " + documentNo, LOG_SECTION)
            Me.GetDetailReport.SetItem(1, "document_documentno", documentNo)

            'if document originaldoc (renew field) not set, set default to same document number
            Dim originaldoc = GetDetailReport().GetItem(1, "document_originaldoc")
            If Not IsNumeric(originaldoc) OrElse CType(originaldoc, Integer) < 1 Then
                GetDetailReport.SetItem(1, "document_originaldoc", documentNo)
            End If

            GetDetailReport.SetItem(1, "document_documentno", documentNo)
            ' Makes the new number the detail's object id.
            SetObjectId(documentNo, False)
        End If
    End Sub
End Class
End Namespace
