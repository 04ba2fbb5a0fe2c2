''' <summary>
''' Sales credit import: shares the sales invoice connection module but marks documents with a "-"
''' postfix, the credit type, posted only and a -1 value multiplier. Its target is the company's
''' rows whose invoiceno ends in "-".
''' </summary>
Public Class SalesCreditsImportItem
	Inherits TransactionsImportItem

	Public Sub New(app as App)
		MyBase.New(Database.ConnectionModule.SageSalesInvoicesFromTo, app)
		_docPostfix = "-"
		_docType = InvoiceHeader.DocType.Credit
		_postedOnly = true
		_valueMultiplier = -1
	End Sub

	Protected Overrides Function GetTargetReportWhereClause As WeldaVan.Database.WhereClause

		Dim ls_whereClause As String = "(opco = '" + Replace(OperatingCompany, "'", "''") + "' and invoiceno is not null) and " + 
                                        "right(invoiceno, 1) = '-'"

        Return New WeldaVan.Database.WhereClause(ls_whereClause)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Credits"
	End Function

End Class
