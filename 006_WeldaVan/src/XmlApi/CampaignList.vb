' Exposes a campaign list to COM clients as a thin wrapper over ListObject. Selection criteria,
' SQL text, filter, Retrieve, row access, XML and save calls all forward to the base class
' unchanged. The only campaign-specific step is GetNewInternalObject, which asks the app's object
' factory for a campaign list. The class exists only when TARGET_DB is not POSTGRES.
#If TARGET_DB <> "POSTGRES" Then
Imports System.Runtime.InteropServices
Namespace XmlApi
<ComClass(CampaignList.ClassId, CampaignList.InterfaceId, CampaignList.EventsId)> _
Public Class CampaignList
    Inherits ListObject

#Region "COM GUIDs"
    ''' <summary>
    ''' Each GUID fixes a COM identity, and changing one breaks clients registered against the old
    ''' value.
    ''' </summary>
    Public Const ClassId As String = "263301b6-b459-462e-9283-60c1004f860f"
    Public Const InterfaceId As String = "b1af46c3-552e-472f-92b7-347c2ec42191"
    Public Const EventsId As String = "6f4227b3-7a33-463b-9718-15c878ef06b3"
#End Region

    ''' <summary>
    ''' Gives COM the parameterless constructor it needs and binds the list to the shared App
    ''' instance.
    ''' </summary>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' This interface numbers its dispatch ids on its own, so ClearData is 14 here while
    ''' CampaignActivityXtra uses 13. Keep each number as it is, because late-bound callers depend
    ''' on it.
    ''' </summary>
    <DispId(14)> _
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    <DispId(12)> _
    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    <DispId(16)> _
    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As DateTime
        Return MyBase.GetItemDateTime(row, column)
    End Function

    <DispId(17)> _
    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    <DispId(15)> _
    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    <DispId(19)> _
    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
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
    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    <DispId(20)> _
    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Kept out of COM, so only .NET callers can dispose through this member.
    ''' </summary>
    <ComVisible(False)> _
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' The field, value and matchtype are passed through untouched, so any meaning of matchtype is
    ''' decided by the base class.
    ''' </summary>
    <DispId(2)> _
    Public Overrides Function AddSelectCriteria(ByVal field As String, ByVal value As String, ByVal matchtype As Integer) As Integer
        Return MyBase.AddSelectCriteria(field, value, matchtype)
    End Function

    <DispId(3)> _
    Public Overrides Function AddSelectCriteriaSql(ByVal sql As String) As Integer
        Return MyBase.AddSelectCriteriaSql(sql)
    End Function

    <DispId(4)> _
    Public Overrides Function ClearSelectCriteria() As Integer
        Return MyBase.ClearSelectCriteria()
    End Function

    <DispId(5)> _
    Public Overrides Function GetSqlSelect() As String
        Return MyBase.GetSqlSelect()
    End Function

    ''' <summary>
    ''' Retrieve holds DispId 1, the lowest number on this interface; keep it, since COM callers
    ''' dispatch on it.
    ''' </summary>
    <DispId(1)> _
    Public Overrides Function Retrieve() As Integer
        Return MyBase.Retrieve()
    End Function

    <DispId(7)> _
    Public Overrides Function GetFilter() As String
        Return MyBase.GetFilter()
    End Function

    <DispId(8)> _
    Public Overrides Function SetFilter(ByVal filter As String) As Integer
        Return MyBase.SetFilter(filter)
    End Function

    <DispId(6)> _
    Public Overrides Function SetSqlSelect(ByVal sql As String) As Integer
        Return MyBase.SetSqlSelect(sql)
    End Function

    ''' <summary>
    ''' Only this member differs between list wrappers: it chooses which factory method supplies the
    ''' backing list.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Me.AppObject.ObjectFactory.getcampaignlist()
    End Function

End Class
End Namespace
#End If
