' Defines the Sage purchase order import item with paired library DataStore definitions and
' transaction from/to settings. It also substitutes the delivery date when a row has no due date.
Imports WeldaVan.DataWindow

Public Class PurchaseOrdersImportItem
	Inherits SageImportItem

	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		PerformCataloguePriorityChecks = false
	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore

		Return New DataStore("d_accimp_sage_purchaseorder_source", SageImportItem.GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore

		Return New DataStore("d_accimp_sage_purchaseorder_target", SageImportItem.GetLibraryLocation(), GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Purchase Orders"
	End Function

	''' <summary>
	''' Only inv_duedate is altered. When its value is empty, all spaces or Nothing (Trim gives ""
	''' for Nothing), the row's deliverydate is returned instead; a non-blank due date comes back
	''' untrimmed. All other columns pass straight to the base.
	''' </summary>
	Protected Overrides Function GetSourceColumnValue(ai_sourceRow As Integer, as_column As String) As String
		Dim ls_value As String
		Select Case as_column
			Case "inv_duedate"
				ls_value = MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
				If trim(ls_value) = "" then
					ls_value = MyBase.GetSourceColumnValue(ai_sourceRow, "deliverydate")
				End If
				return ls_value
			Case Else
				Return MyBase.GetSourceColumnValue(ai_sourceRow, as_column)
		End Select
	End Function


	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings

		Return New TransactionsFromToImportItemSettings(AppObject)
	End Function

End Class
