' Wraps the factory's division xtra object for COM clients as a creatable class. Row reads and
' writes, XML output, file saving and Save are all forwarded unchanged to the XtraObject base.
' Unlike the Division class, it offers no NewRecord or Duplicate and keeps no copy of the loaded
' id. Loading by id calls the internal object's load directly, and the array overload reaches that
' same method through LoadFromArray. The parameterless constructor ties every COM-created instance
' to App.SharedInstance.
Imports System
Imports System.Runtime.InteropServices

Namespace XmlApi
''' <summary>
''' Class, interface and events GUIDs, in that order; each must equal its constant below.
''' </summary>
<ComClass("7365e168-750e-4c47-acf1-91f6d799d001", "d75a28ef-e6a0-4db9-820b-7960ba4c2c76", "d851da46-8845-41c4-bc02-851c79f84a6e")>
Public Class DivisionXtra
    Inherits WeldaVan.XtraObject
#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "7365e168-750e-4c47-acf1-91f6d799d001"
    Public Const InterfaceId As String = "d75a28ef-e6a0-4db9-820b-7960ba4c2c76"
    Public Const EventsId As String = "d851da46-8845-41c4-bc02-851c79f84a6e"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
    Public Sub New()
        ' COM creation passes no arguments, so the shared application object is used here.
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Each override below only calls the base; declaring it in this class places it on the COM
    ''' interface that ComClass generates from the class's own members.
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
    ''' ComVisible(False) hides this from COM, so only .NET code calls the base cleanup through it.
    ''' </summary>
    <ComVisible(False)>
    Public Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' autocommit is passed straight to the base, and the integer it returns comes back unchanged.
    ''' </summary>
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
    ''' Returns the internal object's load result as is; unlike Division.Load, nothing about the id
    ''' is kept on this object.
    ''' </summary>
    Public Overloads Function Load(ByVal id As Integer) As Integer
        'Call the load method on the xtra layer (which supports attribute loading)
        Return GetInternalObject.load(id)
    End Function

    ''' <summary>
    ''' Passed as a delegate with Integer as the type argument, this class's Load binds to the
    ''' Integer overload above, so array loads end in the same internal load call.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function


    ''' <summary>
    ''' Hook declared by the base; returns a new division xtra object from the application's
    ''' factory, and the base decides when it is called.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getdivisionxtra()
    End Function

End Class
End Namespace
