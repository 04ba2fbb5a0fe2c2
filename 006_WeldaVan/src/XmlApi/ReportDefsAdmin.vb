Imports System.Runtime.InteropServices

Namespace XmlApi

	''' <summary>
	''' The three GUIDs below are the COM identity of this class, its interface and its event
	''' interface. Changing any of them breaks clients registered or compiled against the old
	''' values.
	''' </summary>
	<ComClass(ReportDefsAdmin.ClassId, ReportDefsAdmin.InterfaceId, ReportDefsAdmin.EventsId)>
	Public Class ReportDefsAdmin
		Inherits AdminObject

		Public Const ClassId As String = "083dbe3c-52b9-42f9-96d8-e53326161b7d"
		Public Const InterfaceId As String = "58361ec4-8b66-4a96-ad4a-ac23f36c1b65"
		Public Const EventsId As String = "800d8352-db2a-42e2-af43-70c021b0923e"

		''' <summary>
		''' COM activation needs a public parameterless constructor. Every instance created this way
		''' is attached to App.SharedInstance.
		''' </summary>
		Public Sub New()
			Me.New(App.SharedInstance)
		End Sub

		''' <summary>
		''' .NET callers can use this overload to attach the object to an App other than the shared
		''' one.
		''' </summary>
		Public Sub New(appObject As App)
			MyBase.New(appObject)
		End Sub


		''' <summary>
		''' Each override in this class only forwards to the base. It is declared here so the member
		''' carries a fixed DispId on this class's COM interface. DispIds must stay unique within
		''' the class and unchanged, since early-bound clients call by number. 1 and 6 are not used
		''' here.
		''' </summary>
		<DispId(26)>
		Public Overrides Function ClearData() As Integer
			Return MyBase.ClearData()
		End Function
		<DispId(24)>
		Public Overrides Function GetItem(row As Integer, column As String) As String
			Return MyBase.GetItem(row, column)
		End Function
		<DispId(28)>
		Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
			Return MyBase.GetItemDateTime(row, column)
		End Function
		<DispId(29)>
		Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
			Return MyBase.GetItemFormatted(row, column)
		End Function
		<DispId(27)>
		Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
			Return MyBase.GetItemNumber(row, column)
		End Function
		<DispId(31)>
		Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
			Return MyBase.GetItemUrlEnc(row, column)
		End Function
		<DispId(21)>
		Public Overrides Function GetXml() As String
			Return MyBase.GetXml()
		End Function
		<DispId(22)>
		Public Overrides Function GetXmlDtd() As String
			Return MyBase.GetXmlDtd()
		End Function
		<DispId(23)>
		Public Overrides Function RowCount() As Int32
			Return MyBase.RowCount()
		End Function
		<DispId(25)>
		Public Overrides Function SetSourceXml(xml As String) As Int32
			Return MyBase.SetSourceXml(xml)
		End Function
		<DispId(32)>
		Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
			Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
		End Function
		''' <summary>
		''' Kept off the COM interface, so only .NET callers can dispose the object explicitly.
		''' </summary>
		<ComVisible(False)>
		Public Overloads Sub Dispose()
			MyBase.Dispose()
		End Sub

		'row must be 1 or greater. column can be the column name or a 1-based column number as a string.
		'value should match the data type of the column and/or its format.
		'Returns 1 if successful, -1 if error
		<DispId(17)>
		Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
			Return MyBase.SetItem(row, column, value)
		End Function

		<DispId(20)>
		Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
			Return MyBase.SetItemDateTime(row, column, value)
		End Function

		<DispId(19)>
		Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
			Return MyBase.SetItemNumber(row, column, value)
		End Function
		<DispId(8)>
		Public Overrides Function Retrieve() As Int32 'CAB:5240, 5041
			Return MyBase.Retrieve()
		End Function

		''' <summary>
		''' Adds a new row to the current object.
		''' </summary>
		''' <returns>Integer. 1 = success, -1 = failure</returns>
		<DispId(9)> _
		Public Overrides Function NewRecord() As Integer
			Return MyBase.NewRecord()
		End Function

		''' <summary>
		''' Saves the Application Data Object
		''' </summary>
		''' <param name="autocommit">a boolean value used to commit on the data.</param>
		''' <returns>integer.  1 = success, -1 = failure</returns>
		<DispId(18)> _
		Public Overrides Function Save(autocommit As Boolean) As Integer
			Return MyBase.Save(autocommit)
		End Function
		''' <summary>
		''' Adds select criteria.  The input value will be appropriately quoted based on the type of the column being compared on.
		''' </summary>
		''' <param name="field">Case-sensitive string that contains the name of the column you are adding select criteria for. </param>
		''' <param name="value">String value that contains the criteria. </param>
		''' <param name="matchtype">Integer value that indicates the condition used to compare the column and contains. See the CriteriaType constants in the PFCCore DLL.</param>
		''' <returns>Integer value of 1 if successful, -1 if error occurred. </returns>
		''' <remarks>All existing select criteria should be cleared before setting new criteria. You can clear the select criteria using the ClearSelectCriteria method. When you call the Retrieve method on a PFCBase object, the retrieval uses all select criteria available on the object, including the sql select string. See SetSqlSelect. The select criteria method allows you to select rows for update from the server. This method is designed to build criteria from a UI (user interface) where the user selects from a list of columns and then types a value to match against for that column.  The column need not be in the SQL statement, if not, it will be added to the SQL statement.</remarks>
		<DispId(10)>
		Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
			Return MyBase.AddSelectCriteria(field, value, matchtype)
		End Function

		''' <summary>
		''' Adds select criteria to a PFCBase object.  Raw sql syntax such as valid DBMS-specific expression is allowed.  The value should be properly quoted and matched with the column's data type.
		''' </summary>
		''' <param name="sql">String, in valid DBMS syntax, that specifies the select criteria you want to add. </param>
		''' <returns>Integer value of 1 if successful, -1 if error occurred.</returns>
		''' <remarks>All existing select criteria should be cleared before setting new criteria. You can clear the select criteria using the ClearSelectCriteria method. When you call the Retrieve method on a PFCBase object, the retrieval uses all select criteria available on the object, including the sql select string. See SetSqlSelect.</remarks>
		<DispId(11)>
		Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
			Return MyBase.AddSelectCriteriaSql(sql)
		End Function

		''' <summary>
		''' Removes select criteria from an object.
		''' </summary>
		''' <returns>Integer value of 1 if successful, -1 if error occurred.</returns>
		<DispId(12)>
		Public Overrides Function ClearSelectCriteria() As Integer
			Return MyBase.ClearSelectCriteria()
		End Function

		''' <summary>
		''' Gets the filter for the object.  All filters are memory-based.
		''' </summary>
		''' <returns>String, the current filter.</returns>
		<DispId(13)> _
		Public Overrides Function GetFilter() As String
			Return MyBase.GetFilter()
		End Function

		''' <summary>
		'''Sets a filter on a PFCBase object.  The dbi commands uses the current filter to retrieve data from the database. The filter will be in a SQL syntax (dbms-specific). Repeated calls to Retrieve will requery the database using the same filter.  Calling a SetFilter() before a retrieve should clear all other select criteria (See ClearSelectCriteria, AddSelectCriteria and AddSelectCriteriaSql) and AddSortCriteria calls.  The filter string should always start with a "where" statement, followed by a column name, then a comparison operator and finally a value for that column to be compared with. If the need arises to filter by more than one column, the filter string can contain as many columns as necessary provided they are separated by an AND or OR statement.
		''' </summary>
		''' <param name="filter">String that contains the filter for the underlying DataWindow object. </param>
		''' <returns>Integer value of 1 if successful, -1 if error occurred. </returns>
		''' <remarks>All existing select criteria (see AddSelectCriteria, AddSelectCriteriaSql) should be cleared before setting new filter. You can clear the select criteria using the ClearSelectCriteria method. When you call the Retrieve method on a PFCBase object, the retrieval uses all select criteria available on the object.</remarks>
		<DispId(15)>
		Public Overrides Function SetFilter(filter As String) As Integer
			Return MyBase.SetFilter(filter)
		End Function

		''' <summary>
		''' Sets the SQL Select for a PFCBase object. If your SQL statement includes host variables in the WHERE clause those variables should be prefaced by the colon delimiter ( : ). For example, if you have a host variable called city, the placement of the host variables in the problem is "..WHERE customers.city = :city". At runtime :city will be replaced by the current value of the dbi['city'] atttribute.
		''' </summary>
		''' <param name="sql">String that contains a valid DBMS syntax SELECT statement for a PFCBase object. </param>
		''' <returns>Integer value of 1 if successful, -1 if error occurred.</returns>
		<DispId(16)>
		Public Overrides Function SetSqlSelect(sql As String) As Integer
			Return MyBase.SetSqlSelect(sql)
		End Function

		''' <summary>
		''' Returns a PFCBase object's SQL Select value.
		''' </summary>
		''' <returns>String, null if no SQL select statement is defined.</returns>
		<DispId(14)> _
		Public Overrides Function GetSqlSelect() As String
			Return MyBase.GetSqlSelect()
		End Function

		''' <summary>
		''' Supplies the internal report-definition object from the App's factory. The Library*
		''' methods and GetDefaultRuntimeLibrary forward to it.
		''' </summary>
		Protected Overrides Function GetNewInternalObject() As Object
			Return AppObject.ObjectFactory.getreportdefsadmin()
		End Function

		'''This function returns the name of the default library to be used to store the reports.
		<DispId(7)>
		Public Function GetDefaultRuntimeLibrary() As String
			Return GetInternalObject().getdefaultruntimelibrary()
		End Function

		'''LibraryExport exports a report from a 4GL object to a .pbl library.
		<DispId(2)>
		Public Function LibraryExport(row As Integer, reportLibrary As String, checkDate As Boolean) As Integer
			Return GetInternalObject().libraryexport(row, reportLibrary, checkDate)
		End Function

		''' <summary>Get the syntax of a report from a library
		''' </summary>
		<DispId(3)>
		Public Function LibraryGetReport(reportLibrary As String, reportName As String) As String
			Return GetInternalObject().librarygetreport(reportLibrary, reportName)
		End Function

		''' <summary>Loads a report from a .pbl library into a 4GL object.
		''' </summary>
		<DispId(4)>
		Public Function LibraryImport(row As Integer, reportLibrary As String) As Integer
			Return GetInternalObject().libraryImport(row, reportLibrary)
		End Function

		''' <summary>Exports a report syntax to a .pbl library.
		''' </summary>
		<DispId(5)>
		Public Function LibrarySetReport(reportLibrary As String, reportName As String, reportDefinition As String, comments As String, ByRef errors As String) As Integer
			' errors is ByRef so the internal object can hand back messages through it, alongside
			' the integer result.
			Return GetInternalObject().librarysetreport(reportLibrary, reportName, reportDefinition, comments, errors)
		End Function

		''' <summary>
		''' 33 is the highest DispId in this class, so a new member needs 34 or one of the free
		''' numbers.
		''' </summary>
		<DispId(33)>
		Public Sub RefreshReportsCache()
			MyBase.GetCacheManager().ReloadCache()
		End Sub

	End Class

	''' <summary>
	''' Unlike ReportDefsAdmin, this class has no ComClass attribute and no DispIds, so the
	''' fixed-number rules above do not apply to it.
	''' </summary>
	Public Class ReportDefsDetailAdmin
		Inherits DetailObject

		Public Sub New()
			Me.New(App.SharedInstance)
		End Sub

		Public Sub New(appObject As App)
			MyBase.New(appObject)
		End Sub

		Public Overrides Function ClearData() As Integer
			Return MyBase.ClearData()
		End Function
		Public Overrides Function GetItem(row As Integer, column As String) As String
			Return MyBase.GetItem(row, column)
		End Function
		Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
			Return MyBase.GetItemDateTime(row, column)
		End Function
		Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
			Return MyBase.GetItemFormatted(row, column)
		End Function
		Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
			Return MyBase.GetItemNumber(row, column)
		End Function
		Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
			Return MyBase.GetItemUrlEnc(row, column)
		End Function
		Public Overrides Function GetXml() As String
			Return MyBase.GetXml()
		End Function
		Public Overrides Function GetXmlDtd() As String
			Return MyBase.GetXmlDtd()
		End Function
		Public Overrides Function RowCount() As Int32
			Return MyBase.RowCount()
		End Function
		Public Overrides Function SetSourceXml(xml As String) As Int32
			Return MyBase.SetSourceXml(xml)
		End Function
		Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
			Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
		End Function
		Public Overloads Sub Dispose()
			MyBase.Dispose()
		End Sub

		Public Overrides Function Duplicate(row As Integer) As Integer
			Return MyBase.Duplicate(row)
		End Function
		Public Overrides Function NewRecord() As Integer
			Return MyBase.NewRecord()
		End Function

		Public Overrides Function Save(autocommit As Boolean) As Integer
			Return MyBase.Save(autocommit)
		End Function

		Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
			Return MyBase.SetItem(row, column, value)
		End Function

		Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
			Return MyBase.SetItemDateTime(row, column, value)
		End Function

		Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
			Return MyBase.SetItemNumber(row, column, value)
		End Function

		''' <summary>
		''' reportID is passed to the internal object's load as given. Nothing is checked here.
		''' </summary>
		Public Overloads Function Load(reportID As String) As Integer
			Return GetInternalObject().load(reportID)
		End Function

		''' <summary>
		''' This is the array form used through UpdateObject.LoadFromArray, and it is hidden from
		''' COM. The lambda's Int32 argument is converted to a String to reach Load(reportID), so 42
		''' is loaded as "42".
		''' </summary>
		<ComVisible(False)> _
		Public Overrides Function Load(ByVal arguments() As Object) As Int32
			Return UpdateObject.LoadFromArray(arguments, Function(a0 As Int32) [Load](a0))
		End Function

		Protected Overrides Function GetNewInternalObject() As Object
			'Version targeting is informal and in manual form. Therefore, to make sure the object takes a certain version into 
			'account when returning information, we force a version target on the object.
			'ReportDefs were added in the 6.9.4 release. The version targeting special case methods were added in the 
			'6.9.5 release. This ensures that all the version targeting returns the right object based on the target version.
			'Force a version target to determine which internal object to return.
			AppObject.VerifyMinimumVersion("699403000") 'CAB:11013
			' Reached only after the version check above. Keep the check first so it runs before
			' every creation of the detail object.
			Return AppObject.ObjectFactory.getreportdefsadmindetail()
		End Function


		''' <summary>
		''' The internal method is named by a string, so the compiler does not check that
		''' getreportdefinition exists or accepts an Integer. A mismatch shows up only at run time.
		''' The Integer type argument matches the constant 1 passed in, and the result comes back as
		''' this method's String.
		''' </summary>
		Public Function GetReportDefinition() As String
			Return Utilities.InvokeMethod(Of Integer)(GetInternalObject(), "getreportdefinition", 1)
		End Function


		''' <summary>
		''' This uses the same name-based call. The arguments 1 and reportDefinition are passed in
		''' that order, matching the two type arguments.
		''' </summary>
		Public Function SetReportDefinition(reportDefinition As String) As Integer
			Return Utilities.InvokeMethod(Of Integer, String)(GetInternalObject(), "setreportdefinition", 1, reportDefinition)
		End Function

		''' <summary>
		''' There is no access modifier and no As clause, so the method is Public by default and
		''' returns Object.
		''' </summary>
		Function ExportToReportLibrary(libraryList As String, ByRef errors As String)
			Return Utilities.InvokeMethod(Of String, String)(GetInternalObject(), "exporttoreportlibrary", libraryList, errors)
		End Function

		''' <summary>
		''' This overload calls the internal object directly instead of going through
		''' Utilities.InvokeMethod. Like the other overload, it returns Object.
		''' </summary>
		Public Function ExportToReportLibrary(libraryList As String, reportName As String, syntax As String, ByRef errors As String)
			Return GetInternalObject().exporttoreportlibrary(libraryList, reportName, syntax, errors)
		End Function

	End Class

End Namespace
