' Defines the Sage audit split import item by naming its source and target DataStore definitions
' in the shared library location and its title, and switches catalogue priority checks off.
Imports WeldaVan.DataWindow

Public Class AuditSplitImportItem
	Inherits SageImportItem

	Public Sub New(ao_connectionModule As Database.ConnectionModule, app As App)
		MyBase.New(ao_connectionModule, app)
		PerformCataloguePriorityChecks = false
	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore

		Return New DataStore("d_accimp_sage_audit_split_source", SageImportItem.GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore

		Return New DataStore("d_accimp_sage_audit_split_target", SageImportItem.GetLibraryLocation(), GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Audit Split"
	End Function

End Class
