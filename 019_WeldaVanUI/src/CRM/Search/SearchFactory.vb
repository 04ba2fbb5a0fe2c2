Imports System.ComponentModel
Imports WeldaVan.Configuration
Imports WeldaVan.DataWindow
Imports WeldaVan.UI.DataWindow
Imports System.Windows.Forms
Imports WeldaVan.UI.CRM.Search.Configuration

Namespace CRM.Search
Public Class SearchFactory
    Inherits BaseObject

    Sub New()
        MyBase.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' Every member here is Shared, so no internal object is built.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Launch a dialog to choose a searchable item. Takes into account any custom
    ''' search filters that have been added for the specific user.
    ''' </summary>
    ''' <param name="searchName">Type of object to search for (use constants defined in
    ''' implementations of SearchConfig
    ''' </param>
    ''' <returns>DrillDown value of selected item</returns>
    Public Shared Function LoadSearchDialog(ByVal searchName As String) As DataWindow.DrillDownService.DrillDownValue

        ' The dialog is owned by Config.ParentForm().
        Return SearchFactory.LoadSearchDialog(searchName, Config.ParentForm())

    End Function

    ''' <summary>
    ''' Launch a dialog to choose a searchable item. Takes into account any custom
    ''' search filters that have been added for the specific user.
    ''' </summary>
    ''' <param name="searchName">Type of object to search for (use constants defined in
    ''' implementations of SearchConfig
    ''' </param>
    ''' <returns>DrillDown value of selected item</returns>
    Public Shared Function LoadSearchDialog(ByVal searchName As String, ByVal parent As IWin32Window) As DataWindow.DrillDownService.DrillDownValue

        ' GetSearchConfig throws for an unknown name, so a bad searchName fails before any form is
        ' created.
        Return SearchFactory.LoadSearchDialog(SearchFactory.GetSearchConfig(searchName), parent)

    End Function

    ''' <summary>
    ''' Returns Nothing unless the dialog closes with OK. The form is disposed when the Using block
    ''' ends, so the drill-down value must be read inside it.
    ''' </summary>
    Public Shared Function LoadSearchDialog(ByVal searchConfig As SearchBase, ByVal parent As IWin32Window) As DataWindow.DrillDownService.DrillDownValue

        Using searchDialog As SearchForm = New SearchForm

            searchDialog.SetSearch(searchConfig)

            If searchDialog.ShowDialog(parent) = DialogResult.OK Then
                Return searchDialog.GetDrillDownValue()
            Else
                Return Nothing
            End If

        End Using

    End Function

    Public Shared Function LoadMultiSelectSearchDialog(ByVal searchName As String) As IEnumerable(Of DataWindow.DrillDownService.DrillDownValue)

        Return SearchFactory.LoadMultiSelectSearchDialog(searchName, Config.ParentForm())

    End Function

    Public Shared Function LoadMultiSelectSearchDialog(ByVal searchName As String,
                                                       ByVal parent As IWin32Window) As IEnumerable(Of DataWindow.DrillDownService.DrillDownValue)

        Return SearchFactory.LoadMultiSelectSearchDialog(SearchFactory.GetSearchConfig(searchName), parent)

    End Function

    Public Shared Function LoadMultiSelectSearchDialog(ByVal searchConfig As SearchBase,
                                                       ByVal parent As IWin32Window) As IEnumerable(Of DataWindow.DrillDownService.DrillDownValue)

        Using searchDialog As SearchForm = New SearchForm

            searchDialog.SetSearch(searchConfig)

            ' MultiSelect is set after SetSearch and before ShowDialog, so the user can pick
            ' several rows from the first display.
            searchDialog.GetSearchControl.MultiSelect = True

            ' Results are read from the form before the Using block disposes it.
            If searchDialog.ShowDialog(parent) = DialogResult.OK Then
                Return searchDialog.GetDrillDownValues()
            Else
                ' A cancelled dialog gives Nothing, not an empty sequence, so callers must check
                ' for Nothing.
                Return Nothing
            End If

        End Using

    End Function

    ''' <summary>
    ''' Launches a report search dialog for the specified report.
    ''' The searchabale items will automatically update when the report retrieve
    ''' is called, based on the report retrieve arguments
    ''' </summary>
    ''' <param name="title">Search item title</param>
    ''' <param name="reportId">report id to be used to search for searchable items</param>
    ''' <param name="argumentsForm">argument form to be used</param>
    Public Shared Function GetReportDialog(ByVal title As String, ByVal reportId As String, ByVal argumentsForm As String, Optional ByVal drillDownType As Type = Nothing) As ReportDialog

        ' The dialog is returned without being shown. The caller shows it and is responsible for
        ' disposing it.
        Dim dialog As ReportDialog = New ReportDialog
        Dim search As Configuration.ReportSearch = New Configuration.ReportSearch
        Dim si As SearchItem

        si = New SearchItem
        si.SearchId = reportId
        si.ObjectType = "report"
        si.DisplayName = title
        si.MainReport = reportId
        ' With no drill-down type given, a DoNothingDrilldown is used, so picking a row triggers
        ' no follow-on action.
        If drillDownType Is Nothing Then drillDownType = GetType(DoNothingDrilldown)
        search.DrillDownServiceType = drillDownType
        search.SetSearchItem(si)

        dialog.SetSearch(search)

        If Not argumentsForm Is Nothing Then
            si.RetrievalArgumentsReport = argumentsForm
        End If

        AddHandler dialog.Load,
            Sub()

                ' With an arguments form, QueryMode is switched on only when the dialog loads. For
                ' a SearchItem, QueryMode True makes GetSearchType build an AdvancedSearchType.
                If Not argumentsForm Is Nothing Then
                    si.QueryMode = True
                End If

                ' This is looked up on Load because the selected search type control is read from
                ' the dialog's search control at that point.
                Dim searchControl As Controls.SearchTypeControl =
                    dialog.GetSearchControl().GetSelectedSearchType().GetSearchTypeControl(True)

                ' The search re-runs each time the arguments load, so results follow the report's
                ' retrieve arguments without the user pressing search.
                AddHandler searchControl.ArgumentsLoaded,
                    Sub()

                        dialog.GetSearchControl().PerformSearch()
                    End Sub

            End Sub

        Return dialog

    End Function

    ''' <summary>
    ''' Launches a report search dialog for the specified report.
    ''' The searchabale items will automatically update when the report retrieve
    ''' is called, based on the report retrieve arguments
    ''' </summary>
    ''' <param name="title">Search item title</param>
    ''' <param name="reportId">report id to be used to search for searchable items</param>
    ''' <param name="argumentsForm">argument form to be used</param>
    Public Shared Function GetReportDialog(Of T As DataWindow.DrillDownService)(ByVal title As String, ByVal reportId As String, ByVal argumentsForm As String) As ReportDialog

        ' The generic form only passes GetType(T); T must derive from DrillDownService.
        Return GetReportDialog(title, reportId, argumentsForm, GetType(T))

    End Function


    ''' <summary>
    ''' Returns the configuration for a particular object type. Primarily though
    ''' not exclusively for searchables.
    ''' Use constants defined on the concrete search configuration classes for a
    ''' type safe way of supplying the parameter.
    ''' </summary>
    ''' <param name="searchName">
    ''' Name of the item to be searched for (e.g. "company", "contact" etc). Case
    ''' insensitive
    ''' </param>
    ''' <returns>SearchConfig with the default values for the object</returns>
    Public Shared Function GetSearchConfig(ByVal searchName As String, Optional ByVal reportName As String = Nothing, Optional ByVal args As Object() = Nothing) As SearchBase

        Dim nextSearch As SearchBase

        ' The name is lowercased before matching, so "Company" and "COMPANY" both hit the company
        ' case. Any ObjectType constant holding capitals would never match.
        Select Case LCase(searchName)
            Case CompanySearch.ObjectType
                nextSearch = New CompanySearch

            Case DivisionSearch.ObjectType
                nextSearch = New DivisionSearch

            Case ContactSearch.ObjectType
                nextSearch = New ContactSearch

            Case LeadSearch.ObjectType
                nextSearch = New LeadSearch

            Case ProblemSearch.ObjectType
                nextSearch = New ProblemSearch

            Case QuoteSearch.ObjectType
                nextSearch = New QuoteSearch

            Case DocumentSearch.ObjectType
                nextSearch = New DocumentSearch

            Case CampaignSearch.ObjectType
                nextSearch = New CampaignSearch

            Case CampaignActivitySearch.ObjectType
                nextSearch = New CampaignActivitySearch

            Case ContractSearch.ObjectType
                nextSearch = New ContractSearch

            Case ContractScheduleSearch.ObjectType
                nextSearch = New ContractScheduleSearch

            Case InventorySearch.ObjectType
                nextSearch = New InventorySearch

            Case MailMergeSearch.ObjectType
                nextSearch = New MailMergeSearch

            Case ProductCategorySearch.ObjectType
                nextSearch = New ProductCategorySearch

            Case ProductSearch.ObjectType
                nextSearch = New ProductSearch

            Case SalesLedgerSearch.ObjectType
                nextSearch = New SalesLedgerSearch

            Case PurchaseLedgerSearch.ObjectType
                nextSearch = New PurchaseLedgerSearch

            Case JobSearch.ObjectType
                nextSearch = New JobSearch

            ' Only the report case uses reportName and args; every other type ignores them. It
            ' returns immediately with its report id and arguments applied.
            Case ReportSearch.ObjectType
                Dim reportSearchConfig As New ReportSearch
                reportSearchConfig.SetReportId(reportName)
                reportSearchConfig.SetReportArgs(args)
                Return reportSearchConfig

            Case Else
                ' There is no default search type; unknown names raise an exception.
                Throw New Exception("Search type not found " & searchName)
        End Select

        Return nextSearch

    End Function

End Class

End Namespace
