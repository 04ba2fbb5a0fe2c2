Namespace Common


''' <summary>
''' NotSet is 0, the value an unassigned field of this type holds.
''' </summary>
Public Enum DivisionImportLedger
	NotSet = 0
	Sales = 1
	Purchase = 2
	' The names the integrations use for the two ledgers.
	Customer = Sales
	Debtor = Sales
	Supplier = Purchase
	Creditor = Purchase
End Enum

End Namespace
