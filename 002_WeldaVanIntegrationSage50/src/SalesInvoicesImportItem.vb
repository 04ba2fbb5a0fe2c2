''' <summary>
''' Sales invoice import on the same connection module as credits, with no postfix, the invoice
''' type, posted only and multiplier 1. Its target excludes invoiceno values ending in "-", which
''' leaves those rows to the credit item.
''' </summary>
Public Class SalesInvoicesImportItem
	Inherits TransactionsImportItem

	Public Sub New(app as App)
		MyBase.New(Database.ConnectionModule.SageSalesInvoicesFromTo,  app)
		_docPostfix = ""
		_docType = InvoiceHeader.DocType.Invoice
		_postedOnly = true
		_valueMultiplier = 1
	End Sub

	Protected Overrides Function GetTargetReportWhereClause As WeldaVan.Database.WhereClause
		Dim ls_whereClause As String = "(opco = '" + Replace(OperatingCompany, "'", "''") + "' and invoiceno is not null) and " +
										 "right(invoiceno, 1) <> '-'"
		Return New WeldaVan.Database.WhereClause(ls_whereClause)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Invoices"
	End Function

End Class
