' A COM-visible wrapper around a product item record. Each data member overrides DetailObject's
' and returns the base result unchanged, so its only addition is a fixed DispId for late-bound
' callers. The record itself comes from the App's ObjectFactory. It is loaded by operating company
' and product code, either directly or from an argument array.
Imports System.Runtime.InteropServices
Namespace XmlApi
''' <summary>
''' COM registration identifies the class, its dispatch interface and its event interface by these
''' three ids.
''' </summary>
<ComClass(ProductItem.ClassId, ProductItem.InterfaceId, ProductItem.EventsId)> _
Public Class ProductItem
	Inherits DetailObject
	Public Const ClassId As String = "e164a1e5-074f-4cf6-96bd-95ef69eb32e0"
	Public Const InterfaceId As String = "5cd9232e-208f-4db7-92c6-2299f2ea2aef"
	Public Const EventsId As String = "23eff8f7-8b59-441f-a505-8008cfab327a"

	''' <summary>
	''' COM activation can call only a parameterless constructor, so this one falls back to
	''' App.SharedInstance.
	''' </summary>
	Public Sub New()
		MyClass.New(App.SharedInstance)
	End Sub
	Public Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	''' <summary>
	''' Each DispId fixes the dispatch id a late-bound COM caller uses for the member, independent
	''' of the member's order in the class.
	''' </summary>
	<DispId(13)>
	Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData
	End Function

	<DispId(11)>
	Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItem(row, column)
	End Function

	<DispId(15)>
	Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
		Return MyBase.GetItemDateTime(row, column)
	End Function

	<DispId(16)>
	Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItemFormatted(row, column)
	End Function

	<DispId(14)>
	Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
		Return MyBase.GetItemNumber(row, column)
	End Function

	<DispId(18)>
	Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
	End Function

	<DispId(8)>
	Public Overrides Function GetXml() As String
		Return MyBase.GetXml
	End Function

	<DispId(9)>
	Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd
	End Function

	<DispId(10)>
	Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount
	End Function

	<DispId(12)>
	Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
	End Function

	<DispId(19)>
	Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
	End Function

	''' <summary>
	''' Hidden from COM; Overloads places this alongside the base Dispose rather than overriding it.
	''' </summary>
	<ComVisible(False)>
	Public Overloads Sub Dispose()
		MyBase.Dispose()
	End Sub

	<DispId(7)> _
	Public Overrides Function Duplicate(ByVal row As Integer) As Integer
		Return MyBase.Duplicate(row)
	End Function

	<DispId(4)> _
	Public Overrides Function NewRecord() As Integer
		Return MyBase.NewRecord()
	End Function

	<DispId(3)> _
	Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
		Return MyBase.Save(autocommit)
	End Function

	<DispId(2)> _
	Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
		Return MyBase.SetItem(row, column, value)
	End Function

	<DispId(6)> _
	Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
		Return MyBase.SetItemDateTime(row, column, value)
	End Function

	<DispId(5)> _
	Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
		Return MyBase.SetItemNumber(row, column, value)
	End Function

	''' <summary>
	''' The array overload also carries DispId 1, but it is hidden from COM, so COM callers see only
	''' this two-string Load.
	''' </summary>
	<DispId(1)>
	Public Overloads Function Load(ByVal operatingcompany As String, ByVal productcode As String) As Integer
		' Returns whatever the internal record's load call returns, unchanged.
		Return GetInternalObject().load(operatingcompany, productcode)
	End Function

	''' <summary>
	''' LoadFromArray(Of String, String) binds AddressOf Load to the two-string overload. The array
	''' must therefore hold the operating company first, then the product code.
	''' </summary>
	<ComVisible(False)>
	<DispId(1)>
	Public Overrides Function Load(ByVal arguments As Object()) As Integer
		Return LoadFromArray(Of String, String)(arguments, AddressOf Load)
	End Function

	''' <summary>
	''' Chooses the product-record factory method that backs this wrapper.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		' The ObjectFactory belongs to the App given to the constructor, so that App decides which
		' factory creates the record.
		Return Me.AppObject.ObjectFactory.getproditem()
	End Function

End Class
End Namespace
