' Exposes an editable quote line to COM clients. Besides the reading members, it has SetItem,
' SetItemNumber, SetItemDateTime and Save, all redeclared only for their DispIds and passed
' through to XtraObject. Load by line id goes straight to the internal object, which
' GetNewInternalObject obtains from the AppObject's ObjectFactory. The array form of Load is
' hidden from COM; it hands its arguments and the Integer overload to UpdateObject.LoadFromArray.
Imports System.Runtime.InteropServices
Imports WeldaVan.Enumerations

Namespace XmlApi

''' <summary>
''' The GUIDs below fix this class's COM identity. Changing them breaks clients registered against
''' the current values.
''' </summary>
<ComClass(QuoteLineXtra.ClassId, QuoteLineXtra.InterfaceId, QuoteLineXtra.EventsId)> _
Public Class QuoteLineXtra
    Inherits XtraObject

#Region "COM GUIDs"
    Public Const ClassId As String = "094eb690-8bb8-4ca3-b649-4879b49d4067"
    Public Const InterfaceId As String = "59c05788-53f0-457d-ab57-5a3c7b79edbd"
    Public Const EventsId As String = "e3e5741b-116a-49d0-aca1-d3bda7350da7"
#End Region

    Public Sub New()

        Me.New(App.SharedInstance)

    End Sub

    Public Sub New(appObject As App)

        MyBase.New(appObject)

    End Sub

    Protected Overrides Function GetNewInternalObject() As Object

        Return AppObject.ObjectFactory.GetQuoteLineXtra()

    End Function

    <DispId(13)> _
    Public Overrides Function ClearData() As Integer

        Return MyBase.ClearData()

    End Function

    <DispId(11)> _
    Public Overrides Function GetItem(row As Integer, column As String) As String

        Return MyBase.GetItem(row, column)

    End Function

    <DispId(15)> _
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime

        Return MyBase.GetItemDateTime(row, column)

    End Function

    <DispId(16)> _
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String

        Return MyBase.GetItemFormatted(row, column)

    End Function

    <DispId(14)> _
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double

        Return MyBase.GetItemNumber(row, column)

    End Function

    <DispId(18)> _
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String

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
    Public Overrides Function SetSourceXml(xml As String) As Integer

        Return MyBase.SetSourceXml(xml)

    End Function

    <DispId(19)> _
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer

        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)

    End Function

    <ComVisible(False)> _
    Public Overloads Sub Dispose()

        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' autocommit is passed to XtraObject unchanged, and its Integer result is returned as is.
    ''' </summary>
    <DispId(3)> _
    Public Overrides Function Save(autocommit As Boolean) As Integer

        Return MyBase.Save(autocommit)

    End Function

    ''' <summary>
    ''' The three setters differ only in the value type (String, Double, Date). Each returns the
    ''' base class's Integer result untouched.
    ''' </summary>
    <DispId(2)> _
    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer

        Return MyBase.SetItem(row, column, value)

    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer

        Return MyBase.SetItemDateTime(row, column, value)

    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer

        Return MyBase.SetItemNumber(row, column, value)

    End Function

    ''' <summary>
    ''' COM clients see only this Load as DispId 1: the array overload below also declares DispId 1
    ''' but is ComVisible(False).
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(lineid As Integer) As Integer

        Return GetInternalObject().Load(lineid)

    End Function

    ''' <summary>
    ''' Overrides XtraObject's array-based Load. A Func(Of Integer, Integer) can bind only to the
    ''' Load(Integer) overload above, so the call ends at the internal object's Load with whatever
    ''' Integer LoadFromArray passes in.
    ''' </summary>
    <ComVisible(False), DispId(1)> _
    Public Overloads Overrides Function Load(arguments As Object()) As Integer

        Return UpdateObject.LoadFromArray(Of Integer)(arguments, New Func(Of Integer, Integer)(AddressOf Load))

    End Function

End Class

End Namespace
