' Exposes one contact record to COM clients by wrapping an internal object that the application's
' object factory supplies. Nearly every member forwards unchanged to DetailObject and is
' overridden only to pin a fixed DispId. Load stores the requested id in _id before passing it on,
' and GetNotepad later reads that field, so Load must run first for the notepad to match the
' loaded contact. The AddNote overloads pass their arguments to the internal object.
Imports System.Runtime.InteropServices


Namespace XmlApi
<ComClass(Contact.ClassId, Contact.InterfaceId, Contact.EventsId)>
Public Class Contact
	Inherits DetailObject

	''' <summary>
	''' Id from the latest Load(id) call; it stays 0 until Load runs, and it is set even if the
	''' internal load then fails.
	''' </summary>
	Private _id As Integer

#Region "COM GUIDs"
	''' <summary>
	''' ComClass uses these GUIDs for the class, its generated interface and its events interface,
	''' so changing them breaks existing COM registrations.
	''' </summary>
	Public Const ClassId As String = "91e6c273-bda1-414b-ae9c-9bdeea4eecb5"
	Public Const InterfaceId As String = "bb51c740-bd69-47c7-b3ce-381d55d354ba"
	Public Const EventsId As String = "b29cac23-14b0-41af-a211-1addaebe4177"
#End Region

#Region "Constructors"
	''' <summary>
	''' COM creation needs this parameterless constructor; it binds the object to the shared App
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
	''' These overrides add no behaviour; they exist so that each member carries a fixed DispId in
	''' the COM interface.
	''' </summary>
	<DispId(15)>
	Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData()
	End Function

	<DispId(13)>
	Public Overrides Function GetItem(row As Integer, column As String) As String
		Return MyBase.GetItem(row, column)
	End Function

	<DispId(17)>
	Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
		Return MyBase.GetItemDateTime(row, column)
	End Function

	<DispId(18)>
	Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
		Return MyBase.GetItemFormatted(row, column)
	End Function

	<DispId(16)>
	Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
		Return MyBase.GetItemNumber(row, column)
	End Function

	<DispId(20)>
	Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
	End Function

	<DispId(10)>
	Public Overrides Function GetXml() As String
		Return MyBase.GetXml()
	End Function

	<DispId(11)>
	Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd()
	End Function

	<DispId(12)>
	Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount()
	End Function

	<DispId(14)>
	Public Overrides Function SetSourceXml(xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
	End Function

	<DispId(21)>
	Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
	End Function

	''' <summary>
	''' Hidden from COM, so only .NET callers can dispose through the base class.
	''' </summary>
	<ComVisible(False)>
	Public Overloads Sub Dispose()
		MyBase.Dispose()
	End Sub

	<DispId(9)>
	Public Overrides Function Duplicate(row As Integer) As Integer
		Return MyBase.Duplicate(row)
	End Function

	<DispId(6)>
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

	<DispId(8)>
	Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
		Return MyBase.SetItemDateTime(row, column, value)
	End Function

	<DispId(7)>
	Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
		Return MyBase.SetItemNumber(row, column, value)
	End Function

	<DispId(1)>
	Public Overloads Function Load(id As Integer) As Integer
		_id = id
		' The call is late-bound, resolved at run time on whatever object GetInternalObject
		' returns.
		Return GetInternalObject.load(id)
	End Function

	''' <summary>
	''' This hidden overload shares DispId 1 with the Integer overload and hands that overload to
	''' LoadFromArray, so array-based loads also update _id.
	''' </summary>
	<ComVisible(False), DispId(1)>
	Public Overrides Function Load(arguments() As Object) As Integer
		Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
	End Function

	''' <summary>
	''' Supplies the base class with the factory's contact object.
	''' </summary>
	Protected Overrides Function GetNewInternalObject() As Object
		Return AppObject.ObjectFactory.getcontact()
	End Function

	<DispId(2)>
	Public Overloads Function AddNote(note As String) As Integer
		Return GetInternalObject.addnote(note)
	End Function

	''' <summary>
	''' COM sees only the one-argument AddNote; these overloads share DispId 2 but only .NET callers
	''' can reach them.
	''' </summary>
	<ComVisible(False), DispId(2)>
	Public Overloads Function AddNote(note As String, spokecode As String) As Integer
		Return GetInternalObject.addnote(note, spokecode)
	End Function

	<ComVisible(False), DispId(2)>
	Public Overloads Function AddNote(note As String, spokecode As String, recalluser As String, recalldatetime As DateTime) As Integer
		' The recall time is split in two: .Date keeps the day at midnight, and "HH:mm" gives
		' 24-hour clock text, so 14:07:30 becomes 14:07 with the seconds dropped; the colon
		' follows the current culture's time separator.
		Return GetInternalObject.addnote(note, spokecode, recalluser, recalldatetime.Date, recalldatetime.ToString("HH:mm"))
	End Function

	<DispId(3)>
	Public Function GetNotepad() As String
		Using api As New NotepadList(AppObject)
			' The NotepadList is disposed once the formatted text is returned; if Load was never
			' called, _id is 0.
			Return api.GetFormattedNotepad("contact", _id)
		End Using
	End Function
End Class
End Namespace
