' Exposes a ledger object to COM clients by wrapping an object made by a factory. Most members
' forward unchanged to DetailObject. CreateFromModelAccount and the two-string Load bypass
' DetailObject and call the wrapped object directly. Each public member keeps a fixed DispId so
' late-bound callers reach it by number, and such clients depend on these numbers staying as they
' are. GetNewInternalObject asks the App's ObjectFactory for the wrapped object. The array form of
' Load hands its arguments back to the two-string form.
Imports System.Runtime.InteropServices
Namespace XmlApi
Public Class PurchaseLedger
	Inherits DetailObject
	Public Sub New()
		' The parameterless form, which COM activation needs, binds the object to
		' App.SharedInstance; callers in .NET can pass a specific App to the other constructor
		' instead.
		Me.New(App.SharedInstance)
	End Sub
	Public Sub New(appObject As App) 
		MyBase.New(appObject)
	End Sub
	<DispId(3)>
	Public Function CreateFromModelAccount(opco As String, modelaccount as string) As Integer
		Return Me.GetInternalObject().createfrommodelaccount(opco, modelaccount)
	End Function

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
	''' <summary>
	''' Hidden from COM, so only .NET callers can dispose through this member.
	''' </summary>
	<ComVisible(false)>
	Public Sub Dispose()
		MyBase.Dispose
	End Sub
	<DispId(8)>
	Public Overrides Function Duplicate(row As Integer) As Integer
		Return MyBase.Duplicate(row)
	End Function
	<DispId(1)>
	Public Overrides Function NewRecord() As Integer
		Return MyBase.NewRecord()
	End Function
	<DispId(5)>
	Public Overrides Function Save(autocommit As Boolean) As Integer
		Return MyBase.Save(autocommit)
	End Function
	<DispId(4)>
	Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
		Return MyBase.SetItem(row, column, value)
	End Function
	<DispId(7)>
	Public Overrides Function SetItemDateTime(row As Integer, column As String, value As Date) As Integer
		Return MyBase.SetItemDateTime(row, column, value)
	End Function
	<DispId(6)>
	Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
		Return MyBase.SetItemNumber(row, column, value)
	End Function
	''' <summary>
	''' Shares DispId 2 with the array overload below. Because that overload is hidden from COM,
	''' this string pair is the form COM clients see under that id.
	''' </summary>
	<DispId(2)>
	Public Overloads Function Load(opco As String, sledgercode As String) As Integer
		Return Me.GetInternalObject().load(opco, sledgercode)
	End Function
	<ComVisible(false)>
	<DispId(2)>
	Public Overrides Function Load(arguments() As Object) As Integer
		Return UpdateObject.LoadFromArray(Of String, String)(arguments, AddressOf Me.Load)
	End Function
	''' <summary>
	''' Supplies the object the other members act on, asking AppObject's ObjectFactory for a new
	''' one.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		Return AppObject.ObjectFactory.getpledger()
	End Function
End Class
End Namespace
