' Exposes a list of sales-ledger rows to COM clients as a creatable class built on ListObject.
' Every public member forwards to the base class unchanged. The class's own work is fixing DispIds
' for COM and naming ObjectFactory.getsledgerlist() as the source of the internal object through
' GetNewInternalObject. The selection members (criteria, SQL select, filter) and Retrieve take
' DispIds 1 to 8. The data-access members reuse the numbers SalesLedger gives members of the same
' name.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' These GUIDs must stay identical to ClassId, InterfaceId and EventsId below, in the same order.
''' </summary>
<ComClass("9d6de4e8-1ca0-4a1e-8ab8-3d43ae5c3a98", "967b2090-fefe-4a0c-9ffb-71e0f53afba2", "b46fd3dc-1d85-46c9-8822-36861bd70b50")>
Public Class SalesLedgerList
    Inherits ListObject
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "9d6de4e8-1ca0-4a1e-8ab8-3d43ae5c3a98"
    Public Const InterfaceId As String = "967b2090-fefe-4a0c-9ffb-71e0f53afba2"
    Public Const EventsId As String = "b46fd3dc-1d85-46c9-8822-36861bd70b50"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        ' Instances created through COM all share App.SharedInstance.
        Me.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SalesLedgerList" /> class with 
    ''' the specified app object.
    ''' </summary>
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' DispIds 9 to 20 on this interface match SalesLedger's for the same members. Keep them unique
    ''' here, because COM clients call by number.
    ''' </summary>
    <DispId(14)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(12)>
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)>
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)>
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)>
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(19)>
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(9)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(10)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(11)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(13)>
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)>
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

#Region " IDisposable Support "

    ''' <summary>
    ''' Hidden from COM. It is declared Overloads rather than Overrides and only calls the base
    ''' Dispose.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

#End Region

#Region " List Object "

    ''' <summary>
    ''' Field, value and matchtype pass to ListObject unchanged, and this class does not interpret
    ''' matchtype.
    ''' </summary>
    <DispId(2)>
    Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function

    <DispId(3)>
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function

    <DispId(4)>
    Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function

    <DispId(5)>
    Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function

    ''' <summary>
    ''' Retrieve holds DispId 1 and forwards with no arguments. Any criteria, SQL or filter set
    ''' through the other members reach it only through state held by ListObject.
    ''' </summary>
    <DispId(1)>
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function

    <DispId(7)>
    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function

    <DispId(8)>
    Public Overrides Function SetFilter(filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function

    <DispId(6)>
    Public Overrides Function SetSqlSelect(sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function

#End Region

    ''' <summary>
    ''' Typed as Object, so the list object from getsledgerlist() is used through calls resolved by
    ''' name at run time.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object

        Return AppObject.ObjectFactory.getsledgerlist()

    End Function

End Class
End Namespace
