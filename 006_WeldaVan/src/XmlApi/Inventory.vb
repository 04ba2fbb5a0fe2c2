' Exposes an inventory record to COM callers, with reads, edits, new records, duplication and
' saving all forwarding to the DetailObject base under fixed DispIds. Load by id bypasses the base
' and calls load on the object from GetInternalObject, and the array overload funnels into it
' through UpdateObject.LoadFromArray. AddToContractSchedule is open only to .NET callers and asks
' AppObject for a minimum version before reaching the wrapped object. Members shared with
' DocumentXtra keep the same DispIds, and NewRecord at 4 and Duplicate at 7 take the numbers that
' class leaves free.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClassAttribute(Inventory.ClassId, Inventory.InterfaceId, Inventory.EventsId)> _
Public Class Inventory
    Inherits DetailObject
    ''' <summary>
    ''' These GUIDs fix the COM identity of the class, its interface and its events; changing one
    ''' makes registered clients lose the type.
    ''' </summary>
    Public Const ClassId As String = "7157d318-077e-49a0-805a-93fc617eafed"
    Public Const InterfaceId As String = "70a62531-d7f2-4a95-b778-0d25169ef829"
    Public Const EventsId As String = "ef6863d2-4d7d-4cb4-b04b-4f757f8fc486"

    Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Sub New()
        ' COM creation requires a public parameterless constructor; this one uses
        ' App.SharedInstance, whereas .NET code can choose an App through the other constructor.
        MyClass.New(App.SharedInstance)
    End Sub

    <DispId(13)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)> _
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)> _
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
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
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)> _
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Kept off the COM interface; only .NET code disposes the object through this overload.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Takes DispId 7, and NewRecord takes 4, so the members this class shares with DocumentXtra
    ''' keep equal IDs in both classes.
    ''' </summary>
    <DispId(7)> _
    Public Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(4)> _
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(3)> _
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)> _
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As DateTime) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' Goes straight to the wrapped object's load rather than the base class; COM clients see this
    ''' overload as DispId 1.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(ByVal id As Integer) As Integer
        Return Me.GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' Hidden from COM so its DispId 1 does not collide with the Integer overload. It passes the
    ''' arguments and this class's Load to UpdateObject.LoadFromArray, typed for Integer.
    ''' </summary>
    <ComVisible(False)> _
    <DispId(1)> _
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getinventory()
    End Function

    ''' <summary>
    ''' Not visible to COM, so only .NET code can add an inventory record to a contract schedule.
    ''' </summary>
    <ComVisible(False)> _
    Public Function AddToContractSchedule(ByVal scheduleId As Integer) As Integer
        ' The version check runs before the wrapped call, so if it throws, addtocontractschedule
        ' is never reached; the version is passed as a string.
        AppObject.VerifyMinimumVersion("699401000")
        Return GetInternalObject().addtocontractschedule(scheduleId)
    End Function
End Class
End Namespace
