' Wraps a list object made by a factory for COM clients. Every member forwards to ListObject, so
' selection criteria, SQL text, filters and retrieval all run in the base class. DispIds 9 to 20
' mark the same members here as in PurchaseLedger. DispIds 1 to 8 name list operations here but
' record operations there, so a client that binds by number must know which class it holds.
' GetNewInternalObject picks the list counterpart from the App's ObjectFactory.
Imports System.Runtime.InteropServices
Namespace XmlApi
Public Class PurchaseLedgerList
	Inherits ListObject
	Public Sub New()
		' The parameterless form, needed for COM activation, binds to App.SharedInstance; the
		' other constructor takes a specific App.
		Me.New(App.SharedInstance)
	End Sub
	Public Sub New(appObject As App)
		MyBase.New(appObject)
	End Sub
	<DispId(14)>
	Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData()
	End Function
	<DispId(12)>
	Public Overrides Function GetItem(row As Integer, column As String) As String
		Return MyBase.GetItem(row, column)
	End Function
	<DispId(16)>
	Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
		Return MyBase.GetItemDateTime(row, column)
	End Function
	<DispId(17)>
	Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
		Return MyBase.GetItemFormatted(row, column)
	End Function
	<DispId(15)>
	Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
		Return MyBase.GetItemNumber(row, column)
	End Function
	<DispId(19)>
	Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
	End Function
	<DispId(9)>
	Public Overrides Function GetXml() As String
		Return MyBase.GetXml()
	End Function
	<DispId(10)>
	Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd()
	End Function
	<DispId(11)>
	Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount()
	End Function
	<DispId(13)>
	Public Overrides Function SetSourceXml(xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
	End Function
	<DispId(20)>
	Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
	End Function
	<ComVisible(false)>
	Public Sub Dispose()
		MyBase.Dispose
	End Sub
	<DispId(2)>
	Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
		Return MyBase.AddSelectCriteria(field, value, matchtype)
	End Function
	<DispId(3)>
	Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
		Return MyBase.AddSelectCriteriaSql(sql)
	End Function
	<DispId(4)>
	Public Overrides Function ClearSelectCriteria() As Integer
		Return MyBase.ClearSelectCriteria()
	End Function
	<DispId(5)>
	Public Overrides Function GetSqlSelect() As String
		Return MyBase.GetSqlSelect()
	End Function
	<DispId(1)>
	Public Overrides Function Retrieve() As Integer
		Return MyBase.Retrieve()
	End Function
	<DispId(7)>
	Public Overrides Function GetFilter() As String
		Return MyBase.GetFilter()
	End Function
	<DispId(8)>
	Public Overrides Function SetFilter(filter As String) As Integer
		Return MyBase.SetFilter(filter)
	End Function
	<DispId(6)>
	Public Overrides Function SetSqlSelect(sql As String) As Integer
		Return MyBase.SetSqlSelect(sql)
	End Function
	Protected Overrides Function GetNewInternalObject() As Object
		' Chooses which list the base class works over by naming the factory call that creates it.
		Return AppObject.ObjectFactory.getpledgerlist()
	End Function
End Class
End Namespace
