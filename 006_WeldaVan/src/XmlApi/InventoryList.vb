' Exposes an inventory list to COM through fixed GUIDs, with every public member passing its
' arguments unchanged to the ListObject base. Query building and retrieval sit at DispIds 1 to 8,
' and row access, XML and export sit at 9 to 20. The numbering is the same as DocumentList's, so
' late-bound scripts can switch between the two list types without new IDs. Which object the base
' works on is chosen in GetNewInternalObject through the application's object factory.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClassAttribute(InventoryList.ClassId, InventoryList.InterfaceId, InventoryList.EventsId)> _
Public Class InventoryList
    Inherits ListObject
    ''' <summary>
    ''' Registered COM clients bind to these three GUIDs, so they must not change once the class has
    ''' been published.
    ''' </summary>
    Public Const ClassId As String = "44833f84-ad31-41b7-b966-569b35383ad7"
    Public Const InterfaceId As String = "d4072eff-89df-4487-b70a-bc67db6fde2d"
    Public Const EventsId As String = "75343896-b8bf-4326-9169-9529b5495d1c"

    Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Sub New()
        ' COM activation needs this public parameterless constructor; it wires the list to
        ' App.SharedInstance, while the other constructor accepts any App.
        MyClass.New(App.SharedInstance)
    End Sub

    <DispId(14)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(12)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)> _
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    ''' <summary>
    ''' DispId 18 is left unassigned here as in DocumentList, which puts GetItemUrlEnc at 19 and
    ''' SaveAs at 20.
    ''' </summary>
    <DispId(19)> _
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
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
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)> _
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM; .NET callers release the list through this overload, which forwards to the
    ''' base.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(2)> _
    Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function

    <DispId(3)> _
    Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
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

    ''' <summary>
    ''' Retrieve holds DispId 1, and the criteria, SQL and filter members follow at 2 to 8.
    ''' </summary>
    <DispId(1)> _
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function

    <DispId(7)> _
    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function

    <DispId(8)> _
    Public Overrides Function SetFilter(ByVal filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function

    <DispId(6)> _
    Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function

    ''' <summary>
    ''' Names getinventorylist as the factory method for the wrapped object; it is the only line
    ''' that distinguishes this class from DocumentList.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getinventorylist()
    End Function
End Class
End Namespace
