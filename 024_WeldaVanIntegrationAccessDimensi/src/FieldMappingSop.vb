' Holds one field mapping for an operating company: a "table.column" target plus a source that is
' a database column, a literal value or a column of a named report. The constructor splits the
' dotted strings once, according to the mapping type, into read-only properties. The Get methods
' then build lower-case "table_column" names from those properties. Equality looks only at company
' and target, so two mappings of different sources to one target are equal.
Imports WeldaVan.DataWindow

Public Class FieldMappingSop

#Region "Public Read-Only Properties"

	Public ReadOnly Property MappingType As MappingType

	Public ReadOnly Property SourceReport As DataStore

	Public ReadOnly Property SourceStaticValue As String

	Public ReadOnly Property SourceTable As String

	Public ReadOnly Property SourceColumn As String

	Public ReadOnly Property TargetTable As String

	Public ReadOnly Property TargetColumn As String

#End Region

#Region "Private Properties"

	Private ReadOnly Property TargetField As String

	Private ReadOnly Property Opco As String

#End Region

#Region "Constructor"

	Public Sub New(ByVal opco_code As String, ByVal mappingType As MappingType, ByVal source As String, ByVal target As String)

		Me._Opco = opco_code

		Me._MappingType = mappingType

		Me._TargetField = target

		' Chr(46) is the period character. The target must contain one, or targetSplit(1) throws.
		' For example, "orders.total" gives table "orders" and column "total", and any part after
		' a second period is dropped.
		Dim targetSplit() As String = target.Split(Chr(46))

		Me._TargetTable = targetSplit(0)

		Me._TargetColumn = targetSplit(1)

		Select Case mappingType

			Case MappingType.DatabaseValue
				Dim sourceSplit() As String = source.Split(Chr(46))
				' A three-part source such as "db.orders.qty" drops the first part, giving table
				' "orders" and column "qty".
				If sourceSplit.Length = 3 Then
					Me._SourceTable = sourceSplit(1)
					Me._SourceColumn = sourceSplit(2)
				Else
					Me._SourceTable = sourceSplit(0)
					Me._SourceColumn = sourceSplit(1)
				End If
			Case MappingType.StaticValue
				Me._SourceStaticValue = source
			Case MappingType.ReportColumn
				' The first part names the report loaded into the DataStore and the second part is
				' its column. SourceTable stays empty, so the report column is the column alone.
				Dim sourceSplit() As String = source.Split(Chr(46))
				Me._SourceColumn = sourceSplit(1)
				Try
					Me._SourceReport = New DataStore(sourceSplit(0))
				Catch ex As ArgumentNullException
					' An ArgumentNullException from the DataStore constructor is rethrown as a
					' general exception that names the report.
					Throw New Exception($"Report {sourceSplit(0)} not found")
				End Try
			Case Else
				Throw New Exception("Invalid mapping type: " & mappingType)

		End Select

	End Sub

#End Region

#Region "Methods"

	Public Function GetSourceReportColumn() As String
		' For example, table "Orders" with column "Qty" gives "orders_qty", and with no table it
		' gives just "qty".
		If String.IsNullOrWhiteSpace(Me.SourceTable) Then
			Return Me.SourceColumn.ToLower()
		Else
			Return (Me.SourceTable & "_" & Me.SourceColumn).ToLower()
		End If
	End Function

	Public Function GetTargetReportColumn() As String
		Return (Me.TargetTable & "_" & Me.TargetColumn).ToLower()
	End Function


	Public Function GetSourceName() As String
		' A non-blank static value wins and is returned unchanged, with no lower-casing.
		If String.IsNullOrWhiteSpace(Me.SourceStaticValue) = False Then
			Return Me.SourceStaticValue
		ElseIf String.IsNullOrWhiteSpace(Me.SourceTable) Then
			Return Me.SourceColumn.ToLower()
		Else
			Return (Me.SourceTable & "_" & Me.SourceColumn).ToLower()
		End If
	End Function

#End Region

#Region "Overrides"

	Public Overrides Function Equals(obj As Object) As Boolean
		If obj.GetType().Equals(Me.GetType()) = False Then
			Return False
		Else
			Dim other As FieldMappingSop = DirectCast(obj, FieldMappingSop)
			Return Me.Opco.Equals(other.Opco) AndAlso Me.TargetField.Equals(other.TargetField)
		End If
	End Function

#End Region

End Class
