' Defines the Sage audit header import item: paired source and target DataStore definitions loaded
' from the shared library location, bound to the source and target app objects respectively, with
' catalogue priority checks switched off.
Imports WeldaVan.DataWindow

Public Class AuditHeaderImportItem
	Inherits SageImportItem

	Public Sub New(ao_connectionModule As Database.ConnectionModule, App As App)
		MyBase.New(ao_connectionModule, App)
		PerformCataloguePriorityChecks = false
	End Sub

	Public Overrides Function GetNewSourceReport() As DataStore

		Return New DataStore("d_accimp_sage_audit_header_source", SageImportItem.GetLibraryLocation(), GetSourceAppObject())
	End Function

	Public Overrides Function GetNewTargetReport() As DataStore

		Return New DataStore("d_accimp_sage_audit_header_target", SageImportItem.GetLibraryLocation(), GetTargetAppObject())
	End Function

	Public Overrides Function GetTitle() As String
		Return "Audit Header"
	End Function

End Class
