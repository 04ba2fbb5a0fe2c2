' Wraps a group list object made by a factory for .NET callers. Each override forwards to
' ListObject, and none of them carries a DispId. It takes its wrapped object from a different
' factory call than ProductGroupingList does. The one member it adds is Save, which goes straight
' to the wrapped object. It has no cell setters of its own, unlike ProductGroupingList.
Namespace XmlApi
Public Class ProductGroupList
	Inherits ListObject

	Public Sub New()
		' Binds to App.SharedInstance when no App is passed; use the second constructor to supply
		' one.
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
		' Names the factory call for the group list, which decides what every forwarding member
		' above operates on.
		Return AppObject.ObjectFactory.getproditemgrouplist()
	End Function
	''' <summary>
	''' Not an override, so it bypasses ListObject and returns the wrapped object's Save result
	''' unchanged, passing autoCommit through as given.
	''' </summary>
	Public Function Save(autoCommit As Boolean) As Integer
		Return Me.GetInternalObject().Save(autoCommit)
	End Function
End Class
End Namespace
