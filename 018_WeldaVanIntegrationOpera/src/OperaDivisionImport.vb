Imports WeldaVan.Import.Common

''' <summary>
''' Missing customers: a company, address and division for each CRM sales ledger without one (015's division
''' import), with the contact named on the Opera sales ledger record (sname.sn_contac) as its contact.
''' </summary>
Public Class OperaDivisionCustomerImport
    Inherits DivisionImportItem

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetLedgerType() As DivisionImportLedger
        Return DivisionImportLedger.Customer
    End Function

    Public Overrides Function ImportContacts(ai_row As Integer) As Long
        Dim ls_ledger As String = Division.GetItem(ai_row, GetLedgerColumnName())
        Dim ls_name As String
        Using cm = AppObject.GetConnectionFactory().GetConnectionManager(OperatingCompany, Database.ConnectionModule.SalesLedger)
            ls_name = Trim(CStr(If(cm.ExecuteScalar("SELECT sn_contac FROM sname WHERE sn_account = ?", ls_ledger), "")))
        End Using
        If ls_name = "" Then
            OnMessage("There are no contacts for ledger '" & ls_ledger & "'.")
            Return 1
        End If

        Dim ls_title As String = "", ls_forename As String = "", ls_surname As String = ""
        SplitName(ls_name, ls_title, ls_forename, ls_surname)
        Dim li_row As Integer = Contact.NewRecord()
        Contact.SetItem(li_row, "contact_contno", CStr(AppObject.GetPsSystem().GetNextPrimary("contact")))
        Contact.SetItem(li_row, "contact_divno", Division.GetItem(ai_row, "division_divno"))
        Contact.SetItem(li_row, "contact_addrno", Division.GetItem(ai_row, "division_addrno"))
        Contact.SetItem(li_row, "contact_title", ls_title)
        Contact.SetItem(li_row, "contact_forename", ls_forename)
        Contact.SetItem(li_row, "contact_surname", ls_surname)
        Contact.SetItem(li_row, "contact_rolecd", GetIntegrationItemSettings().RoleCode.Key)
        Contact.SetItem(li_row, "contact_statusflag", If(GetIntegrationItemSettings().MarkAsQuarantine, "Q", "A"))
        Return If(Contact.Save(True) = 1, 1, -1)
    End Function
End Class

''' <summary>
''' Missing suppliers: a company, address and division for each CRM purchase ledger without one; suppliers bring
''' no contacts (as the other integrations' supplier imports).
''' </summary>
Public Class OperaDivisionSupplierImport
    Inherits DivisionImportItem

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Overrides Function GetLedgerType() As DivisionImportLedger
        Return DivisionImportLedger.Supplier
    End Function

    Public Overrides Function ImportContacts(ai_row As Integer) As Long
        Return 1
    End Function
End Class
