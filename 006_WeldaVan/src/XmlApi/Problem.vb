' Exposes problem records to COM clients by forwarding load, note and status calls to an internal
' object built by the application's object factory. Load also remembers the problem id, which
' GetNotepad later hands to a NotepadList under the "problem" key, so Load must come before
' GetNotepad.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass("73178f0b-b17c-44e2-9876-363591b290ed", "d1cae2fa-f65b-4c86-bd71-a115823b5988", "41faf767-38f2-491d-a169-d3b3b0110f2b")> _
Public Class Problem
	Inherits DetailObject


#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class 
	' and its COM interfaces. If you change them, existing 
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "73178f0b-b17c-44e2-9876-363591b290ed"
	Public Const InterfaceId As String = "d1cae2fa-f65b-4c86-bd71-a115823b5988"
	Public Const EventsId As String = "41faf767-38f2-491d-a169-d3b3b0110f2b"
#End Region


	''' <summary>
	''' Id from the most recent Load call; the only state this class keeps itself.
	''' </summary>
	Private _id As Int32

	Public Sub New()
		MyClass.New(App.SharedInstance)
	End Sub


	Public Sub New(appobject As App)
		MyBase.New(appobject)
	End Sub


	Public Overloads Function Load(id As Int32) As Int32
	' Set before the forwarded load, so the id is kept even if that call throws.
	_id = id
		Return Me.GetInternalObject.load(id)
	End Function


	<ComVisible(False)> _
	Public Overrides Function Load(arguments() As Object) As Int32
		Return UpdateObject.LoadFromArray(Of Int32)(arguments, AddressOf Load)
	End Function


	Protected Overrides Function GetNewInternalObject() As Object
		Return Me.AppObject.ObjectFactory.getproblem()
	End Function


	Public Overloads Function AddNote(note As String) As Int32
		Return Me.GetInternalObject.addnote(note)
	End Function


	<ComVisible(False)> _
	Public Overloads Function AddNote(note As String, spokecode As String) As Int32
		Return Me.GetInternalObject.addnote(note, spokecode)
	End Function


	<ComVisible(False)> _
	Public Overloads Function AddNote(note As String, spokecode As String, recalluser As String, recalldatetime As DateTime) As Int32
		' The moment is split in two: for example 14:05:30 becomes that day's date at midnight
		' plus "14:05", with seconds dropped.
		Return Me.GetInternalObject.addnote(note, spokecode, recalluser, recalldatetime.Date, recalldatetime.ToString("HH:mm"))
	End Function


	Public Function GetNotepad() As String
		' The list is disposed once the formatted text has been returned.
		Using obj As New NotepadList(Me.AppObject)
		Return obj.GetFormattedNotepad("problem", _id)
		End Using
	End Function


	<ComVisible(False)> _
	Public Overloads Function SetProblemStatus(row As Int32, statuscode As String, statusdetailcode As String) As Int32
		Return Me.GetInternalObject.setproblemstatus(row, statuscode, statusdetailcode)
	End Function
End Class
End Namespace
