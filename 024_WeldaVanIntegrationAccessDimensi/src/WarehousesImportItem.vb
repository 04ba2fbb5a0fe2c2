' Configures the warehouse import keyed by customsort, with both reports declared presorted. It
' chooses a basic or a full source report depending on whether the operating company uses a
' consolidated warehouse. Warehouses missing from the source are flagged obsolete in dba.warehouse
' rather than deleted.
Imports WeldaVan.Database
Imports WeldaVan.DataWindow
Imports WeldaVan.Import
Imports WeldaVan.Integration

Public Class WarehousesImportItem

	Inherits AccessImportItem

#Region "Constructor"

	Public Sub New(ByVal appObject As App, ByVal ao_connectionModule As ConnectionModule)

		MyBase.New(appObject, ao_connectionModule)

		'Dimensions CRM does not sort by warehouse code
		Me.PerformCataloguePriorityChecks = False
		'Warehouse code is not alpha numeric
		Me.SetTargetPrimaryKeys("customsort")

	End Sub

#End Region

#Region "Overridden Methods"

	Public Overrides Function GetNewSourceReport() As DataWindow.DataStore
		' A consolidated-warehouse company reads the basic source report; every other company
		' reads the full one.
		If AccessFunctions.UseConsolidatedWarehouse(Me.AppObject, Me.OperatingCompany) Then
			Return New DataWindow.DataStore("d_accimp_dimensions_warehouse_basic_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
		Else
			Return New DataWindow.DataStore("d_accimp_dimensions_warehouse_source", AccessFunctions.GetLibraryLocation(), Me.AppObject)
		End If
	End Function

	'Sorted by warehouse code = customsort
	Protected Overrides ReadOnly Property SourceAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	'Already sorted by customsort
	Protected Overrides ReadOnly Property TargetAlreadySorted As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides Function GetNewTargetReport() As DataWindow.DataStore
		Return New DataWindow.DataStore("d_accimp_dimensions_warehouse_target", AccessFunctions.GetLibraryLocation(), Me.AppObject)
	End Function

	Public Overrides Function GetTitle() As String
		Return "Warehouses"
	End Function

	Protected Overrides Function CanDeleteRow(ai_targetRow As Integer) As Boolean
		'Set warehouses as obsolete
		If MyBase.CanDeleteRow(ai_targetRow) = False Then
			Return False
		End If
		Dim targetProdType As String = MyBase.TargetReport.GetItem(ai_targetRow, "obsolete")
		If targetProdType = "1" Then
			'Already obsolete, do not delete or update
			Return False
		End If
		'Update (obsolete)
		Dim targetKey As String = MyBase.TargetReport.GetItem(ai_targetRow, "warehousecode")
		Dim sqlString As String = "update dba.warehouse set obsolete = 1 where opco = ? and warehousecode = ?"
		' This table filters on the opco column, unlike proditem's opco_code. Every path returns
		' False, so the base class never deletes a warehouse row.
		MyBase.AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(sqlString, OperatingCompany, targetKey)
		Return False
	End Function

#End Region

End Class
