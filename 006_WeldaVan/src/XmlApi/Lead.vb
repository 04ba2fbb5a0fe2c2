Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports WeldaVan.Core.XmlApi
Imports WeldaVan.Core.XmlApi.UpdateObject

Namespace XmlApi
''' <summary>
''' The ComClass attribute exposes the public members of this class to COM under the three GUIDs
''' below. The note in the region explains why those GUIDs must stay fixed.
''' </summary>
<ComClass(Lead.ClassId, Lead.InterfaceId, Lead.EventsId)>
Public Class Lead : Inherits DetailObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "f4a285e4-be75-4654-bffa-412f9ede798b"
    Public Const InterfaceId As String = "47b1d6bb-81b0-4feb-812a-932a96633bb2"
    Public Const EventsId As String = "f4a50b8c-faa9-49d9-9b6d-3097adfdb700"
#End Region

    ''' <summary>
    ''' This holds the id from the most recent Load call, and only GetNotepad reads it. It stays 0
    ''' until Load runs. NewRecord, Duplicate and ClearData never change it.
    ''' </summary>
    Private _id As Integer

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' COM clients can only create the class through this parameterless constructor, so it
        ' binds to the shared App instance.
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

#Region "DataObject Calls"

    <DispId(16)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(14)>
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(18)>
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(19)>
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(17)>
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(21)>
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(11)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(12)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(13)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(15)>
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(22)>
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function
#End Region

    ''' <summary>
    ''' Dispose the internal object.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

#Region "DetailObject Calls"

    <DispId(10)>
    Public Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(7)>
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(6)>
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(5)>
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(9)>
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(8)>
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function
#End Region

#Region "Jalmenia Only Calls"

    ''' <summary>
    ''' Load the lead object.
    ''' </summary>
    ''' <param name="id">
    ''' The id for this lead.
    ''' </param>
    ''' <returns>
    ''' The result of the load.
    ''' </returns>
    <DispId(1)>
    Public Overloads Function Load(ByVal id As Integer) As Integer
        'Track the ID for later use.
        Me._id = id
        ' The id is stored before load runs, so it is kept even when the load fails or throws.
        Return GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' Load the lead object (Prospect calls into this method because it passes
    ''' an object array)
    ''' </summary>
    ''' <param name="arguments">
    ''' Arguments to the PS ObjectContainer "load" function.
    ''' </param>
    ''' <returns>
    ''' The result of the load.
    ''' </returns>
    <ComVisible(False)>
    <DispId(1)>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' This overload is hidden from COM even though it shares DispId 1, so COM callers only see
        ' Load(id). The Integer type argument makes AddressOf pick the Integer overload.
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Get a new internal object.
    ''' </summary>
    ''' <returns>A new internal object.</returns>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getlead()
    End Function

    ''' <summary>
    ''' Add a note
    ''' </summary>
    ''' <param name="note">The note.</param>
    ''' <returns>Value of PowerBuilder addnote.</returns>
    <DispId(2)>
    Public Function AddNote(ByVal note As String) As Integer
        ' Only this one-argument overload is exposed to COM. The other overloads share DispId 2
        ' but are hidden, so only .NET callers can reach them.
        Return GetInternalObject().addnote(note)
    End Function

    ''' <summary>
    ''' Add a note
    ''' </summary>
    ''' <param name="note">The note.</param>
    ''' <returns>Value of PowerBuilder addnote.</returns>
    <ComVisible(False)>
    <DispId(2)>
    Public Function AddNote(ByVal note As String, ByVal spokecode As String) As Integer
        Return GetInternalObject().addnote(note, spokecode)
    End Function

    ''' <summary>
    ''' Add a note
    ''' </summary>
    ''' <param name="note">The note.</param>
    ''' <returns>Value of PowerBuilder addnote.</returns>
    <ComVisible(False)>
    <DispId(2)>
    Public Function AddNote(ByVal note As String, ByVal spokecode As String, ByVal recalluser As String, ByVal recalldatetime As Date) As Integer
        ' The recall time is split into its date, with the time set to midnight, and a 24-hour
        ' "HH:mm" string. Seconds are dropped, so 14:05:59 is passed as "14:05". The colon is
        ' replaced by the current culture's time separator.
        Return GetInternalObject().addnote(note, spokecode, recalluser, recalldatetime.Date, recalldatetime.ToString("HH:mm"))
    End Function

    ''' <summary>
    ''' Get the notepad.
    ''' </summary>
    ''' <returns>The notepad as a string.</returns>
    <DispId(3)>
    Public Function GetNotepad() As String
        ' The Using block disposes the NotepadList even when GetFormattedNotepad throws.
        Using notes As NotepadList = New NotepadList(AppObject)
            ' The notepad is looked up by the id given to the last Load, not by any row's data. It
            ' therefore still describes the loaded lead after rows are edited or added.
            Return notes.GetFormattedNotepad("lead", CStr(_id))
        End Using
    End Function

    ''' <summary>
    ''' Update the lead status.
    ''' </summary>
    ''' <param name="row">The lead row to update</param>
    ''' <param name="statuscode">The status to update this lead to.</param>
    ''' <returns>The result of the status update.</returns>
    <DispId(4)>
    Public Function SetLeadStatus(ByVal row As Integer, ByVal statuscode As String, ByVal statusdetailcode As String) As Integer
        ' The status is applied to the given row of the internal object, and the stored id plays
        ' no part.
        Return GetInternalObject().setleadstatus(row, statuscode, statusdetailcode)
    End Function
#End Region

End Class
End Namespace
