Imports WeldaVan.UI.DataWindow
Imports WeldaVan.UI.CRM.Search.Controls
Imports Sybase.DataWindow
Imports WeldaVan.UI.ErrorHandler

Namespace CRM.Search.Controls
''' <summary>
''' Base class for search implementations that provides common 
''' functionality.
''' </summary>
''' 
Public MustInherit Class SearchType
    Inherits BaseObject

    Public Property Parent As SearchControl
    Private _searchTypeControl As SearchTypeControl
    Private _customSearch As SearchItem
    Private _searchService As SearchService

    ''' <summary>
    ''' Stored as given, and may be Nothing.
    ''' </summary>
    Protected _defaultarguments As Object()

    ''' <summary>
    ''' Create the user control that will implement the search functionality.
    ''' </summary>
    Public MustOverride Function GetNewSearchTypeControl() As SearchTypeControl

    ''' <summary>
    ''' Retrieve the title of this type of search.
    ''' </summary>
    Public MustOverride Function GetName() As String

    ''' <summary>
    ''' Perform the search.
    ''' </summary>
    Public MustOverride Sub PerformSearch(ByVal searchText As String, ByVal operatingCompany As String)


    ''' <summary>
    ''' True if the Search text box should be shown in the zoom dialog box.
    ''' </summary>
    Public MustOverride ReadOnly Property ShowSearchTextBox() As Boolean

    ''' <summary>
    ''' Perform cleanup when a search operation has completed.
    ''' </summary>
    ''' <remarks>
    ''' This method is called when a search operation has completed. Derived
    ''' classes can override it to clean up temporary resources used for
    ''' search processing. As for  <see cref="Initialise" />, the Parent
    ''' property can be used to access the view, to retrieve arguments
    ''' and so on.
    ''' </remarks>
    Public MustOverride Sub Cleanup()

    ''' <summary>
    ''' Retrieve the drilldown service associated with the current search.
    ''' </summary>
    Public MustOverride Function GetDrilldownService() As DrillDownService

    ''' <summary>
    ''' Set the drilldown service to be used for the current search.
    ''' </summary>
    Public MustOverride Sub SetDrilldownService(ByVal service As DrillDownService)

    ''' <summary>
    ''' Set the focus to the search results window.
    ''' </summary>
    Public MustOverride Sub SetFocusOnResults()

    ''' <summary>
    ''' Retrieve the number of rows selected by the last search operation.
    ''' </summary>
    Public MustOverride Function GetResultCount() As Integer

    ''' <summary>
    ''' Set the zoom percentage of the search results window.
    ''' </summary>
    Public MustOverride Sub SetZoomPercent(ByVal zoom As Integer)

    ''' <summary>
    ''' Abort the current search.
    ''' </summary>
    Public MustOverride Function AbortSearch() As Boolean

    ''' <summary>
    ''' Export search results.
    ''' </summary>
    Public MustOverride Sub [Export](ByVal fileName As String, ByVal fileType As FileSaveAsType, ByVal showDialog As Boolean)

    ''' <summary>
    ''' Print the drilldown view.
    ''' </summary>
    Public MustOverride Sub Print()

    Public Property SearchService As SearchService
        Get
            ' Created on first read, so a caller or derived type can assign its own service
            ' beforehand. Assigning Nothing makes the next read create a fresh default.
            If _searchService Is Nothing Then
                _searchService = New SearchService()
            End If
            Return _searchService
        End Get
        Set(value As SearchService)
            _searchService = value
        End Set
    End Property

    Public Sub New(searchControl As SearchControl)
        MyBase.New(App.SharedInstance)
        Parent = searchControl
    End Sub


    ''' <summary>
    ''' Perform actions when search results have been shown.
    ''' </summary>
    ''' <remarks>
    ''' This method is used to finalise the selection and results
    ''' windows after a search operation. It can be overridden by
    ''' derived classes to perform additional operations.
    ''' </remarks>
    Public Overridable Sub SearchFinished()
        ' Passes False, so the control must already exist, which Initialise ensures. Otherwise
        ' GetSearchTypeControl returns Nothing here.
        GetSearchTypeControl(False).SearchFinished()
    End Sub

    Public Overridable Sub SetDefaultArguments(ByVal args As Object())
        _defaultarguments = args
    End Sub

    ''' <summary>
    ''' Initialise the current search type control.
    ''' </summary>
    ''' <remarks>
    ''' Calls the StartInitialise method of the underlying search type control.
    ''' </remarks>
    Public Overridable Sub Initialise()
        ' True creates the control on first use, so Initialise is what brings it into existence.
        GetSearchTypeControl(True).StartInitialise()
    End Sub

    ''' <summary>
    ''' Reset search type control.
    ''' </summary>
    ''' <remarks>
    ''' Calls the Reset method of the underlying search type control.
    ''' </remarks>
    Public Overridable Sub Reset()
        ' False means Reset never creates a control. A search type that was never initialised has
        ' nothing to reset.
        Dim ctl As SearchTypeControl = GetSearchTypeControl(False)

        If ctl IsNot Nothing Then
            ctl.Reset()
        End If
    End Sub

    Public Function GetCustomSearch() As SearchItem
        Return _customSearch
    End Function

    Public Function GetSearchTypeControl(ByVal create As Boolean) As SearchTypeControl

        ' Created at most once per SearchType and linked back through SetSearchType, so GetParent
        ' on the control reaches Parent. With create False this returns Nothing until then.
        If _searchTypeControl Is Nothing AndAlso create Then

            _searchTypeControl = GetNewSearchTypeControl()
            _searchTypeControl.SetSearchType(Me)
        End If

        Return _searchTypeControl
    End Function

    Public Sub SetCustomSearch(ByVal customSearch As SearchItem)
        _customSearch = customSearch
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function
End Class
End Namespace
