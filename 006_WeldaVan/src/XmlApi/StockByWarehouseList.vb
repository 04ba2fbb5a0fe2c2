' Wraps a stock-by-warehouse list for COM clients, built on ListObject. GetItemQuantity calls the
' late-bound internal object from the factory's getstockbywarehouselist directly. Every other
' member re-declares a ListObject member with a fixed DispId and passes its arguments through
' unchanged. Selection members such as criteria, SQL select and filter sit beside Retrieve and the
' row readers, and this class imposes no call order of its own.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CallType
Imports WeldaVan.Core

Namespace XmlApi

<ComClass(StockByWarehouseList.ClassId, StockByWarehouseList.InterfaceId, StockByWarehouseList.EventsId)> _
Public Class StockByWarehouseList
    Inherits ListObject

    ''' <summary>
    ''' COM uses this parameterless constructor, and it attaches the object to App.SharedInstance.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Makes the same kind of call as the detail class's quantity getter, with the styles passed
    ''' unchanged; the list has no quantity setter.
    ''' </summary>
    <DispId(1)> _
    Public Function GetItemQuantity(row As Integer, column As String, formatstyle As Enumerations.QuantityFormatStyle, roundingstyle As Enumerations.RoundingStyle) As String
        Return GetInternalObject().getitemquantity(row, column, formatstyle, roundingstyle)
    End Function

    ''' <summary>
    ''' These overrides add only DispIds. DispId numbers are scoped to each interface, so values
    ''' that also appear on the detail class do not clash.
    ''' </summary>
    <DispId(15)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(13)> _
    Public Overrides Function GetItem(row As Integer, column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(17)> _
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(18)> _
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(20)> _
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(10)> _
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(11)> _
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(12)> _
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(14)> _
    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(21)> _
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' The field, value and matchtype arguments go to the base unchanged; this class does no
    ''' validation of its own.
    ''' </summary>
    <DispId(3)> _
    Public Overrides Function AddSelectCriteria([field] As String, value As String, matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria([field], value, matchtype)
    End Function

    ''' <summary>
    ''' The raw SQL text is passed through exactly as given, with no checking here.
    ''' </summary>
    <DispId(4)> _
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function

    <DispId(5)> _
    Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function

    <DispId(6)> _
    Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function

    <DispId(2)> _
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function

    <DispId(8)> _
    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function

    ''' <summary>
    ''' The filter string is forwarded untouched, and the base's integer result is returned as is.
    ''' </summary>
    <DispId(9)> _
    Public Overrides Function SetFilter(filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function

    <DispId(7)> _
    Public Overrides Function SetSqlSelect(sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function

    ''' <summary>
    ''' Overrides the base hook with the stock-by-warehouse list object from the app's factory.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getstockbywarehouselist()
    End Function

#Region "Attributes for Com Registration"
    ''' <summary>
    ''' COM identity GUIDs read by the ComClass attribute; changing them breaks clients registered
    ''' against the current values.
    ''' </summary>
    Public Const ClassId As String = "37671609-061e-40ee-a9ec-a1174e884cb7"
    Public Const InterfaceId As String = "de30fa94-cb93-41d1-b390-ce8360232344"
    Public Const EventsId As String = "74f6dd95-efa1-4ac8-9061-92a58fdecfab"
#End Region

End Class
End Namespace
