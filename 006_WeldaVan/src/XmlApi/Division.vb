' Exposes a division record to COM clients as a creatable class. Every public data member forwards
' unchanged to the DetailObject base, so row access, XML output, saving and editing behave exactly
' as the base defines them. Loading goes through Load(id), which first remembers the id and then
' asks the internal object to load it; the array overload funnels into that same method. The
' internal object comes from the application's object factory through GetNewInternalObject. The
' parameterless constructor binds to App.SharedInstance, so every COM-created instance shares that
' application object.
Imports System
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' The three GUIDs are the class, interface and events ids, in that order, and each must stay equal
''' to its constant below.
''' </summary>
<ComClass("f0c14f5f-8a0f-4e36-aaff-834b6751ae2c", "54f08294-4389-4536-ab0a-6d0342e829bc", "405e8248-49b1-4fb2-a41e-502aa59ab6f3")>
Public Class Division
    Inherits WeldaVan.DetailObject
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "f0c14f5f-8a0f-4e36-aaff-834b6751ae2c"
    Public Const InterfaceId As String = "54f08294-4389-4536-ab0a-6d0342e829bc"
    Public Const EventsId As String = "405e8248-49b1-4fb2-a41e-502aa59ab6f3"
#End Region

    ''' <summary>
    ''' Id passed to the last Load(Integer) call, and 0 until then; it is set before the internal
    ''' load runs, so it holds the new id even if that load fails.
    ''' </summary>
    Dim _id As Integer

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Only constructor that takes loadInternal, which goes to the base untouched; COM clients
    ''' cannot reach it because COM creation passes no arguments.
    ''' </summary>
    Public Sub New(ByVal appObject As App, ByVal loadInternal As Boolean)
        MyBase.New(appObject, loadInternal)
    End Sub

    ''' <summary>
    ''' Each override below only calls the base; redeclaring it here places it on the COM interface
    ''' that the ComClass attribute builds from this class's own public members.
    ''' </summary>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' ComVisible(False) keeps Dispose off the COM interface, so only .NET callers reach the base
    ''' cleanup through it.
    ''' </summary>
    <ComVisible(False)>
    Public Sub Dispose()
        MyBase.Dispose()
    End Sub

    Public Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As DateTime) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' Stores the id first, then hands it to the internal object's own load method (not this
    ''' class's Load) and returns that method's result unchanged.
    ''' </summary>
    Public Overloads Function Load(ByVal id As Integer) As Integer
        'Retain reference to key values
        _id = id

        'Call the load method on the xtra layer (which supports attribute loading)
        Return GetInternalObject.load(id)
    End Function

    ''' <summary>
    ''' LoadFromArray receives this class's Load as a delegate, and with Integer as the type
    ''' argument it binds to the Integer overload above, so _id is updated whenever that delegate is
    ''' invoked.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Hook declared by the base; returns a new division object from the application's factory, and
    ''' the base decides when it runs.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getdivision()
    End Function

End Class
End Namespace
