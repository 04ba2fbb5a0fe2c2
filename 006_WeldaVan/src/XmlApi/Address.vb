' Exposes address records to COM and scripting clients as a thin wrapper over DetailObject. Each
' data method is re-declared here only to pass its arguments straight to the base class, so it
' gets a fixed DispId on this class's own COM interface, while the behaviour stays in
' DetailObject. The one address-specific piece is GetNewInternalObject, which asks the App's
' object factory for the record object that the base methods and Load work on. Load forwards a key
' to that internal object, and the array overload lets late-bound callers reach the same path.
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' This class represents an Address record
''' </summary>
<ComClass(Address.ClassId, Address.InterfaceId, Address.EventsId)> _
Public Class Address
    Inherits DetailObject

#Region "COM GUIDs"
    ''' <summary>
    ''' These GUIDs feed the ComClass attribute and form the registered COM identity of the class,
    ''' its interface and its event interface, so changing any of them breaks clients bound to the
    ''' old values.
    ''' </summary>
    Public Const ClassId As String = "747ce4d8-c4d5-41ee-83b6-0b7e81e53fc6"
    Public Const InterfaceId As String = "587a9bc0-a086-4657-8ffa-b8c3ff487a41"
    Public Const EventsId As String = "a2b11fa2-66e3-4c46-967b-8c773eca5121"
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Default constructor that uses App.SharedInstance
    ''' </summary>
    ''' <remarks>Only valid if App.Initialize() is called prior to instantiation of this class.</remarks>
    Sub New()
        ' Chains to the parameterised constructor, so all set-up runs once, in DetailObject's
        ' constructor, using the shared App.
        Me.New(App.SharedInstance)
    End Sub
    ''' <summary>
    ''' Constructor that uses an App instance as a parameter
    ''' </summary>
    ''' <param name="appObject">Instance to the WeldaVan.XmlApi App object</param>
    Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "COM Exposed Methods"
    ''' <summary>
    ''' COM clients call by dispatch ID, so each number in this region must stay unique within the
    ''' class and unchanged once published; the body only forwards to DetailObject.
    ''' </summary>
    <DispId(13)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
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
    ''' Kept off the COM interface and declared Overloads, so .NET callers holding this type still
    ''' reach the base Dispose.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    <DispId(7)> _
    Public Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(4)> _
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(3)> _
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)> _
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)> _
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)> _
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Load an Address object from the database
    ''' </summary>
    ''' <param name="id">The typed key of the Address</param>
    <DispId(1)> _
    Public Overloads Function Load(ByVal id As Integer) As Integer
        ' The key goes to the internal object obtained through GetInternalObject, and whatever
        ' that Load returns is passed back unchanged as the status.
        Return GetInternalObject.Load(id)
    End Function

    ''' <summary>
    ''' Load from an array
    ''' </summary>
    ''' <param name="arguments"></param>
    ''' <returns></returns>
    ''' <remarks>Used by scripting languages</remarks>
    <ComVisible(False)> _
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' The Integer type argument makes AddressOf Load bind to the Load(Integer) overload rather
        ' than this array overload, so the call cannot recurse into itself.
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

#End Region

#Region "Internal Methods"
    Protected Overrides Function GetNewInternalObject() As Object
        ' Supplies DetailObject with its underlying record object; this factory call is what ties
        ' the wrapper to address data.
        Return AppObject.ObjectFactory.getaddress()
    End Function

#End Region

End Class
End Namespace
