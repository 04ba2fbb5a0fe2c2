' Exposes to COM clients a list built on the result of the App ObjectFactory's getmailmergelist
' call. Every public member forwards to ListObject unchanged and is redeclared here so that it
' carries this class's DispId. BuildQuickSearchSql is the exception: it is redeclared but kept out
' of COM. GetNewInternalObject decides which underlying list all of this operates on. The chosen
' constructor fixes which App supplies the ObjectFactory.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass(MailMergeList.ClassId, MailMergeList.InterfaceId, MailMergeList.EventsId)> _
Public Class MailMergeList
    Inherits ListObject

    ''' <summary>
    ''' ComClass registers the class, its interface and its events under these GUIDs. Altering any
    ''' of them stops already-registered COM clients from resolving the class.
    ''' </summary>
    Public Const ClassId As String = "6e9bfc39-93f9-45b1-b65a-4cf6842b1ce8"
    Public Const InterfaceId As String = "f013c3be-90d2-4fd9-b68a-282680a4ffcc"
    Public Const EventsId As String = "d5086605-bc45-4adf-bd8b-7a7c41448a8d"

    ''' <summary>
    ''' COM can only create the class through a constructor without arguments. This one uses
    ''' App.SharedInstance, so COM-created instances share that App.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub


    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub


    ''' <summary>
    ''' DispIds fix how late-bound COM callers reach each member, so existing numbers must stay
    ''' assigned to the same members. Query members use 1 to 8, and data, XML and export members use
    ''' 9 and up.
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
    ''' Hidden from COM by ComVisible(False). It forwards to the base implementation for .NET
    ''' callers.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' The arguments are passed through unchanged. Criteria handling, filtering and SQL building
    ''' all live in ListObject.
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
    ''' Reachable only from .NET because ComVisible(False) keeps it out of the COM interface. It
    ''' returns the base class's SQL for the search term unchanged.
    ''' </summary>
    <ComVisible(False)> _
    Public Overrides Function BuildQuickSearchSql(searchterm As String) As String
        Return MyBase.BuildQuickSearchSql(searchterm)
    End Function

    ''' <summary>
    ''' Returns the object ListObject wraps, created by the ObjectFactory of the App passed to the
    ''' constructor. This factory call is what separates this list from the other ListObject
    ''' wrappers.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getmailmergelist()
    End Function


End Class
End Namespace
