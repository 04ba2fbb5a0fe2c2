' Exposes to COM clients a list built on whatever the App's ObjectFactory returns from
' getleadactionloglist. Every public member forwards unchanged to ListObject, so the class adds no
' behaviour of its own; each redeclaration exists so the member carries a fixed DispId in this
' class's COM interface. GetNewInternalObject is the one class-specific piece: it decides which
' underlying list the inherited code works on. The constructor chosen only fixes which App, and so
' which ObjectFactory, that object comes from.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClass(LeadActionLogList.ClassId, LeadActionLogList.InterfaceId, LeadActionLogList.EventsId)> _
Public Class LeadActionLogList
    Inherits ListObject

    ''' <summary>
    ''' The ComClass attribute uses these three GUIDs as the class, interface and events
    ''' identifiers. COM clients registered against them stop finding the class if any one changes,
    ''' so they must stay fixed once published.
    ''' </summary>
    Public Const ClassId As String = "d80adf48-ae9f-49ad-8b6f-4548cc91e476"
    Public Const InterfaceId As String = "e26196a0-e65e-449c-abd1-1fc20259d466"
    Public Const EventsId As String = "cf95a542-8e96-47b5-968b-1713e689da44"

    ''' <summary>
    ''' COM can only create the class through a constructor without arguments. This one falls back
    ''' to App.SharedInstance and chains to the overload below, so COM-created instances all draw on
    ''' that shared App.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub


    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub


    ''' <summary>
    ''' Late-bound COM callers can reach members by DispId. Renumbering a member therefore sends
    ''' existing callers to a different member. In this class the query members use 1 to 8 and the
    ''' data, XML and file members use 9 and up.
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
    ''' ComVisible(False) keeps Dispose out of the COM interface, so only .NET callers can reach it.
    ''' It just forwards to the base implementation.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' matchtype is passed through as a raw Integer. What the criteria, filter and SQL members do,
    ''' and how they combine, is decided entirely in ListObject.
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
    ''' Supplies the object ListObject wraps, taken from the ObjectFactory of the App passed to the
    ''' constructor. Swapping this factory call changes which data the whole class serves.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getleadactionloglist()
    End Function


End Class
End Namespace
