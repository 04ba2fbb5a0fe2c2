' Configures a report search around one SearchItem held in _searchItem. That item must be supplied
' by SetReportId, SetReport, SetReportFromDatabase or SetSearchItem before the search is used.
' GetNewSearchItems returns just that item, GetTitleText prefers its display name, and
' SetReportArgs writes default arguments into it, so all three throw if no setter ran first.
Imports WeldaVan.DataWindow
Imports WeldaVan.XmlApi
Imports Sybase.DataWindow

Namespace CRM.Search.Configuration
Public Class ReportSearch
    Inherits SearchBase

    Public Shared ReadOnly ObjectType As String = "report"

    Dim _reportId As String
    Dim _searchItem As SearchItem
    Dim _args() As Object

    Public Sub New()
        MyBase.new(App.sharedInstance)
    End Sub

    Public Sub SetReportId(reportId As String)
        _reportId = reportId
        _searchItem = GetSearchItemFactory().GetCustomReportSearchItem(reportId)
    End Sub

    Public Sub SetReport(report As WeldaVan.DataWindow.DataStore)
        ' DirectCast requires the passed DataStore to be a Sybase DataStore, or an
        ' InvalidCastException is raised; its DataWindowObject then serves as the report id.
        _reportId = DirectCast(report, Sybase.DataWindow.DataStore).DataWindowObject
        _searchItem = GetSearchItemFactory().GetCustomReportSearchItem(report)
    End Sub

    Public Sub SetReportArgs(args() As Object)
        ' Needs _searchItem already set by one of the setters; it does not create an item itself.
        _searchItem.SetDefaultArguments(args)
    End Sub

    Public Sub SetReportFromDatabase(reportId As String, displayname As String)
        _reportId = reportId
        _searchItem = GetSearchItemFactory().GetDatabaseReportSearchItem(reportId, displayname)
    End Sub

    Public Sub SetSearchItem(searchItem As SearchItem)
        _searchItem = searchItem
    End Sub

    Public Overrides Function GetCrmClientSelectName() As String
        Return "w_response_report"
    End Function

    Public Overrides Function GetCrmClientSheetName() As String
        Return "w_sheet_report"
    End Function

    Public Overrides Function GetMainImage() As String
        Return "system:Icons\General\Report\Report.png"
    End Function

    Public Overrides Function GetNewListObject() As ListObject
        ' Returns Nothing; this class supplies its single item through GetNewSearchItems instead.
        Return Nothing
    End Function

    Public Overrides Function GetObjectType() As String
        Return objectType
    End Function

    Public Overrides Function GetTitleText() As String
        ' An empty display name falls back to the inherited _title.
        If _searchItem.DisplayName <> "" Then
            Return _searchItem.DisplayName
        Else
            Return _title
        End If
    End Function

    Protected Overrides Function GetNewSearchItems() As List(Of SearchItem)
        Return New List(Of SearchItem) From {_searchItem}
    End Function
End Class
End Namespace
