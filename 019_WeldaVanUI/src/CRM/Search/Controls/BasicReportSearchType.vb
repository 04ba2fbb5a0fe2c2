Imports WeldaVan.Configuration

Namespace CRM.Search.Controls
''' <summary>
''' Search type that shows one stored report layout and passes the typed search text to it as the
''' retrieval argument.
''' </summary>
Public Class BasicReportSearchType
    Inherits SearchType

    Dim _report As WeldaVan.DataWindow.DataStore
    Dim _showSearchTextbox As Boolean = False

    Sub New(searchControl As SearchControl)
        MyBase.New(searchControl)
    End Sub

    Public Overrides Function GetName() As String
        Return "Basic Report"
    End Function

    Public Overrides Function GetNewSearchTypeControl() As SearchTypeControl
        Return New BasicReportSearchTypeControl
    End Function

    Public Overloads Function GetSearchTypeControl(create As Boolean) As BasicReportSearchTypeControl
        Return MyBase.GetSearchTypeControl(create)
    End Function

    Public Overrides Sub SetFocusOnResults()
        ' Focus must be set on the thread that owns the control, so calls from other threads are
        ' marshalled with Invoke.
        Dim control = GetSearchTypeControl(True).rvResults
        Dim focusAction = Sub() control.Focus()
        If control.InvokeRequired Then
            control.Invoke(focusAction)
        Else
            focusAction.Invoke()
        End If
    End Sub

    Public Overrides Sub Initialise()
        ' The report is reloaded only after Cleanup has cleared it or the search service is dirty;
        ' otherwise the loaded report and textbox setting are kept.
        If _report Is Nothing OrElse SearchService.IsDirty Then 'If _report is null a Refresh occured
            ' A DataStore supplied at run time takes precedence over loading MainReport from the
            ' cache.
            If GetCustomSearch.DataStore IsNot Nothing Then 'Check if a data window object was set in the constructor during run time
                _report = GetCustomSearch.DataStore
            Else
                Dim params As CacheManager.LoadCachedReportParameters = New CacheManager.LoadCachedReportParameters With {
                    .ReportName = GetCustomSearch.MainReport,
                    .DependantSections = {"datavalues\system_dwlayout"}
                }

                ' Only the layout is loaded here; rows are fetched later by PerformSearch.
                params.RemoveFlag(CacheManager.LoadCachedReportFlags.RetrieveData)
                _report = GetCacheManager.LoadCachedReport(params)
            End If

            'If the report has a single retrieval argument
            'and its type is a string then the search textbox should be shown
            If _report.GetRetrievalArgumentsTypes.Count = 1 Then 'Please note, in a quick search the operating company is optional
                If _report.GetRetrievalArgumentsTypes(0).Value = "string" Then
                    _showSearchTextbox = True
                Else
                    _showSearchTextbox = False
                End If
            Else
                _showSearchTextbox = False
            End If

            ' Quick search overrides the argument check.
            If GetCustomSearch.QuickSearch Then 'If quick search, always show the search textbox
                _showSearchTextbox = True
            End If
        End If

        MyBase.Initialise()
    End Sub

    Public Overrides Sub PerformSearch(searchText As String, operatingCompany As String)
        ' Default arguments take priority, and the search text and company filter are then
        ' ignored.
        If _defaultarguments IsNot Nothing AndAlso _defaultarguments.Length > 0 Then
            GetSearchTypeControl(True).rvResults.Retrieve(_defaultarguments)
        Else
            If GetCustomSearch.QuickSearch Then 'If its a quick search I need to manually set the reports adaptive SQL.
                'The reason this is done manually and not with where clauses is due to performance issue.
                ' Criteria are reset first so that the company filter from an earlier search
                ' does not pile up with the new one.
                GetSearchTypeControl(True).rvResults.ResetOriginalSqlSelectCriteria()
                If Trim(operatingCompany) <> "" Then
                    Dim ocColumnName As String = GetDrilldownService.GetOperatingCompanyField(New List(Of String)(_report.GetControls)) 'Get the operating company field
                    Dim ocColumn As WeldaVan.DataWindow.DWColumn = _report.GetControlObject(Of WeldaVan.DataWindow.DWColumn)(ocColumnName) 'Get the oc column object

                    ' Matches rows whose company column starts with the given code, for example
                    ' "AB" matches "AB01".
                    GetSearchTypeControl(True).rvResults.AddSelectCriteria(New Database.WhereClause(ocColumn.DBName, Database.CriteriaMatchType.StartsWith, New Database.WhereClause(operatingCompany, True)))
                End If

                GetSearchTypeControl(True).rvResults.Retrieve(searchText)
            Else 'If normal search, retrieve the report and pass the search text as an argument
                GetSearchTypeControl(True).rvResults.Retrieve(searchText)
            End If
        End If
    End Sub

    Public Function GetReport() As WeldaVan.DataWindow.DataStore
        Return _report
    End Function

    ''' <summary>
    ''' After this, the next Initialise reloads the report because _report is Nothing.
    ''' </summary>
    Public Overrides Sub Cleanup()
        If _report IsNot Nothing Then
            _report.Dispose()
            _report = Nothing
        End If
    End Sub

    Public Overrides ReadOnly Property ShowSearchTextBox As Boolean
        Get
            Return _showSearchTextbox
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

    ''' <summary>
    ''' Cancels the database call on the report, then tells the parent the search is over.
    ''' </summary>
    Public Overrides Function AbortSearch() As Boolean
        _report.DbCancel()
        Parent.SearchFinished()
        Return True
    End Function

    Public Overrides Sub Export(fileName As String, fileType As Sybase.DataWindow.FileSaveAsType, showDialog As Boolean)
        If showDialog Then
            GetSearchTypeControl(True).rvResults.DataWindowControl.ShowSaveAsDialog(fileName, fileType)
        Else
            GetSearchTypeControl(True).rvResults.DataWindowControl.SaveAs(fileName, fileType)
        End If
    End Sub

    Public Overrides Sub Print()
        GetSearchTypeControl(True).rvResults.DataWindowControl.ShowPrintDialog()
    End Sub
End Class
End Namespace
