' Exposes ListObject's list operations to COM clients under this class's own GUIDs and dispatch
' ids. Each public member is redeclared only to carry a fixed DispId, and it passes its arguments
' and result through to ListObject unchanged. The one choice made here is which object backs the
' list: GetNewInternalObject asks the AppObject's ObjectFactory for a product item list.
Imports System.Runtime.InteropServices
Namespace XmlApi
''' <summary>
''' ComClass takes the three constants below as the class, interface and events GUIDs. Registered
''' COM clients locate the class by them, so editing any of them gives the class a new COM identity.
''' </summary>
<ComClass(ProductItemList.ClassId, ProductItemList.InterfaceId, ProductItemList.EventsId)> _
Public Class ProductItemList
	Inherits ListObject
	Public Const ClassId As String = "ba2c8cdd-8951-4ad2-8b2e-6a9065e4dc65"
	Public Const InterfaceId As String = "dd9894d2-6b34-4452-ba8a-24e9860a9bfc"
	Public Const EventsId As String = "47032d1a-2c66-4180-a53d-c5716ebc328d"

	''' <summary>
	''' COM creates objects through a public parameterless constructor. This one binds the list to
	''' App.SharedInstance by chaining to the App overload.
	''' </summary>
	Public Sub New()
		MyClass.New(App.SharedInstance)
	End Sub
	Public Sub New(ByVal appObject As App)
		MyBase.New(appObject)
	End Sub

	''' <summary>
	''' Late-bound COM clients can call members by DispId. Every member here has its own number
	''' within this class, and the same names carry other numbers in QuoteLineList, so renumbering
	''' one changes which member those clients reach.
	''' </summary>
	<DispId(14)>
	Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData
	End Function

	<DispId(12)>
	Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItem(row, column)
	End Function

	<DispId(16)>
	Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
		Return MyBase.GetItemDateTime(row, column)
	End Function

	<DispId(17)>
	Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItemFormatted(row, column)
	End Function

	<DispId(15)>
	Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
		Return MyBase.GetItemNumber(row, column)
	End Function

	<DispId(19)>
	Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
	End Function

	<DispId(9)>
	Public Overrides Function GetXml() As String
		Return MyBase.GetXml
	End Function

	<DispId(10)>
	Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd
	End Function

	<DispId(11)>
	Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount
	End Function

	<DispId(13)>
	Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
	End Function

	<DispId(20)>
	Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
	End Function

	''' <summary>
	''' ComVisible(False) keeps this off the COM interface. Overloads lets it sit beside the base
	''' class's Dispose, which it simply calls.
	''' </summary>
	<ComVisible(False)>
	Public Overloads Sub Dispose()
		MyBase.Dispose()
	End Sub

	<DispId(2)> _
	Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
		Return MyBase.AddSelectCriteria(field, value, matchtype)
	End Function

	<DispId(3)> _
	Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
		Return MyBase.AddSelectCriteriaSql(sql)
	End Function

	<DispId(4)> _
	Public Overrides Function ClearSelectCriteria() As Integer
		Return MyBase.ClearSelectCriteria
	End Function

	<DispId(5)>
	Public Overrides Function GetSqlSelect() As String
		Return MyBase.GetSqlSelect()
	End Function

	<DispId(1)> _
	Public Overrides Function Retrieve() As Integer
		Return MyBase.Retrieve
	End Function

	<DispId(7)> _
	Public Overrides Function GetFilter() As String
		Return MyBase.GetFilter
	End Function

	<DispId(8)> _
	Public Overrides Function SetFilter(ByVal filter As String) As Integer
		Return MyBase.SetFilter(filter)
	End Function

	<DispId(6)> _
	Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
		Return MyBase.SetSqlSelect(sql)
	End Function

	''' <summary>
	''' Selects the product-list factory method. Every forwarded call acts on the object it
	''' returns.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		Return Me.AppObject.ObjectFactory.getproditemlist()
	End Function

End Class
End Namespace
