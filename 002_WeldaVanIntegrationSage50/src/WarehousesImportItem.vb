Public Class WarehousesImportItem

	Inherits BatchIntegrationItem

	Public Sub New(ao_connectionModule As WeldaVan.Database.ConnectionModule, app As WeldaVan.App)
		MyBase.New(app)
	End Sub

	''' <summary>
	''' ISSUE: 15/08/2011
	'''
	''' The Sage data structure does not contain a warehouse table, even though it supports many warehouses
	''' for multi-location stocked products.
	'''
	''' Instead, the WarehouseCode is held on the Stock table where the code is entered on the Stock table.
	'''
	''' In the Power Sales system, we support warehouses outside of the stock item.
	'''
	''' I have catered for this issue by introducing the concept of a 'Main Warehouse' that is added to
	''' the system if it is not already present.  This is because the base module would throw an error as a
	''' warehouse would not exist on the system.
	'''
	''' </summary>
	Public Overrides Sub Start()

		' ON EXISTING UPDATE overwrites a MAIN row already present for this company instead of
		' failing on the duplicate, so Start can run repeatedly. Only the operating company is a
		' bound parameter.
		Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteNonQuery("INSERT INTO dba.warehouse(opco, warehousecode, warehousename, cataloguecode) ON EXISTING UPDATE VALUES( ?, 'MAIN', 'Main Warehouse', 'SYSTEM');", New Object() {Me.OperatingCompany})
		Me.OnMessage("Inserted MAIN warehouse.")
	End Sub


	Public Overrides Function GetTitle() As String
		Return "Warehouses"

	End Function


End Class
