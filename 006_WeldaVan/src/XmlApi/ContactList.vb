' Exposes the factory's contact list object to COM clients through ListObject. Every member,
' including the selection-criteria, SQL, filter and Retrieve members, forwards unchanged to the
' base class; the overrides exist only to give each one a fixed DispId from 1 to 20. The class's
' own logic is the choice of list object in GetNewInternalObject.
Imports System.Runtime.InteropServices


Namespace XmlApi
<ComClass(ContactList.ClassId, ContactList.InterfaceId, ContactList.EventsId)>
Public Class ContactList
	Inherits ListObject

#Region "COM GUIDs"
	''' <summary>
	''' ComClass registers the class, interface and events under these GUIDs; existing COM clients
	''' depend on them staying unchanged.
	''' </summary>
	Public Const ClassId As String = "ad3e6344-bb2a-4f8d-980b-d3c1f8f4f4b2"
	Public Const InterfaceId As String = "0713153a-ef8c-4af3-b320-7250dfeb0d0d"
	Public Const EventsId As String = "67b2e6ef-5706-423e-ae48-ab174687b9b0"
#End Region

#Region "Constructors"
	''' <summary>
	''' COM instantiation calls this parameterless constructor, which falls back to the shared App
	''' instance.
	''' </summary>
	Public Sub New()
		Me.New(App.SharedInstance)
	End Sub

	Public Sub New(appObject As App)
		MyBase.New(appObject)
	End Sub
#End Region

	''' <summary>
	''' The data-access members from here to Dispose mirror the detail wrappers but use their own
	''' DispId numbering.
	''' </summary>
	<DispId(14)>
	Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData()
	End Function

	<DispId(12)>
	Public Overrides Function GetItem(row As Integer, column As String) As String
		Return MyBase.GetItem(row, column)
	End Function

	<DispId(16)>
	Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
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
	''' Hidden from COM, so only .NET code can dispose through ListObject.
	''' </summary>
	<ComVisible(False)>
	Public Overloads Sub Dispose()
		MyBase.Dispose()
	End Sub

	''' <summary>
	''' The selection and query members below pass their arguments and return values through
	''' unchanged.
	''' </summary>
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
		' Supplies ListObject with the factory's contact list object.
		Return AppObject.ObjectFactory.getcontactlist()
	End Function
End Class
End Namespace
