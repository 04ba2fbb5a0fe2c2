' Wraps a single stock-by-warehouse detail object for COM clients. Most members re-declare
' DetailObject members to pin their DispIds and pass straight through to the base. The quantity
' accessors and the three-string Load instead call the late-bound internal object that the
' factory's getstockbywarehouse returns. The array-taking Load is hidden from COM; it hands its
' arguments to UpdateObject.LoadFromArray together with the three-string Load, so both load paths
' are tied to the same internal call.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CallType
Imports WeldaVan.Core

Namespace XmlApi

<ComClass(StockByWarehouse.ClassId, StockByWarehouse.InterfaceId, StockByWarehouse.EventsId)> _
Public Class StockByWarehouse
    Inherits DetailObject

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
    ''' The format and rounding styles are passed unchanged; the internal object does the formatting
    ''' and returns the quantity as text.
    ''' </summary>
    <DispId(1)> _
    Public Function GetItemQuantity(row As Integer, column As String, formatstyle As Enumerations.QuantityFormatStyle, roundingstyle As Enumerations.RoundingStyle) As String
        Return GetInternalObject().getitemquantity(row, column, formatstyle, roundingstyle)
    End Function

    ''' <summary>
    ''' The quantity arrives as formatted text, so it is handed over with the same kind of style
    ''' arguments for the internal object to interpret.
    ''' </summary>
    <DispId(2)> _
    Public Function SetItemQuantity(row As Integer, column As String, formattedquantity As String, formatstyle As Enumerations.QuantityFormatStyle, roundingstyle As Enumerations.RoundingStyle) As Integer
        Return GetInternalObject().setitemquantity(row, column, formattedquantity, formatstyle, roundingstyle)
    End Function

    ''' <summary>
    ''' From here on, each override adds only a DispId; its behavior is whatever DetailObject
    ''' implements.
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

    ''' <summary>
    ''' Hidden from COM so that Dispose stays a .NET-side call; it forwards to the base disposal.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(9)> _
    Public Overrides Function Duplicate(row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(6)> _
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(5)> _
    Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(4)> _
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(8)> _
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(7)> _
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' Shares DispId 3 with the array overload below, which is not COM-visible, so COM clients see
    ''' only this three-string form.
    ''' </summary>
    <DispId(3)> _
    Public Overloads Function Load(operatingcompany As String, product As String, warehouse As String) As Integer
        Return GetInternalObject().load(operatingcompany, product, warehouse)
    End Function

    <ComVisible(False), DispId(3)> _
    Public Overrides Function Load(arguments As Object()) As Integer
        ' The type arguments String, String, String fix the delegate shape, so AddressOf Load
        ' binds to the three-string overload rather than recursing into this one.
        Return UpdateObject.LoadFromArray(Of String, String, String)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Overrides the base hook with the stock-by-warehouse detail object from the app's factory.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getstockbywarehouse()
    End Function

#Region "Attributes for Com Registration"
    ''' <summary>
    ''' COM identity GUIDs read by the ComClass attribute; changing them breaks clients registered
    ''' against the current values.
    ''' </summary>
    Public Const ClassId As String = "6dd9500d-61e9-49df-976e-ced84c24661a"
    Public Const InterfaceId As String = "56aea49f-65bb-486d-991b-4d91ffbdfb6e"
    Public Const EventsId As String = "d837bc2e-1c3f-464c-87e6-8c94e27f96f6"
#End Region

End Class
End Namespace
