Imports WeldaVan.Configuration
Imports WeldaVan.DataWindow
Imports WeldaVan.UI.DataWindow

Namespace CRM.Search.Controls
''' <summary>
''' Represents the advanced search type for working within the search control
''' </summary>
''' <remarks>
''' </remarks>
Public Class AdvancedSearchType
    Inherits SearchType

#Region "Fields"
    ''' <summary>
    ''' Loaded in Initialise and disposed in Cleanup; the control holds this same DataStore.
    ''' </summary>
    Private _report As DataStore
#End Region


#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of this type
    ''' </summary>
    ''' <param name="searchControl">The parent search control</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal searchControl As SearchControl)
        MyBase.New(searchControl)
    End Sub
#End Region

#Region "Public Overrides"
    ''' <summary>
    ''' Gets the name of this type
    ''' </summary>
    ''' <returns>System.String.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetName() As String
        Return "Advanced Search"
    End Function

    ''' <summary>
    '''   Creates an instance of the user control which will be placed in 
    '''   the user control area of the search view.
    ''' </summary>
    ''' <returns>
    '''   The type to create
    ''' </returns>
    Public Overrides Function GetNewSearchTypeControl() As SearchTypeControl
        Return New AdvancedSearchTypeControl()
    End Function

    ''' <summary>
    ''' Gets the Searchtypecontrol.
    ''' </summary>
    ''' <returns>AdvancedSearchTypeControl.</returns>
    ''' <remarks></remarks>
    Overloads Function GetSearchTypeControl(ByVal create As Boolean) As AdvancedSearchTypeControl
        Return DirectCast(MyBase.GetSearchTypeControl(create), AdvancedSearchTypeControl)
    End Function
#End Region


    ''' <summary>
    ''' Initialises the advanced search type
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Initialise()

        Dim crParams As New CacheManager.LoadCachedReportParameters
        With crParams
            .ReportName = GetCustomSearch.MainReport
            .DependantSections = New String() {"datavalues\system_dwlayout"}
        End With


        crParams.RemoveFlag(CacheManager.LoadCachedReportFlags.MarkAsTopLevel)
        _report = GetCacheManager.LoadCachedReport(crParams)

        ' Creates the control on demand; the control keeps the report and binds it only once it
        ' has loaded.
        GetSearchTypeControl(True).SetReport(_report)

        MyBase.Initialise()
    End Sub

    '''<summary>
    ''' Sets focus on the results
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetFocusOnResults()
        GetSearchTypeControl(True).rvResults.Focus()
    End Sub

    '''<summary>
    ''' Cleans up the advanced search type
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Cleanup()

        ' After this the control's reference points at a disposed DataStore, so the control must
        ' not use it again.
        If _report IsNot Nothing Then
            _report.Dispose()
            _report = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Performs a search using the specified search type and text.
    ''' </summary>
    ''' <param name="searchText">The text to search for.</param>
    ''' <param name="operatingCompany">The operating company to search in.</param>
    ''' <remarks></remarks>
    Public Overrides Sub PerformSearch(ByVal searchText As String, ByVal operatingCompany As String)

        ' searchText and operatingCompany are not used; the criteria come from the grid. If the
        ' pending entry is rejected no retrieve starts, so the search is ended here. Otherwise
        ' EndRetrieve ends it.
        If Not GetSearchTypeControl(True).SwitchFromQueryEditor Then Parent.SearchFinished()

    End Sub


    ''' <summary>
    ''' Gets whether this search type should allow to show the text box.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ShowSearchTextBox() As Boolean
        Get
            ' Criteria are typed into the grid, so there is no free-text box.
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

    ''' <summary>
    ''' Gets the number of results
    ''' </summary>
    ''' <returns>System.Int32.</returns>
    ''' <remarks>
    ''' If there is no result it must return 0
    ''' </remarks>
    Public Overrides Function GetResultCount() As Integer
        Return GetSearchTypeControl(True).rvResults.RowCount

    End Function

    ''' <summary>
    ''' Set Zoom set a zoom value for the result data window
    ''' </summary>
    ''' <param name="zoom"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetZoomPercent(ByVal zoom As Integer)
        ' zoom is a percentage: 150 builds "DataWindow.Zoom=150".
        GetSearchTypeControl(True).rvResults.Modify("DataWindow.Zoom=" & zoom)
    End Sub

#Region "CancelSearch"
    ''' <summary>
    ''' Aborts the search thats currently running (Gets all the currently running connections and cancels them)
    ''' </summary>
    ''' <returns>Returns true if successful false otherwise</returns>
    ''' <remarks></remarks>
    Public Overrides Function AbortSearch() As Boolean

        'Cancel the connecion 
        GetSearchTypeControl(True).rvResults.DataWindowControl.DbCancel()


        ' now Stop the ProgressBar.
        Parent.SearchFinished()

        ' Always reports success; the result of DbCancel is not checked.
        Return True

    End Function

#End Region


    Public Overrides Sub Export(ByVal fileName As String, ByVal fileType As Sybase.DataWindow.FileSaveAsType, ByVal showDialog As Boolean)

        ' With the dialog the user can change the name and type; without it the grid is saved
        ' straight to fileName.
        If showDialog Then
            GetSearchTypeControl(True).rvResults.DataWindowControl.ShowSaveAsDialog(fileName, fileType)
        Else
            GetSearchTypeControl(True).rvResults.DataWindowControl.SaveAs(fileName, fileType)
        End If

    End Sub

    ''' <summary>
    ''' Prints the result list
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub Print()

        GetSearchTypeControl(True).rvResults.DataWindowControl.ShowPrintDialog()

    End Sub 'Print


End Class

End Namespace
