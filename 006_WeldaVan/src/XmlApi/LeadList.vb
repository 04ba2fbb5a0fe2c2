' Exposes to COM clients a list built on the result of the App ObjectFactory's getleadlist call.
' All public members pass straight through to ListObject and are redeclared so that each carries
' this class's own DispId. GetNewInternalObject is where the class differs from a bare ListObject:
' it decides which underlying list the inherited code works on. The chosen constructor only
' determines which App supplies the ObjectFactory.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass(LeadList.ClassId, LeadList.InterfaceId, LeadList.EventsId)> _
Public Class LeadList
    Inherits ListObject

    ''' <summary>
    ''' ComClass registers the class under these class, interface and events GUIDs. Once clients are
    ''' registered against them, changing any of them breaks those clients.
    ''' </summary>
    Public Const ClassId As String = "dd64b889-0745-48f9-a151-bc471784dc1e"
    Public Const InterfaceId As String = "7e292c40-62a6-4c24-b02f-244a52c53ee7"
    Public Const EventsId As String = "7e7b222a-1a31-4318-8f2c-386be4dfc0d9"

    ''' <summary>
    ''' COM needs a constructor without arguments. This one uses App.SharedInstance, so every
    ''' COM-created LeadList shares that App.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub


    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub


    ''' <summary>
    ''' DispIds fix how late-bound COM callers reach each member, so existing numbers must not be
    ''' reused or shuffled. Here selection members take 1 to 8, and data, XML and export members
    ''' take 9 and up.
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
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As Date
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
    Public Overrides Function SaveAs(filename As String, savetype As Integer, _
                                     includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM through ComVisible(False), so COM clients cannot call it. For .NET callers
    ''' it simply forwards to the base.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' The field, value and matchtype arguments are forwarded untouched. How they are stored and
    ''' applied is up to ListObject.
    ''' </summary>
    <DispId(2)> _
    Public Overrides Function AddSelectCriteria(field As String, value As String, _
                                                matchtype As Integer) As Integer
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
    ''' Returns the object that ListObject wraps, created by the ObjectFactory of the App given at
    ''' construction. This call alone decides what kind of list the class serves.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getleadlist()
    End Function


End Class
End Namespace
