' Exposes a document list to COM callers through fixed class, interface and events IDs, with each
' public member forwarding unchanged to the ListObject base. The query members hold DispIds 1 to
' 8, and the data and export members hold 9 to 20. Late-bound clients that cached these numbers
' keep working only while the numbers stay put. The wrapped object comes from the application's
' object factory through GetNewInternalObject. The constructor used decides which App supplies
' that factory.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClassAttribute(DocumentList.ClassId, DocumentList.InterfaceId, DocumentList.EventsId)> _
Public Class DocumentList
    Inherits ListObject
    ''' <summary>
    ''' Changing any of these three GUIDs makes this a different COM type to clients already
    ''' registered against it, so they must stay fixed once published.
    ''' </summary>
    Public Const ClassId As String = "41d363f7-0796-4612-8335-afbf20855793"
    Public Const InterfaceId As String = "62e54858-8ed2-4271-b8f5-f417de64eec4"
    Public Const EventsId As String = "4f1d1613-9886-48ff-860a-50e1b632451e"

    Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' COM can only create a class that has a public parameterless constructor; this one binds the
    ''' instance to App.SharedInstance, while the other constructor lets .NET code pass its own App.
    ''' </summary>
    Sub New()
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
    ''' DispId 18 is not assigned in this class, so GetItemUrlEnc takes 19 and SaveAs takes 20;
    ''' InventoryList uses the same numbering.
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
    ''' Hidden from COM, so only .NET callers reach the base Dispose through this overload.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' AddSelectCriteria, AddSelectCriteriaSql and ClearSelectCriteria take DispIds 2 to 4, just
    ''' after Retrieve at 1; InventoryList uses the same values, so a script written against one
    ''' list class uses the same IDs on the other.
    ''' </summary>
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
    ''' Names getdocumentlist as the factory method behind this class's wrapped object; this is the
    ''' one line that separates it from InventoryList.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getdocumentlist()
    End Function
End Class
End Namespace
