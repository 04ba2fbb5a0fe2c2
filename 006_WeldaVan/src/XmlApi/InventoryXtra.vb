Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports WeldaVan.Core.XmlApi
Imports WeldaVan.Core.XmlApi.UpdateObject

Namespace XmlApi
''' <summary>
''' The ComClass attribute exposes the public members of this class to COM under the three GUIDs
''' below. The note in the region explains why those GUIDs must stay fixed.
''' </summary>
<ComClass(InventoryXtra.ClassId, InventoryXtra.InterfaceId, InventoryXtra.EventsId)>
Public Class InventoryXtra : Inherits XtraObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "497d1c11-d80e-4b64-815a-693120b4a153"
    Public Const InterfaceId As String = "1fc3be80-8486-420e-a81e-cc32fef1116a"
    Public Const EventsId As String = "d3cc61d2-f965-425a-8cfb-9fadf87a29fd"
#End Region

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' COM clients can only create the class through this parameterless constructor, so it
        ' binds to the shared App instance.
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

#Region "DataObject Calls"

    ''' <summary>
    ''' DispId values are the dispatch contract with late-bound COM callers. Renumbering one makes
    ''' existing callers invoke a different member. Each wrapper class numbers its members on its
    ''' own.
    ''' </summary>
    <DispId(13)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(11)>
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(15)>
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(16)>
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(14)>
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(18)>
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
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
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(19)>
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function
#End Region

    ''' <summary>
    ''' Dispose the internal object.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

#Region "UpdateObject Calls"

    <DispId(3)>
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(2)>
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(6)>
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(5)>
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function
#End Region

#Region "Jalmenia Only Calls"

    ''' <summary>
    ''' Load the inventoryXtra object.
    ''' </summary>
    ''' <param name="id">
    ''' The id for this inventory.
    ''' </param>
    ''' <returns>
    ''' The result of the load.
    ''' </returns>
    <DispId(1)>
    Public Overloads Function Load(ByVal id As Integer) As Integer
        ' The result of the internal load is returned unchanged, with no check made here.
        Return GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' Load the inventoryXtra object (Prospect calls into this method because it passes
    ''' an object array)
    ''' </summary>
    ''' <param name="arguments">
    ''' Arguments to the PS ObjectContainer "load" function.
    ''' </param>
    ''' <returns>
    ''' The result of the load.
    ''' </returns>
    <ComVisible(False)>
    <DispId(1)>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' This overload is hidden from COM even though it shares DispId 1, so COM callers only see
        ' Load(id). The Integer type argument makes AddressOf pick the Integer overload as the
        ' target.
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Get a new internal object.
    ''' </summary>
    ''' <returns>A new internal object.</returns>
    Protected Overrides Function GetNewInternalObject() As Object
        ' Each call asks the app's factory for another inventory xtra object.
        Return AppObject.ObjectFactory.getinventoryxtra()
    End Function
#End Region

End Class
End Namespace
