' Wraps the factory's B2C contact object for COM clients, forwarding almost every member to
' DetailObject so that each one carries a fixed DispId. It follows the same pattern as the
' ordinary contact wrapper but offers only the single-argument AddNote. Load records the id in
' _id, and GetNotepad then asks NotepadList for the notes under the "contact" key with that id, so
' calling GetNotepad before Load passes 0.
Imports System.Runtime.InteropServices


Namespace XmlApi
<ComClass(ContactB2C.ClassId, ContactB2C.InterfaceId, ContactB2C.EventsId)>
Public Class ContactB2C
    Inherits DetailObject

    ''' <summary>
    ''' Id from the latest Load(id) call; it defaults to 0 and is assigned before the internal load
    ''' runs, whether or not that load succeeds.
    ''' </summary>
    Private _id As Integer

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs fix the class, interface and events identities that ComClass registers, and they
    ''' must stay stable for existing COM clients.
    ''' </summary>
    Public Const ClassId As String = "23dbd9d4-dae2-4d01-8b44-1de833e428a8"
    Public Const InterfaceId As String = "3bdacb16-19ac-4e87-994e-c2215f03910f"
    Public Const EventsId As String = "c8b6746e-5468-4031-9db0-e8e1d3792ebd"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' COM creation needs this parameterless constructor; it uses the shared App instance.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region

    ''' <summary>
    ''' These forwarding overrides exist only to attach DispIds; the behaviour lives in
    ''' DetailObject.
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
    ''' Not visible to COM; .NET callers dispose through the base implementation.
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
        ' The call is late-bound on the object GetInternalObject returns, so the member name is
        ' only checked at run time.
        Return GetInternalObject.load(id)
    End Function

    ''' <summary>
    ''' This overload has no DispId of its own and is hidden from COM; LoadFromArray receives the
    ''' Integer overload, so _id is still recorded.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function Load(arguments() As Object) As Integer
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        ' Supplies the base class with the factory's B2C contact object in place of the ordinary
        ' contact object.
        Return AppObject.ObjectFactory.getcontactb2c()
    End Function

    <DispId(2)>
    Public Function AddNote(note As String) As Integer
        Return GetInternalObject.addnote(note)
    End Function

    <DispId(3)>
    Public Function GetNotepad() As String
        Using api As New NotepadList(AppObject)
            ' The notepad is read under the "contact" key with _id, and the NotepadList is
            ' disposed after the formatted text is returned.
            Return api.GetFormattedNotepad("contact", _id)
        End Using
    End Function
End Class
End Namespace
