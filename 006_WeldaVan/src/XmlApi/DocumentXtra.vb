' Exposes an editable document record to COM, with each read, edit and save member forwarding to
' the XtraObject base under a fixed DispId. Load by id is the one COM member that skips the base
' class and calls load directly on whatever GetInternalObject returns. The array form of Load
' funnels into that call through UpdateObject.LoadFromArray. Every member this class shares with
' Inventory has the same DispId there, leaving 4, 7 and 17 unassigned here.
Imports System.Runtime.InteropServices

Namespace XmlApi
<ComClassAttribute(DocumentXtra.ClassId, DocumentXtra.InterfaceId, DocumentXtra.EventsId)> _
Public Class DocumentXtra
    Inherits XtraObject
    ''' <summary>
    ''' These GUIDs identify the class, its interface and its events to registered COM clients, so
    ''' editing any of them breaks existing bindings.
    ''' </summary>
    Public Const ClassId As String = "da98ca43-6324-4f32-944a-389192336b23"
    Public Const InterfaceId As String = "2b1bb105-d093-49d3-b60e-7a8aa8ec19e3"
    Public Const EventsId As String = "7742cb59-c44d-453e-8381-930cc66ef0f3"

    Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' COM needs a public parameterless constructor to create the class; this one ties the instance
    ''' to App.SharedInstance, while the other constructor lets .NET code supply its own App.
    ''' </summary>
    Sub New()
        MyClass.New(App.SharedInstance)
    End Sub

    <DispId(13)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)> _
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)> _
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(8)> _
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(9)> _
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(10)> _
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(12)> _
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)> _
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM; .NET callers release the object through this overload, which forwards to
    ''' the base Dispose.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(3)> _
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)> _
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As DateTime) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' Calls the wrapped object's load directly instead of going through the base class, and is the
    ''' id-based entry point COM clients see as DispId 1.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(ByVal id As Integer) As Integer
        Return Me.GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' Hidden from COM, so sharing DispId 1 with the Integer overload causes no clash on the COM
    ''' interface. It hands the argument array and this class's Load to UpdateObject.LoadFromArray,
    ''' with Integer as the type argument.
    ''' </summary>
    <ComVisible(False)> _
    <DispId(1)> _
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Names getdocumentxtra as the factory method behind this class's wrapped object.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getdocumentxtra()
    End Function
End Class
End Namespace
