Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports WeldaVan.Core.XmlApi
Imports WeldaVan.Core.XmlApi.UpdateObject

Namespace XmlApi
''' <summary>
''' The ComClass attribute exposes the public members of this class to COM under the three GUIDs
''' below. The note in the region explains why those GUIDs must stay fixed.
''' </summary>
<ComClass(LeadActionLog.ClassId, LeadActionLog.InterfaceId, LeadActionLog.EventsId)>
Public Class LeadActionLog : Inherits DetailObject

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "f9816410-10b8-42d2-8409-7ba9c7081d58"
    Public Const InterfaceId As String = "2a29b3bb-9071-4be3-87ef-e006e12f3b22"
    Public Const EventsId As String = "9833fc88-a1b7-41d3-8fec-14c0edae6f16"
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

    <DispId(14)>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(12)>
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)>
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)>
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)>
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(19)>
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(9)>
    Public Overrides Function GetXml() As String
        Return MyBase.GetXml()
    End Function

    <DispId(10)>
    Public Overrides Function GetXmlDtd() As String
        Return MyBase.GetXmlDtd()
    End Function

    <DispId(11)>
    Public Overrides Function RowCount() As Integer
        Return MyBase.RowCount()
    End Function

    <DispId(13)>
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)>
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

#Region "DetailObject Calls"

    ''' <summary>
    ''' DispId values are the dispatch contract with late-bound COM callers, and this class numbers
    ''' them independently of Lead. Renumbering one makes existing callers invoke a different
    ''' member.
    ''' </summary>
    <DispId(8)>
    Public Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    <DispId(5)>
    Public Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    <DispId(4)>
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    <DispId(3)>
    Public Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function

    <DispId(7)>
    Public Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    <DispId(6)>
    Public Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function
#End Region

#Region "Published Calls"

    ''' <summary>
    ''' Load the lead action log object.
    ''' </summary>
    ''' <param name="id">
    ''' The id for this lead action log.
    ''' </param>
    ''' <returns>
    ''' The result of the load.
    ''' </returns>
    <DispId(1)>
    Public Overloads Function Load(ByVal id As Integer) As Integer
        ' Unlike Lead, this Load keeps no copy of the id, so nothing here can look the record up
        ' again later.
        Return GetInternalObject().load(id)
    End Function

    ''' <summary>
    ''' Load the lead action log object (Prospect calls into this method because it passes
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
        ' Load(id). The Integer type argument makes AddressOf pick the Integer overload.
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Get a new internal object.
    ''' </summary>
    ''' <returns>A new internal object.</returns>
    Protected Overrides Function GetNewInternalObject() As Object
        ' Each call asks the app's factory for another lead action log object.
        Return AppObject.ObjectFactory.getleadactionlog()
    End Function

    ''' <summary>
    ''' Update the lead status.
    ''' </summary>
    ''' <param name="row">The lead row to update</param>
    ''' <param name="statuscode">The status to update this lead to.</param>
    ''' <returns>The result of the status update.</returns>
    <DispId(2)>
    Public Function SetLeadStatus(ByVal row As Integer, ByVal leadno As Integer, ByVal statuscode As String, ByVal statusdetailcode As String) As Integer
        ' The caller supplies the lead number explicitly alongside the row, which
        ' Lead.SetLeadStatus has no parameter for. All four arguments are passed to the internal
        ' object in this order.
        Return GetInternalObject().setleadstatus(row, leadno, statuscode, statusdetailcode)
    End Function
#End Region

End Class
End Namespace
