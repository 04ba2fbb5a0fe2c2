' Exposes a system-options administration object to COM clients as a thin wrapper over
' AdminObject. Every override simply forwards to the base implementation, so the row, item, XML,
' selection, filter and save behaviour all lives in AdminObject. The overrides exist here to pin
' each member to a fixed DispId on the COM interface. GetNewInternalObject supplies the underlying
' object from the application's object factory. SetOpCo and SetUser pass their argument straight
' to the internal object via GetInternalObject and return its result unchanged.
Imports System.Runtime.InteropServices

Namespace XmlApi

	''' <summary>
	''' The three GUID constants fix the COM class, interface and events identities. Changing any of
	''' them gives the class a new COM identity, so clients bound to the old values stop finding it.
	''' </summary>
	<ComClass(SystemOptionsAdmin.ClassId, SystemOptionsAdmin.InterfaceId, SystemOptionsAdmin.EventsId)>
	Public Class SystemOptionsAdmin
		Inherits AdminObject

		Public Const ClassId As String = "95d44f36-890b-4830-a08c-fdbad97c07f5"
		Public Const InterfaceId As String = "ee9dfa9b-b3fa-43e8-ac26-cd3810a60d07"
		Public Const EventsId As String = "7a985c95-1c11-4686-836c-aeca772809bf"

		''' <summary>
		''' COM creation needs a public parameterless constructor, so this one chains to the
		''' overload below using App.SharedInstance.
		''' </summary>
		Public Sub New()
			Me.New(App.SharedInstance)
		End Sub

		''' <summary>
		''' Lets .NET callers tie the object to an App other than the shared one.
		''' </summary>
		Public Sub New(appObject As App)
			MyBase.New(appObject)
		End Sub


		''' <summary>Empty the object of all data. </summary>
		<DispId(21)>
		Public Overrides Function ClearData() As Integer
			Return MyBase.ClearData()
		End Function

		''' <summary>Retrieves the value held in the specified column and row.
		''' </summary>
		''' <param name="row">The row number you are accessing. Must be greater than or equal to one.</param>
		''' <param name="column">The name or 1-based number of the column you are accessing, as a string. </param>
		<DispId(19)>
		Public Overrides Function GetItem(row As Integer, column As String) As String
			Return MyBase.GetItem(row, column)
		End Function

		''' <summary>
		''' The DispIds are unique within the class but do not follow member order. COM clients that
		''' bind by id depend on each value, so renumbering or reusing one breaks them.
		''' </summary>
		<DispId(23)>
		Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
			Return MyBase.GetItemDateTime(row, column)
		End Function

		<DispId(24)>
		Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
			Return MyBase.GetItemFormatted(row, column)
		End Function

		<DispId(22)>
		Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
			Return MyBase.GetItemNumber(row, column)
		End Function

		<DispId(26)>
		Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
			Return MyBase.GetItemUrlEnc(row, column)
		End Function


		<DispId(16)>
		Public Overrides Function GetXml() As String
			Return MyBase.GetXml()
		End Function

		<DispId(17)>
		Public Overrides Function GetXmlDtd() As String
			Return MyBase.GetXmlDtd()
		End Function

		''' <summary>Returns a count of rows in external object.  When calling GetItem(), rows start at one and end at count.</summary>
		''' <returns>Integer, row count, 0 if error</returns>
		<DispId(18)>
		Public Overrides Function RowCount() As Int32
			Return MyBase.RowCount()
		End Function

		<DispId(20)>
		Public Overrides Function SetSourceXml(xml As String) As Int32
			Return MyBase.SetSourceXml(xml)
		End Function

		<DispId(27)>
		Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
			Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
		End Function

		''' <summary>
		''' Kept off the COM interface, so only .NET callers reach it. Because it is declared
		''' Overloads, it hides the base Dispose by signature rather than overriding it.
		''' </summary>
		<ComVisible(False)>
		Public Overloads Sub Dispose()
			MyBase.Dispose()
		End Sub

		<DispId(12)>
		Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
			Return MyBase.SetItem(row, column, value)
		End Function

		<DispId(15)>
		Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
			Return MyBase.SetItemDateTime(row, column, value)
		End Function

		<DispId(14)>
		Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
			Return MyBase.SetItemNumber(row, column, value)
		End Function

		<DispId(3)>
		Public Overrides Function Retrieve() As Int32 'CAB:5240, 5041
			Return MyBase.Retrieve()
		End Function

		<DispId(4)>
		Public Overrides Function NewRecord() As Integer
			Return MyBase.NewRecord()
		End Function

		<DispId(13)>
		Public Overrides Function Save(autocommit As Boolean) As Integer
			Return MyBase.Save(autocommit)
		End Function

		<DispId(5)>
		Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
			Return MyBase.AddSelectCriteria(field, value, matchtype)
		End Function

		<DispId(6)>
		Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
			Return MyBase.AddSelectCriteriaSql(sql)
		End Function

		<DispId(7)>
		Public Overrides Function ClearSelectCriteria() As Integer
			Return MyBase.ClearSelectCriteria()
		End Function

		<DispId(8)>
		Public Overrides Function GetFilter() As String
			Return MyBase.GetFilter()
		End Function

		<DispId(10)>
		Public Overrides Function SetFilter(filter As String) As Integer
			Return MyBase.SetFilter(filter)
		End Function

		<DispId(11)>
		Public Overrides Function SetSqlSelect(sql As String) As Integer
			Return MyBase.SetSqlSelect(sql)
		End Function

		<DispId(9)>
		Public Overrides Function GetSqlSelect() As String
			Return MyBase.GetSqlSelect()
		End Function

		''' <summary>
		''' Builds the underlying object from the factory reached through AppObject, not through
		''' App.SharedInstance directly.
		''' </summary>
		Protected Overrides Function GetNewInternalObject() As Object
			Return AppObject.ObjectFactory.getsystemoptionsadmin()
		End Function

		''' <summary>This function sets the OpCo used in queries.
		''' </summary>
		<DispId(2)>
		Public Function SetOpCo(opco As String) As Integer
			' The status returned is the internal object's own result, unchecked and unconverted
			' here.
			Return GetInternalObject().setopco(opco)
		End Function

		''' <summary>
		''' Declared as Object rather than Integer, so whatever setuser yields reaches the caller
		''' without conversion.
		''' </summary>
		<DispId(1)>
		Public Function SetUser(userCode As String) As Object
			Return GetInternalObject().setuser(userCode)
		End Function

	End Class

End Namespace
