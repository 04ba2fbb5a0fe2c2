' Wraps a grouping list object made by a factory for .NET callers. The overrides forward unchanged
' to ListObject, and unlike the purchase ledger classes none of them carries a DispId. Below the
' overrides the class adds its own editing and saving members. These members are not overrides, so
' they skip ListObject and call the wrapped object directly. Reading, filtering and retrieval
' therefore run in the base class, while changes to cells and the save go straight to the object
' from the factory.
Namespace XmlApi
Public Class ProductGroupingList
	Inherits ListObject

	Public Sub New()
		' Binds to App.SharedInstance when no App is given; the second constructor takes a
		' specific one.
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
	Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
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
	Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount()
	End Function
	Public Overrides Function SetSourceXml(xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
	End Function
	Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
	End Function
	Public Sub Dispose()
		MyBase.Dispose
	End Sub
	Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
		Return MyBase.AddSelectCriteria(field, value, matchtype)
	End Function
	Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
		Return MyBase.AddSelectCriteriaSql(sql)
	End Function
	Public Overrides Function ClearSelectCriteria() As Integer
		Return MyBase.ClearSelectCriteria()
	End Function
	Public Overrides Function GetSqlSelect() As String
		Return MyBase.GetSqlSelect()
	End Function
	Public Overrides Function Retrieve() As Integer
		Return MyBase.Retrieve()
	End Function
	Public Overrides Function GetFilter() As String
		Return MyBase.GetFilter()
	End Function
	Public Overrides Function SetFilter(filter As String) As Integer
		Return MyBase.SetFilter(filter)
	End Function
	Public Overrides Function SetSqlSelect(sql As String) As Integer
		Return MyBase.SetSqlSelect(sql)
	End Function
	Protected Overrides Function GetNewInternalObject() As Object
		' Names the factory call that yields the grouping list object, distinct from the call
		' ProductGroupList uses.
		Return AppObject.ObjectFactory.getproditemgroupinglist()
	End Function
	''' <summary>
	''' This and the setters below are new members of this class rather than overrides. Each passes
	''' its arguments unchanged to the wrapped object and returns that call's Integer result as is.
	''' </summary>
	Public Function Save(autoCommit As Boolean) As Integer
		Return Me.GetInternalObject().Save(autoCommit)
	End Function
	''' <summary>
	''' Row and column are handed on without checks here, so any range or name validation happens
	''' inside the wrapped object.
	''' </summary>
	Public Function SetItem(row As Integer, column As String, value As String) As Integer
		Return Me.GetInternalObject().SetItem(row, column, value)
	End Function
	Public Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
		Return Me.GetInternalObject().SetItemDateTime(row, column, value)
	End Function
	Public Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
		Return Me.GetInternalObject().SetItemNumber(row, column, value)
	End Function
	''' <summary>
	''' Clears a cell to null through the wrapped object's SetItemNull, the only setter here that
	''' takes no value argument.
	''' </summary>
	Public Function SetItemNull(row As Integer, column As String) As Integer
		Return Me.GetInternalObject().SetItemNull(row, column)
	End Function
End Class
End Namespace
