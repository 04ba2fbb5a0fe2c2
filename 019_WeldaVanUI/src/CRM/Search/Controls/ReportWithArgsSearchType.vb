' Runs a search whose results report takes retrieval arguments, which the user fills in on a
' second, arguments report. Initialise loads both reports through the cache manager, the results
' report without data, and the control shows them as rvArguments and rvResults. PerformSearch
' reads the typed values back from rvArguments, or uses the default arguments when these were set,
' and retrieves rvResults with them. The search text and operating company it receives take no
' part in this. Cleanup disposes both reports.
Imports WeldaVan.Configuration

Namespace CRM.Search.Controls
Public Class ReportWithArgsSearchType
    Inherits SearchType

    Dim _report As WeldaVan.DataWindow.DataStore
    Dim _retArgsReport As WeldaVan.DataWindow.DataStore

#Region " Base Class Implementations "
    Sub New(searchControl As SearchControl)
        MyBase.New(searchControl)
    End Sub

    Public Overrides Function GetName() As String
        Return "Report with Arguments"
    End Function

    Public Overloads Function GetSearchTypeControl(create As Boolean) As ReportWithArgsSearchTypeControl
        Return MyBase.GetSearchTypeControl(create)
    End Function

    Public Overrides Function GetNewSearchTypeControl() As SearchTypeControl
        Return New ReportWithArgsSearchTypeControl
    End Function

    Public Overrides Sub Initialise()
        Dim params As CacheManager.LoadCachedReportParameters = New CacheManager.LoadCachedReportParameters With {
            .ReportName = GetCustomSearch.MainReport,
            .DependantSections = {"datavalues\system_dwlayout"}
        }

        ' Only the layout is loaded here; rows come later, when PerformSearch retrieves with the
        ' user's arguments.
        params.RemoveFlag(CacheManager.LoadCachedReportFlags.RetrieveData)
        _report = GetCacheManager.LoadCachedReport(params)

        InitialiseNewArgsReports()

        MyBase.Initialise()
    End Sub

    Public Overrides Sub SetFocusOnResults()
        GetSearchTypeControl(True).rvResults.Focus()
    End Sub

    Private Sub InitialiseNewArgsReports()
        Dim params As CacheManager.LoadCachedReportParameters = New CacheManager.LoadCachedReportParameters With {
            .ReportName = GetCustomSearch.RetrievalArgumentsReport,
            .DependantSections = {"datavalues\system_dwlayout"}
        }
        ' Unlike the results report, the RetrieveData flag is not removed for the arguments
        ' report.
        _retArgsReport = GetCacheManager.LoadCachedReport(params)
    End Sub

    Public Function GetRetrievalArguments() As Object()
        ' Default arguments, once set, take precedence over anything typed into the arguments
        ' form, which SetDefaultArguments hides.
        If _defaultarguments IsNot Nothing Then
            Return _defaultarguments
        End If

        ' Commits a value still being edited so that the data read below includes it.
        GetSearchTypeControl(True).AcceptText()

        Dim argstr As String = GetSearchTypeControl(True).rvArguments.Describe("DataWindow.Data")
        ' DataWindow.Data gives the rows as tab-separated columns, each row ending in a CRLF.
        ' Stripping the CRLFs and splitting on tabs yields one string per argument, so a single
        ' row "ACME<tab>5<CRLF>" becomes {"ACME", "5"}.
        Return Split(Replace(argstr, vbCrLf, ""), vbTab)
    End Function

    Public Overrides Sub PerformSearch(searchText As String, operatingCompany As String)
        Dim searchAction = Sub() PerformSearch(searchText, operatingCompany)
        ' Off the UI thread, Invoke marshals the call onto the control's thread, where it
        ' re-enters this method and then takes the Else branch.
        If GetSearchTypeControl(True).InvokeRequired Then
            GetSearchTypeControl(True).Invoke(searchAction)
        Else
            GetSearchTypeControl(True).rvResults.RetrieveArgsByArray(GetRetrievalArguments())
            GetSearchTypeControl(True).rvResults.Focus()
        End If
    End Sub

    Public Function GetArgumentsReport() As WeldaVan.DataWindow.DataStore
        Return _retArgsReport
    End Function

    Public Function GetResultsReport() As WeldaVan.DataWindow.DataStore
        Return _report
    End Function

    Public Overrides Sub Cleanup()
        If _report IsNot Nothing Then
            _report.Dispose()
            _report = Nothing
        End If

        If _retArgsReport IsNot Nothing Then
            _retArgsReport.Dispose()
            _retArgsReport = Nothing
        End If
    End Sub

    Public Overrides ReadOnly Property ShowSearchTextBox As Boolean
        Get
            ' Arguments come from the arguments report instead, so the search textbox is never
            ' shown.
            Return False
        End Get
    End Property

    Public Overrides Sub SetDrilldownService(service As UI.DataWindow.DrillDownService)
        If service Is Nothing Then Throw New ArgumentNullException("service")

        GetSearchTypeControl(True).rvResults.DataWindowControl.SetDrillDownService(service)
    End Sub

    Public Overrides Function GetDrilldownService() As UI.DataWindow.DrillDownService
        Return GetSearchTypeControl(True).rvResults.DataWindowControl.DrillDownService
    End Function

    Public Overrides Function GetResultCount() As Integer
        Return GetSearchTypeControl(True).rvResults.RowCount
    End Function

    Public Overrides Sub SetZoomPercent(zoom As Integer)
        GetSearchTypeControl(True).rvResults.Modify("DataWindow.Zoom=" & zoom)
    End Sub

    Public Overrides Function AbortSearch() As Boolean
        _report.DbCancel()
        Return True
    End Function

    Public Overrides Sub Export(fileName As String, fileType As Sybase.DataWindow.FileSaveAsType, showDialog As Boolean)
        If showDialog Then
            GetSearchTypeControl(True).rvResults.DataWindowControl.ShowSaveAsDialog(fileName, fileType)
        Else
            GetSearchTypeControl(True).rvResults.DataWindowControl.SaveAs(fileName, fileType)
        End If
    End Sub

    Public Overrides Sub SetDefaultArguments(args() As Object)
        ' Only non-null arguments hide the arguments form; Nothing leaves the form as it is before
        ' the base class stores the value.
        If args IsNot Nothing Then
            GetSearchTypeControl(True).HideArgumentsForm()
        End If

        MyBase.SetDefaultArguments(args)
    End Sub

    Public Overrides Sub Print()
        GetSearchTypeControl(True).rvResults.DataWindowControl.ShowPrintDialog()
    End Sub
#End Region

End Class
End Namespace
