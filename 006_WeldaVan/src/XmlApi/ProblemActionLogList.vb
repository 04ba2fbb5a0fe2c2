' Exposes a problem-action-log list to COM clients as a thin wrapper over a list object that the
' application's ObjectFactory creates. An instance is bound to an App, either the shared one or
' one passed in, and GetNewInternalObject supplies the factory-made object behind it. The
' data-access members forward unchanged to ListObject. The selection, SQL and filter members
' instead call the internal object late-bound. Each DispId fixes the dispatch number that COM
' clients use for that member.
Imports System.Runtime.InteropServices
Imports Sybase.PowerBuilder
Imports WeldaVan.XmlApi

Namespace XmlApi
''' <summary>
''' ComClass publishes the class, its default interface and its event interface under the three GUID
''' constants below. Changing any of them gives the class a new COM identity, so clients built
''' against the old one no longer find it.
''' </summary>
<ComClass(ProblemActionLogList.ClassId, ProblemActionLogList.InterfaceId, ProblemActionLogList.EventsId)> _
Public Class ProblemActionLogList
    Inherits ListObject

    Public Const ClassId As String = "a225e5a6-f619-4926-a0d1-5248a59c6ffd"
    Public Const InterfaceId As String = "c7c4b875-c5bd-4ef8-9574-633d09951e29"
    Public Const EventsId As String = "2490be4a-7b41-443d-b40f-877f8431aa21"

    ''' <summary>
    ''' COM can only create the class through a parameterless constructor, so this one binds to
    ''' App.SharedInstance. .NET code that needs another App uses the overload below.
    ''' </summary>
    Public Sub New()
        Me.new(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.new(appObject)
    End Sub

    ''' <summary>
    ''' Dispatch ids are part of the COM contract: a client that cached 14 for ClearData calls
    ''' whatever member holds 14. Here 1 to 8 cover querying and 9 to 20 the data members, with 18
    ''' left unused.
    ''' </summary>
    <DispId(14)> _
    Public Overrides Function ClearData() As Integer
		Return MyBase.ClearData()
    End Function

    <DispId(12)> _
    Public Overrides Function GetItem(row As Integer, column As String) As String
		Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime
		Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)> _
    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String
		Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double
		Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(19)> _
    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String
		Return MyBase.GetItemUrlEnc(row, column)
    End Function

    <DispId(9)> _
    Public Overrides Function GetXml() As String
		Return MyBase.GetXml()
    End Function

    <DispId(10)> _
    Public Overrides Function GetXmlDtd() As String
		Return MyBase.GetXmlDtd()
    End Function

    <DispId(11)> _
    Public Overrides Function RowCount() As Integer
		Return MyBase.RowCount()
    End Function

    <DispId(13)> _
    Public Overrides Function SetSourceXml(xml As String) As Integer
		Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)> _
    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer
		Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Hidden from COM, so it gets no dispatch id. .NET callers still reach the base cleanup
    ''' through it.
    ''' </summary>
    <ComVisible(False)>
    Public Overloads Sub Dispose()
		MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' From here on each member skips ListObject and calls the internal object's lower-case method
    ''' late-bound. The name is therefore resolved only at run time, and the integer or string the
    ''' internal object returns is passed back unchanged.
    ''' </summary>
    <DispId(2)> _
    Public Overrides Function AddSelectCriteria(field As String, value As String, matchtype As Integer) As Integer
		Return GetInternalObject().addselectcriteria(field, value, matchtype)
    End Function

    <DispId(3)> _
    Public Overrides Function AddSelectCriteriaSql(sql As String) As Integer
		Return GetInternalObject().addselectcriteriasql(sql)
    End Function

    <DispId(4)> _
    Public Overrides Function ClearSelectCriteria() As Integer
		Return GetInternalObject().clearselectcriteria()
    End Function

    <DispId(5)> _
    Public Overrides Function GetSqlSelect() As String
		Return GetInternalObject().getsqlselect()
    End Function

    <DispId(1)> _
    Public Overrides Function Retrieve() As Integer
		Return GetInternalObject().retrieve()
    End Function

    <DispId(7)> _
    Public Overrides Function GetFilter() As String
		Return GetInternalObject().getfilter()
    End Function

    <DispId(8)> _
    Public Overrides Function SetFilter(filter As String) As Integer
		Return GetInternalObject().setfilter(filter)
    End Function

    <DispId(6)> _
    Public Overrides Function SetSqlSelect(sql As String) As Integer
		Return GetInternalObject().setsqlselect(sql)
    End Function

    ''' <summary>
    ''' Supplies this class's backing object from the App's ObjectFactory. getproblemactionloglist
    ''' is resolved late-bound at run time.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getproblemactionloglist
    End Function

End Class
End Namespace
