' Wraps a product-item data object for COM clients, with the XtraObject base doing the work. Row
' and column reads and writes, XML import and export, saving and clearing are overrides that
' return the base result unchanged. Loading by operating company and product code is different: it
' calls load on the late-bound internal object from GetInternalObject. That object is built by
' this class's GetNewInternalObject override through the app's object factory.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' The three constants below become the COM class, interface and events identifiers, so changing
''' any of them changes the identity that registered COM clients bind to.
''' </summary>
<ComClass(ProductItemXtra.ClassId, ProductItemXtra.InterfaceId, ProductItemXtra.EventsId)>
Public Class ProductItemXtra
    Inherits XtraObject

    Public Const ClassId As String = "6f752a4a-5c16-499c-86a4-898508b0effa"
    Public Const InterfaceId As String = "dd220272-29fb-4adb-8e04-cd77b468ad22"
    Public Const EventsId As String = "ed48b304-034c-406c-8248-a46d035e0fa3"

    ''' <summary>
    ''' COM creation needs a public parameterless constructor; this one binds the object to the
    ''' shared App instance, while the other overload lets .NET callers supply their own App.
    ''' </summary>
    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Each override here only attaches a DispId to the base member, so late-bound COM callers get
    ''' these fixed dispatch numbers; the behaviour is entirely the base class's.
    ''' </summary>
    <DispId(13)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)>
    Public Overrides Function GetItem(row As Integer, column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)>
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)>
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)>
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)>
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(8)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(9)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(10)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(12)>
    Public Overrides Function SetSourceXml(xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)>
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Dispose is hidden from COM and declared Overloads, so COM clients cannot call it and .NET
    ''' callers reach the base Dispose.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(3)>
    Public Overrides Function Save(autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)>
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)>
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)>
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' Shares DispId 1 with the array overload below, which is hidden from COM, so COM callers
    ''' reach this two-string form; load is resolved at run time on the late-bound internal object.
    ''' </summary>
    <DispId(1)>
    Public Overloads Function Load(operatingcompany As String, productcode As String) As Integer
        Return GetInternalObject().load(operatingcompany, productcode)
    End Function

    ''' <summary>
    ''' Array form of Load for .NET callers: LoadFromArray gets String, String as type arguments to
    ''' match the two parameters of the typed Load it is handed.
    ''' </summary>
    <ComVisible(False)>
    <DispId(1)>
    Public Overrides Function Load(arguments As Object()) As Integer
        Return LoadFromArray(Of String, String)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Supplies the internal object that Load and the base members act on, created by the app's
    ''' object factory.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getproditemxtra()
    End Function
End Class
End Namespace
