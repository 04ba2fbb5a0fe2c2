' Exposes a problem list to COM clients as a wrapper over a list object that the application's
' ObjectFactory creates. Every public member, including the selection, SQL, filter and Retrieve
' members, forwards unchanged to ListObject. What this class adds is therefore its COM identity,
' its dispatch numbering, and the factory call in GetNewInternalObject that picks the object
' ListObject works on.
Imports System.Runtime.InteropServices
Imports Sybase.PowerBuilder
Imports WeldaVan.XmlApi

Namespace XmlApi
''' <summary>
''' ComClass registers the class and its two interfaces under the GUID constants below. New values
''' would make the class a different COM type to existing clients.
''' </summary>
<ComClass(ProblemList.ClassId, ProblemList.InterfaceId, ProblemList.EventsId)> _
Public Class ProblemList
    Inherits ListObject

    Public Const ClassId As String = "a1e0afb3-0764-4669-b670-5a7b4cfa85d4"
    Public Const InterfaceId As String = "ca1a51a6-b054-49ab-b485-df5d4861cd7e"
    Public Const EventsId As String = "bd2ff92c-4cef-4c4f-a5a5-ee58999549d9"

    ''' <summary>
    ''' Needed for COM creation, which passes no arguments, so the shared App is used. Pass an App
    ''' explicitly from .NET to bind another one.
    ''' </summary>
    Public Sub New()
        Me.new(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.new(appObject)
    End Sub

    ''' <summary>
    ''' Dispatch numbers must stay fixed once clients exist. This class uses the same layout as the
    ''' other list wrappers: querying at 1 to 8 and data access at 9 to 20, with 18 unused.
    ''' </summary>
    <DispId(14)> _
    Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData()
    End Function

    <DispId(12)> _
    Public Overrides Function GetItem(row As Integer, column As String) As String
		Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
		Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)> _
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
		Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
		Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(19)> _
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(9)> _
    Public Overrides Function GetXml() As String
		Return MyBase.GetXml()
    End Function

    <DispId(10)> _
    Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd()
    End Function

    <DispId(11)> _
    Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount()
    End Function

    <DispId(13)> _
    Public Overrides Function SetSourceXml(xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)> _
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' ComVisible(False) keeps Dispose off the COM interface. Overloads lets it sit beside the base
    ''' members without hiding them.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
		MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' These query members go through MyBase, so any handling that ListObject adds around the
    ''' internal call applies here as well.
    ''' </summary>
    <DispId(2)> _
    Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
		Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function

    <DispId(3)> _
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
		Return MyBase.AddSelectCriteriaSql(sql)
    End Function

    <DispId(4)> _
    Public Overrides Function ClearSelectCriteria() As Integer
		Return MyBase.ClearSelectCriteria()
    End Function

    <DispId(5)> _
    Public Overrides Function GetSqlSelect() As String
		Return MyBase.GetSqlSelect()
    End Function

    <DispId(1)> _
    Public Overrides Function Retrieve() As Integer
		Return MyBase.Retrieve()
    End Function

    <DispId(7)> _
    Public Overrides Function GetFilter() As String
		Return MyBase.GetFilter()
    End Function

    <DispId(8)> _
    Public Overrides Function SetFilter(filter As String) As Integer
		Return MyBase.SetFilter(filter)
    End Function

    <DispId(6)> _
    Public Overrides Function SetSqlSelect(sql As String) As Integer
		Return MyBase.SetSqlSelect(sql)
    End Function

    ''' <summary>
    ''' The factory method getproblemlist is called late-bound, so a wrong name fails only when an
    ''' instance first needs its object.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getproblemlist
    End Function

End Class
End Namespace
