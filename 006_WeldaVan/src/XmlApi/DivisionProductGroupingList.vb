Imports PB = Sybase.PowerBuilder

Namespace XmlApi
	''' <summary>
	''' The type of list which contains a list of product grouping from division.
	''' </summary>
	Public Class DivisionProductGroupingList
		Inherits ListObject
		''' <summary>
		''' Initializes a new instance of the <see cref="DivisionProductGroupingList"/> class.
		''' </summary>
		Public Sub New()
			' The parameterless constructor is the one COM clients use, and it binds the list to
			' App.SharedInstance. Use the other overload to attach a specific application object.
			MyClass.New(App.SharedInstance)
		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="DivisionProductGroupingList"/> class.
		''' </summary>
		Public Sub New(appObject as App)
			' AppObject set here is what GetNewInternalObject later uses to reach the object
			' factory.
			MyBase.New(appObject)

		End Sub

		''' <summary>
		''' Clear all data in list.
		''' </summary>
		''' <returns>Returns 1 if successful.</returns>
		Public Overrides Function ClearData() As Integer
			' The overrides from here to SetSqlSelect add no behaviour. Each passes its arguments
			' to ListObject unchanged, so they follow whatever the base does.
			Return MyBase.ClearData()

		End Function

		''' <summary>
		''' Returns the string value of a column value. User may specify either column name or number.
		''' </summary>
		''' <param name="row">1 based row index to get value from.</param>
		''' <param name="column">Name of column to retrieve item from.</param>
		''' <returns></returns>
		Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
			' Row is 1 based, so the first row is 1, not 0. Out of range rows are left to the base
			' to handle.
			Return MyBase.GetItem(row, column)

		End Function

		''' <summary>
		''' Returns the DateTime value of a column value. User may specify either column name or number.
		''' </summary>
		''' <param name="row">1 based row index to get value from.</param>
		''' <param name="column">Name of column to retrieve item from.</param>
		''' <returns></returns>
		Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
			Return MyBase.GetItemDateTime(row, column)

		End Function

		''' <summary>
		''' Returns the Client Formatted string value of a column value. User may specify either column name or number.
		''' </summary>
		''' <param name="row">1 based row index to get value from.</param>
		''' <param name="column">Name of column to retrieve item from.</param>
		''' <returns></returns>
		Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
			Return MyBase.GetItemFormatted(row, column)

		End Function

		''' <summary>
		''' Returns the Double value of a column value. User may specify either column name or number.
		''' </summary>
		''' <param name="row">1 based row index to get value from.</param>
		''' <param name="column">Name of column to retrieve item from.</param>
		''' <returns></returns>
		Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
			Return MyBase.GetItemNumber(row, column)

		End Function

		''' <summary>
		''' Returns the string value of a column value. User may specify either column name or number.
		''' Alternate colon, semicolon, carriage return and linefeed are the ALT+ 58, 59, 13 and 10.
		''' </summary>
		''' <param name="row">1 based row index to get value from.</param>
		''' <param name="column">Name of column to retrieve item from.</param>
		''' <returns></returns>
		Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
			Return MyBase.GetItemUrlEnc(row, column)

		End Function

		''' <summary>
		''' Serialize list data to xml.
		''' </summary>
		''' <returns></returns>
		Public Overrides Function GetXml() As String
			Return MyBase.GetXml()

		End Function

		''' <summary>
		''' Read only access to the objects XML schema (DTD).
		''' </summary>
		''' <returns>The XML schema.</returns>
		Public Overrides Function GetXmlDtd() As String
			Return MyBase.GetXmlDtd()
		End Function

		''' <summary>
		''' Returns the number of rows in the list.
		''' </summary>
		''' <returns></returns>
		Public Overrides Function RowCount() As Integer
			Return MyBase.RowCount()

		End Function

		''' <summary>
		''' Sets list data from given xml.
		''' </summary>
		''' <param name="xml">Xml to deserialize into list.</param>
		Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
			Return MyBase.SetSourceXml(xml)

		End Function

		''' <summary>
		''' Saves DataWindow data to a file.
		''' </summary>
		''' <param name="filename">File to save to.</param>
		''' <param name="savetype">Style of data to save. 0 = DataWindow native, 1 = CommaSeparatedValues, 2 = Xml, 
		''' 3 = FilteredXml (Retrieve results), 4 = FilteredXml (Update results).</param>
		''' <param name="includecolumnheaders">Whether to include column headers in file.</param>
		''' <returns>Returns 1 if successful.</returns>
		Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
			Return MyBase.SaveAs(filename, savetype, includecolumnheaders)

		End Function

		''' <summary>
		''' Frees memory used by list.
		''' </summary>
		Public Shadows Sub Dispose()
			' This is Shadows, not Overrides, so a call made through a ListObject reference goes
			' to the base Dispose and skips this one. That is harmless while it only delegates,
			' but cleanup added here would be missed in that case.
			MyBase.Dispose()

		End Sub

		''' <summary>
		''' Add column specific select criteria.
		''' </summary>
		''' <param name="field">Column name to add to select criteria.</param>
		''' <param name="value">Value to assign to field criteria.</param>
		''' <param name="matchtype">0 = Match exact, 1 = Match Beginning, 2 = Match containing</param>
		''' <returns>Always returns 1</returns>
		Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
			' Criteria added here are kept until ClearSelectCriteria restores the default sql.
			' Repeated calls add to the list rather than replacing it.
			Return MyBase.AddSelectCriteria(field, value, matchtype)

		End Function

		''' <summary>
		''' Add select criteria to default sql select statement.
		''' </summary>
		''' <param name="sql">Sql to append to select statement.</param>
		''' <returns>Always returns 1</returns>
		Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
			' The text is appended to the select exactly as given, so it must already be valid sql
			' for that statement.
			Return MyBase.AddSelectCriteriaSql(sql)

		End Function

		''' <summary>
		''' Clears select criteria list and restores default sql to data source.
		''' </summary>
		''' <returns>Always returns 1</returns>
		Public Overrides Function ClearSelectCriteria() As Integer
			Return MyBase.ClearSelectCriteria()

		End Function

		''' <summary>
		''' Returns the SqlSelect for the data source and the criteria set with by AddSelectCriteriaSql.
		''' </summary>
		''' <returns>Sql select as string.</returns>
		Public Overrides Function GetSqlSelect() As String
			Return MyBase.GetSqlSelect

		End Function

		''' <summary>
		''' Fills list object with data from db.
		''' </summary>
		''' <returns>Number of rows retrieved.</returns>
		Public Overrides Function Retrieve() As Integer
			Return MyBase.Retrieve()

		End Function

		''' <summary>
		''' Returns the active filter.
		''' </summary>
		''' <returns>Active filter as string.</returns>
		Public Overrides Function GetFilter() As String
			Return MyBase.GetFilter()

		End Function

		''' <summary>
		''' Sets a filter on the list.
		''' </summary>
		''' <param name="filter">The filter expression to apply.</param>
		''' <returns>Always returns 1</returns>
		Public Overrides Function SetFilter(ByVal filter As String) As Integer
			Return MyBase.SetFilter(filter)

		End Function

		''' <summary>
		'''  Changes default sql to data source.
		''' </summary>
		''' <param name="sql">Select sql to use for data source.</param>
		''' <returns>Always returns 1</returns>
		Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
			Return MyBase.SetSqlSelect(sql)
		End Function

		Protected Overrides Function GetNewInternalObject() As Object
			' This is where the list gets its backing object from AppObject.ObjectFactory. It is
			' the one member that makes this list differ from DivisionProductGroupList, apart from
			' the setters below.
			Return AppObject.ObjectFactory.getdivproditemgroupinglist()

		End Function

		''' <summary>
		''' Saves all updates to this list to db.
		''' </summary>
		''' <param name="autoCommit">Whether to automatically commit transaction.</param>
		''' <returns>1 if successful.</returns>
		Public Function Save(ByVal autoCommit As Boolean) As Integer
			' When autoCommit is False, committing is left to the caller. The return value is
			' passed through as is, and 1 means success.
			Return GetInternalObject().Save(autoCommit)

		End Function

		''' <summary>
		''' Sets the column value of a row in the list. User may specify either column name or number. System will
		''' attempt to convert to proper datatype. If successful, returns 1.
		''' </summary>
		''' <param name="row">1 based row index to set value to.</param>
		''' <param name="column">Name of column to set item on.</param>
		''' <param name="value">The string value to set item to.</param>
		''' <returns>1 if successful. 0 (zero) if unable to convert to proper datatype. -1 error.</returns>
		Public Overloads Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
			' Check the result. 0 means the string could not be converted to the column's type,
			' and a caller that ignores it may go on to Save without the intended value.
			Return GetInternalObject().SetItem(row, column, value)

		End Function

		''' <summary>
		''' Sets the column value of a row in the list. User may specify either column name or number. System will
		''' attempt to convert to proper datatype. If successful, returns 1.
		''' </summary>
		''' <param name="row">1 based row index to set value to.</param>
		''' <param name="column">Name of column to set item on.</param>
		''' <param name="value">The DateTime value to set item to.</param>
		''' <returns>1 if successful. 0 (zero) if unable to convert to proper datatype. -1 error.</returns>
		Public Overloads Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As DateTime) As Integer
			' This follows the same return rule as SetItem. The DateTime is handed over as is, and
			' any conversion to the column's type is done by the internal object.
			Return GetInternalObject().SetItemDateTime(row, column, value)

		End Function

		''' <summary>
		''' Sets the column value of a row in the list. User may specify either column name or number. System will
		''' attempt to convert to proper datatype. If successful, returns 1.
		''' </summary>
		''' <param name="row">1 based row index to set value to.</param>
		''' <param name="column">Name of column to set item on.</param>
		''' <param name="value">The Double value to set item to.</param>
		''' <returns>1 if successful. 0 (zero) if unable to convert to proper datatype. -1 error.</returns>
		Public Overloads Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
			' The same return rule as SetItem applies here.
			Return GetInternalObject().SetItemNumber(row, column, value)

		End Function

		''' <summary>
		''' Sets the column value of a row in the list to null. User may specify either column name or number. System will
		''' attempt to convert to proper datatype. If successful, returns 1.
		''' </summary>
		''' <param name="row">1 based row index to set column to null.</param>
		''' <param name="column">Name of column to set null.</param>
		''' <returns>1 if successful. 0 (zero) if unable to convert to proper datatype. -1 error.</returns>
		Public Function SetItemNull(ByVal row As Integer, ByVal column As String) As Integer
			' This sets the column to null rather than to an empty or zero value. A caller
			' checking for success should test for 1.
			Return GetInternalObject().SetItemNull(row, column)

		End Function

	End Class
End Namespace
