' Exposes an extra-data object to COM through item reads and writes, XML, SaveAs and Save. Those
' members forward to XtraObject under fixed DispIds that match the detail class's numbers for the
' same members. Unlike the detail class, it has no NewRecord or Duplicate. Load passes
' operatingcompany and categorycode to the object from GetInternalObject, which
' GetNewInternalObject gets from the App's ObjectFactory. A COM-hidden array form of Load feeds
' LoadFromArray with the two-string form.
Imports System.Runtime.InteropServices
Namespace XmlApi
''' <summary>
''' The GUID constants below become the COM class, interface and events identifiers.
''' </summary>
<ComClass(ProductCatgXtra.ClassId, ProductCatgXtra.InterfaceId, ProductCatgXtra.EventsId)> _
Public Class ProductCatgXtra
	Inherits XtraObject
	''' <summary>
	''' These must stay fixed and unique, because COM clients bind to them.
	''' </summary>
	Public Const ClassId As String = "38dade46-15ac-4cb3-b2a8-9a001ba86194"
	Public Const InterfaceId As String = "8ab04a46-7eae-44c6-bd4b-bc561d0ca245"
	Public Const EventsId As String = "2612a641-8fbc-4426-8f6d-308b27b37ba2"

	''' <summary>
	''' COM requires this parameterless constructor; it uses App.SharedInstance.
	''' </summary>
	Public Sub New()
		MyClass.New(App.SharedInstance)
	End Sub
	''' <summary>
	''' The given App provides the ObjectFactory that GetNewInternalObject uses.
	''' </summary>
	Public Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	''' <summary>
	''' Pure forwarders re-declared to carry this class's DispIds; all behaviour and return codes
	''' are XtraObject's.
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
	''' ComVisible(False) keeps Dispose off the COM interface.
	''' </summary>
	<ComVisible(False)>
	Public Overloads Sub Dispose()
		MyBase.Dispose()
	End Sub

	''' <summary>
	''' autocommit reaches XtraObject unchanged.
	''' </summary>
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
	''' The two keys go to the internal object's load in the order operatingcompany then
	''' categorycode, and its result comes back unchanged.
	''' </summary>
	<DispId(1)>
	Public Overloads Function Load(ByVal operatingcompany As String, ByVal categorycode As String) As Integer
		Return GetInternalObject().load(operatingcompany, categorycode)
	End Function

	''' <summary>
	''' Hidden from COM so it can share DispId 1. AddressOf Load binds to the two-string overload,
	''' so the array path ends in the same internal load.
	''' </summary>
	<ComVisible(False)>
	<DispId(1)>
	Public Overrides Function Load(ByVal arguments As Object()) As Integer
		Return LoadFromArray(Of String, String)(arguments, AddressOf Load)
	End Function

	''' <summary>
	''' Asks AppObject.ObjectFactory for getprodcatgxtra, the only class-specific step.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		Return Me.AppObject.ObjectFactory.getprodcatgxtra()
	End Function

End Class
End Namespace
