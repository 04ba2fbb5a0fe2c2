''' <summary>
''' Supplies the sales-ledger specifics to the generic user-defined-field import: the WeldaVan table
''' sledger, its extra table sledger_xtra and key sledgerid, matched over the Exchequer connection
''' to customer accounts keyed by acCode. Mapped fields are named from each mapping row's table and
''' field, and the mapping DataWindow depends on which mapping table exists.
''' </summary>
Public Class SalesLedgerXtraUDFImportItem : Inherits UserDefinedFieldsImportItem(Of Enterprise04.IAccount)
#Region "P R O P E R T I E S"
	Protected Overrides ReadOnly Property TableName As String
		Get
			Return "sledger"
		End Get
	End Property

	Protected Overrides ReadOnly Property XtraTableName As String
		Get
			Return "sledger_xtra"
		End Get
	End Property

	Protected Overrides ReadOnly Property OpCoColumnName As String
		Get
			Return "opco"
		End Get
	End Property
#End Region

	Public Sub New(appObject As App)
		MyBase.New(appObject)
	End Sub

	Protected Overrides Function GetCrmPrimaryKeyColumn() As String
		Return "sledgerid"
	End Function

	Protected Overrides Function GetExchPrimaryKeyColumn() As String
		Return "acCode"
	End Function

	Protected Overrides Function GetConnectionModule() As Database.ConnectionModule
		Return Database.ConnectionModule.Exchequer
	End Function

	Public Overrides Function GetTitle() As String
		Return "Sales Ledgers (UDF)"
	End Function

	Protected Overrides Function GetNewExchequerObject() As Object
		Dim ao_customer As Object = Me.ExchequerToolkit.Customer
		' Index 0 is set on the customer object before it is returned, so FindFirstRecord's
		' GetFirst walks that index.
		ao_customer.index = 0

		Return ao_customer
	End Function

	Protected Overrides Function GetConfigTableColumns() As List(Of String)
		Dim list = MyBase.GetConfigTableColumns()
		list.Add(Me.MapToTable)

		Return list
	End Function

	''' <summary>
	''' Example: table sledger_xtra and field notes give sledger_xtra_notes.
	''' </summary>
	Protected Overrides Function GetCrmField(ao_report As DataWindow.DataStore, ai_row As Integer) As String
		Return ao_report.GetItem(ai_row, Me.MapToTable) + "_" & ao_report.GetItem(ai_row, MapToField)
	End Function

	Protected Overrides Function FindFirstRecord(ao_object As Enterprise04.IAccount) As Integer
		Return ao_object.GetFirst
	End Function

	Protected Overrides Function GetMappingsReport() As String

		Using lo_sa_table As New Database.SqlAnywhere.Table(Me.AppObject)

			' Uses the int_udfmapping report when that table exists, and the alternative mapping
			' report otherwise.
			If lo_sa_table.DoesTableExist("int_udfmapping") Then
				Return "d_accimp_exch_udf_int_udfmapping_by_tablename"
			Else
				Return "d_accimp_exch_udf_x_rber_exch_mapping_by_tablename"
			End If

		End Using
	End Function
End Class
