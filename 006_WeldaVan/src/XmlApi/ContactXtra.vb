' Exposes the factory's contact-extra object to COM through XtraObject, forwarding each member
' unchanged so that it carries a fixed DispId. Unlike the contact wrappers, it has no NewRecord or
' Duplicate, no notes, and no stored id: Load passes the id directly to the internal object.
' Object creation is tied to this class only through GetNewInternalObject.
Imports System.Runtime.InteropServices


Namespace XmlApi
<ComClass(ContactXtra.ClassId, ContactXtra.InterfaceId, ContactXtra.EventsId)>
Public Class ContactXtra
	Inherits XtraObject

#Region "COM GUIDs"
	''' <summary>
	''' These GUIDs fix the COM identities that ComClass generates; changing them breaks registered
	''' clients.
	''' </summary>
	Public Const ClassId As String = "ca91c8c1-2850-42b3-aebb-16d0a3646a94"
	Public Const InterfaceId As String = "04d19d70-2318-474f-8972-7219dc34a242"
	Public Const EventsId As String = "3d70fded-068e-41eb-b728-553b735faf66"
#End Region

#Region "Constructors"
	''' <summary>
	''' COM needs this parameterless constructor, which uses the shared App instance.
	''' </summary>
	Public Sub New()
		Me.New(App.SharedInstance)
	End Sub

	Public Sub New(appObject As App)
		MyBase.New(appObject)
	End Sub
#End Region

	''' <summary>
	''' These overrides only pin DispIds; XtraObject supplies the behaviour.
	''' </summary>
	<DispId(13)>
	Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData()
	End Function

	<DispId(11)>
	Public Overrides Function GetItem(row As Integer, column As String) As String
		Return MyBase.GetItem(row, column)
	End Function

	<DispId(15)>
	Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
		Return MyBase.GetItemDateTime(row, column)
	End Function

	<DispId(16)>
	Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
		Return MyBase.GetItemFormatted(row, column)
	End Function

	<DispId(14)>
	Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
		Return MyBase.GetItemNumber(row, column)
	End Function

	<DispId(18)>
	Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
	End Function

	<DispId(8)>
	Public Overrides Function GetXml() As String
		Return MyBase.GetXml()
	End Function

	<DispId(9)>
	Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd()
	End Function

	<DispId(10)>
	Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount()
	End Function

	<DispId(12)>
	Public Overrides Function SetSourceXml(xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
	End Function

	<DispId(19)>
	Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
	End Function

	''' <summary>
	''' Hidden from COM; .NET callers dispose through XtraObject.
	''' </summary>
	<ComVisible(False)>
	Public Overloads Sub Dispose()
		MyBase.Dispose()
	End Sub

	''' <summary>
	''' Save and the setters hold DispIds 2 to 6 and forward their arguments unchanged.
	''' </summary>
	<DispId(3)>
	Public Overrides Function Save(autocommit As Boolean) As Integer
		Return MyBase.Save(autocommit)
	End Function

	<DispId(2)>
	Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
		Return MyBase.SetItem(row, column, value)
	End Function

	<DispId(6)>
	Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
		Return MyBase.SetItemDateTime(row, column, value)
	End Function

	<DispId(5)>
	Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
		Return MyBase.SetItemNumber(row, column, value)
	End Function

	<DispId(1)>
	Public Overloads Function Load(id As Integer) As Integer
		Return GetInternalObject.load(id)
	End Function

	''' <summary>
	''' This hidden overload shares DispId 1 with the Integer overload and routes array arguments to
	''' it through LoadFromArray.
	''' </summary>
	<ComVisible(False), DispId(1)>
	Public Overrides Function Load(arguments() As Object) As Integer
		Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
	End Function

	''' <summary>
	''' Supplies XtraObject with the factory's contact-extra object.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		Return AppObject.ObjectFactory.getcontactxtra()
	End Function
End Class
End Namespace
