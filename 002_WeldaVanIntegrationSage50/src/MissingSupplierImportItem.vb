' Imports missing suppliers on the creditor ledger and skips the contact step.
Imports WeldaVan.Import.Common

Public Class MissingSupplierImportItem
    Inherits DivisionImportItem

    Public Sub New(app As App)
        MyBase.New(app)
    End Sub

    Public Overrides Function GetLedgerType() As DivisionImportLedger
        Return DivisionImportLedger.Creditor
    End Function

    ''' <summary>
    ''' Returns 1 without touching the row, so no supplier contacts are imported.
    ''' </summary>
    Public Overrides Function ImportContacts(ai_row As Integer) As Long
        'Do nothing for contacts
        Return 1
    End Function

End Class
