' Exposes a single editable problem product record to COM clients, built on DetailObject. An
' instance is bound to an App, and GetNewInternalObject obtains its backing object from that App's
' ObjectFactory. Reading, editing, Duplicate, NewRecord and Save all forward unchanged to
' DetailObject. Load by id calls the internal object directly. The array form of Load, hidden from
' COM, routes its arguments through UpdateObject.LoadFromArray to that integer overload.
Imports System.Runtime.InteropServices
Imports Sybase.PowerBuilder
Imports WeldaVan.XmlApi

Namespace XmlApi
''' <summary>
''' The three GUID constants below form the COM identity set by ComClass. Altering one breaks
''' clients registered against the old values.
''' </summary>
<ComClass(ProblemProduct.ClassId, ProblemProduct.InterfaceId, ProblemProduct.EventsId)> _
Public Class ProblemProduct
    Inherits DetailObject

    Public Const ClassId As String = "a21808c6-35c3-4550-b751-da0ee0ed90cf"
    Public Const InterfaceId As String = "25a2d027-4193-47c6-80f6-6438c818e468"
    Public Const EventsId As String = "5742e9fa-3841-4876-a559-617e11074775"

    ''' <summary>
    ''' COM instantiation requires this parameterless form, which binds to App.SharedInstance.
    ''' </summary>
    Public Sub New()
        Me.new(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.new(appObject)
    End Sub

    ''' <summary>
    ''' Detail classes number differently from list classes: 1 is Load, 2 to 7 editing and 8 to 19
    ''' data access. The same member name therefore has different ids across wrappers, as ClearData
    ''' is 13 here but 14 in the lists.
    ''' </summary>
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

    <ComVisible(False)>
    Public Overloads Sub Dispose()
		MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Passes the row index to DetailObject and returns its result unchanged. Any row validation
    ''' happens in the base class or further down.
    ''' </summary>
    <DispId(7)> _
    Public Overrides Function Duplicate(row As Integer) As Integer
		Return MyBase.Duplicate(row)
    End Function

    <DispId(4)> _
    Public Overrides Function NewRecord() As Integer
		Return MyBase.NewRecord()
    End Function

    <DispId(3)> _
    Public Overrides Function Save(autocommit As Boolean) As Integer
		Return MyBase.Save(autocommit)
    End Function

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
    ''' Bypasses DetailObject and calls the internal object's load late-bound. The id goes through
    ''' as given, and the returned integer comes back unchanged.
    ''' </summary>
    <DispId(1)> _
    Public Overloads Function Load(id As Integer) As Integer
		Return GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' It shares DispId 1 with the overload above, but ComVisible(False) keeps it off the COM
    ''' interface, so COM clients only see Load(id). AddressOf Load is bound to the delegate type
    ''' that LoadFromArray(Of Integer) expects.
    ''' </summary>
    <ComVisible(False), DispId(1)> _
    Public Overrides Function Load(arguments() As Object) As Integer
        Return UpdateObject.LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Obtains the backing record object from the App's ObjectFactory through the late-bound
    ''' getproblemproduct.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getproblemproduct
    End Function

End Class
End Namespace
