' Exposes an editable extra-data record for a problem to COM clients, built on XtraObject. It
' follows the same pattern as the detail wrappers. Reading and editing members forward unchanged
' to the base class. Load by id goes straight to the internal object. The hidden array form of
' Load funnels into the integer overload through UpdateObject.LoadFromArray. Unlike
' ProblemProduct, it offers neither Duplicate nor NewRecord.
Imports System.Runtime.InteropServices
Imports Sybase.PowerBuilder
Imports WeldaVan.XmlApi

Namespace XmlApi
''' <summary>
''' ComClass ties the class to the GUIDs below. These values must stay unchanged for registered COM
''' clients.
''' </summary>
<ComClass(ProblemXtra.ClassId, ProblemXtra.InterfaceId, ProblemXtra.EventsId)> _
Public Class ProblemXtra
    Inherits XtraObject

    Public Const ClassId As String = "a0cb41d8-a497-444c-acb7-575e1946b003"
    Public Const InterfaceId As String = "35a973eb-c410-4975-ac48-1b06c5c4cb73"
    Public Const EventsId As String = "52258e44-c3b6-410c-928a-e327f838dfdf"

    ''' <summary>
    ''' The argument-free constructor that COM uses. It binds to App.SharedInstance.
    ''' </summary>
    Public Sub New()
        Me.new(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.new(appObject)
    End Sub

    ''' <summary>
    ''' Numbering follows the detail layout, with data access at 8 to 19. Because there is no
    ''' Duplicate or NewRecord, ids 4 and 7 are unassigned here.
    ''' </summary>
    <DispId(13)> _
    Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData()
    End Function

    <DispId(11)> _
    Public Overrides Function GetItem(row As Integer, column As String) As String
		Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
		Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
		Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)> _
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
		Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)> _
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(8)> _
    Public Overrides Function GetXml() As String
		Return MyBase.GetXml()
    End Function

    <DispId(9)> _
    Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd()
    End Function

    <DispId(10)> _
    Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount()
    End Function

    <DispId(12)> _
    Public Overrides Function SetSourceXml(xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)> _
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Kept off COM, so it has no dispatch id. .NET owners call it to run the base cleanup.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
		MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Save's autocommit flag is handed to XtraObject unchanged, and the base class decides what it
    ''' means.
    ''' </summary>
    <DispId(3)> _
    Public Overrides Function Save(autocommit As Boolean) As Integer
		Return MyBase.Save(autocommit)
    End Function

    <DispId(2)> _
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
		Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
		Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
		Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' Calls the internal object's load late-bound with the id, skipping XtraObject, and returns
    ''' its integer result as is.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(id As Integer) As Integer
		Return GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' Hidden from COM despite reusing DispId 1. It hands the argument array and the integer Load
    ''' overload to UpdateObject.LoadFromArray.
    ''' </summary>
    <ComVisible(False), DispId(1)> _
    Public Overrides Function Load(arguments() As Object) As Integer
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Gets the backing object from the App's ObjectFactory through getproblemxtra, which is
    ''' resolved at run time.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getproblemxtra
    End Function

End Class
End Namespace
