' Exposes a list of divisions to COM clients as a creatable class. Every public member forwards
' unchanged to the ListObject base: row and column reads, XML output, saving to file, and the
' selection members that set criteria, raw SQL and filters and then call Retrieve. The class keeps
' no state of its own, so any required order between building the selection and calling Retrieve
' is whatever the base enforces. The internal object comes from the application's object factory
' through GetNewInternalObject.
Imports System
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' Class, interface and events GUIDs, in that order; each must match its constant below.
''' </summary>
<ComClass("d1c4da3b-895d-4c98-9864-1b83bb37e1d7", "a97bec37-ec34-485f-acd1-baaf620856f1", "12993ad4-f41c-4316-9396-f8527c58ec21")>
Public Class DivisionList
    Inherits WeldaVan.ListObject
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "d1c4da3b-895d-4c98-9864-1b83bb37e1d7"
    Public Const InterfaceId As String = "a97bec37-ec34-485f-acd1-baaf620856f1"
    Public Const EventsId As String = "12993ad4-f41c-4316-9396-f8527c58ec21"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        ' COM creation cannot pass arguments, so this binds the instance to App.SharedInstance.
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Every override here only calls the base; redeclaring it puts it on the COM interface that
    ''' ComClass generates from the class's own public members, while the result codes come from the
    ''' base.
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
    ''' Hidden from COM by ComVisible(False); .NET callers use it to reach the base cleanup.
    ''' </summary>
    <ComVisible(False)>
    Public Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Field, value and match type pass through as given; what each matchtype value means is
    ''' decided by the base.
    ''' </summary>
    Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function

    ''' <summary>
    ''' Raw SQL goes to the base unchanged; this class neither checks nor escapes it.
    ''' </summary>
    Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function

    Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function

    Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function

    ''' <summary>
    ''' Whatever criteria, SQL and filter the base holds at this point are what it uses.
    ''' </summary>
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function

    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function

    Public Overrides Function SetFilter(ByVal filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function

    Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function


    ''' <summary>
    ''' Hook declared by the base; returns a new division list object from the application's
    ''' factory, and the base decides when it is called.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getdivisionlist()
    End Function

End Class
End Namespace
