Imports WeldaVan.Import.Common

Partial Public Class MissingCustomerImportItem
    ''' <summary>
    ''' Adds the Sage contacts of the division row's ledger (d_list_sage_contacts over the Sage connection) to the
    ''' new division: one CRM contact per named Sage contact. An e-mail another CRM contact already holds is kept as
    ''' an additional e-mail of the new contact (DuplicateEmailHandler). Returns 1, or -1 when a contact fails to save.
    ''' </summary>
    Public Overrides Function ImportContacts(ai_row As Integer) As Long
        Dim ls_ledger As String = Division.GetItem(ai_row, GetLedgerColumnName())
        SageContactsReport.SetTransaction(SageConnection.GetTransactionObject())
        If SageContactsReport.Retrieve(ls_ledger) < 1 Then
            OnMessage("There are no contacts for ledger '" & ls_ledger & "'.")
            Return 1
        End If

        For i As Integer = 1 To SageContactsReport.RowCount
            Dim ls_name As String = Trim(SageContactsReport.GetItem(i, "contact_name"))
            If ls_name = "" Then Continue For
            Dim ls_title As String = "", ls_forename As String = "", ls_surname As String = ""
            SplitName(ls_name, ls_title, ls_forename, ls_surname)

            Dim li_row As Integer = Contact.NewRecord()
            Contact.SetItem(li_row, "contact_contno", CStr(AppObject.GetPsSystem().GetNextPrimary("contact")))
            Contact.SetItem(li_row, "contact_divno", Division.GetItem(ai_row, "division_divno"))
            Contact.SetItem(li_row, "contact_addrno", Division.GetItem(ai_row, "division_addrno"))
            Contact.SetItem(li_row, "contact_title", ls_title)
            Contact.SetItem(li_row, "contact_forename", ls_forename)
            Contact.SetItem(li_row, "contact_surname", ls_surname)
            Contact.SetItem(li_row, "contact_primephone", SageContactsReport.GetItem(i, "telephone"))
            Contact.SetItem(li_row, "contact_rolecd", GetIntegrationItemSettings().RoleCode.Key)
            Contact.SetItem(li_row, "contact_statusflag", If(GetIntegrationItemSettings().MarkAsQuarantine, "Q", "A"))

            Dim ls_email As String = Trim(SageContactsReport.GetItem(i, "e_mail"))
            If ls_email <> "" AndAlso AppObject.GetConnectionFactory().GetConnectionManager().ExecuteScalar("select count(*) from dba.contact where email = ?", ls_email) > 0 Then
                DuplicateEmailHandler(li_row, ls_email, ls_ledger, i)
            Else
                If ls_email <> "" Then Contact.SetItem(li_row, "contact_email", ls_email)
                If Contact.Save(True) <> 1 Then Return -1
            End If
        Next
        Return 1
    End Function
End Class
