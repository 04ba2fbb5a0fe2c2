Imports System.Windows.Forms
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.UI.ErrorHandler
Imports SecurityManager.Component
Imports WeldaVan.Extensions

Namespace CRM.Search.Controls
''' <summary>Base Search Type Control.</summary>
Partial Public Class SearchTypeControl
    Inherits UserControl

    Private _searchType As SearchType
    ''' <summary>
    ''' _initialiseRequested records a StartInitialise call made before Load, so the Load handler
    ''' can run Initialise then.
    ''' </summary>
    Private _loaded, _initialised, _initialiseRequested As Boolean


    ''' <summary>
    ''' Initialise a new instance of the 
    ''' <see cref="SearchTypeControl" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Raised when the user clicks on a Search button.
    ''' </summary>
    Public Event SearchTriggered As EventHandler

    ''' <summary>
    ''' Raised when arguments have been loaded.
    ''' </summary>
    Public Event ArgumentsLoaded As EventHandler

    ''' <summary>
    ''' Occurs before the search DataWindow is offloaded during
    ''' a search. Can be overridden by a derived class to perform
    ''' additional processing.
    ''' </summary>
    Friend Overridable Sub PrepareForSearchOffload()
        ' optional for derived class
    End Sub

    ''' <summary>
    ''' Occurs when search is finished. Can be overridden by
    ''' a derived class to perform post-search processing.
    ''' </summary>
    Friend Overridable Sub SearchFinished()
        ' optional for derived class
    End Sub

    ''' <summary>
    ''' Raises the <see cref="SearchTriggered" /> event.
    ''' </summary>
    Protected Overridable Sub OnSearchTriggered(ByVal e As EventArgs)
        RaiseEvent SearchTriggered(Me, e)
    End Sub

    Public Overridable Sub SetSearchType(ByVal searchType As SearchType)
        _searchType = searchType
    End Sub

    Protected Function GetSearchType() As SearchType
        Return _searchType
    End Function

    Public Function GetParent() As SearchControl
        Return GetSearchType.Parent
    End Function

    ''' <summary>
    ''' Clears both flags so the next StartInitialise or Load initialises again.
    ''' </summary>
    Public Overridable Sub Reset()

        _initialised = False
        _initialiseRequested = False

    End Sub

    ''' <summary>
    ''' When the control is not yet loaded, only the request is recorded and the Load handler calls
    ''' Initialise.
    ''' </summary>
    Public Sub StartInitialise()


        If _loaded Then
            'Initialise the form
            Initialise()
        End If

        _initialiseRequested = True
    End Sub

    ''' <summary>
    ''' Overrides must call the base so _initialised is set, or a later Load will initialise again.
    ''' </summary>
    Public Overridable Sub Initialise()
        _initialised = True
    End Sub


    Private Sub SearchTypeControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            _loaded = True
            If Not _initialised AndAlso _initialiseRequested Then
                Initialise()
            End If


            ' The theme colour is reapplied on every Load, after any Initialise.
            BackColor = Config.ActiveTheme.BackgroundColour

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Derived controls must override these members because the base throws.
    ''' </summary>
    Public Overridable Sub Cleanup()
        Throw New NotImplementedException
    End Sub

    Public Overridable Function DrillDown() As Integer
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetCurrentRow() As Integer
        Throw New NotImplementedException
    End Function

    Public Overridable Sub SelectRow(ByVal row As Integer, ByVal selected As Boolean)
        Throw New NotImplementedException
    End Sub

    Public Overridable Function GetMultiSelect() As Boolean
        ' Defaults to single selection; the selection members below do nothing unless overridden.
        Return False
    End Function

    Public Overridable Sub SetMultiSelect(ByVal enabled As Boolean)

    End Sub

    Public Overridable Sub PerformSelectAll()

    End Sub

    Public Overridable Sub PerformSelectNone()

    End Sub

    Public Overridable Sub SetOperatingCompany(ByVal opcode As Char)

    End Sub

    ''' <summary>
    ''' Mono raises a control's Load, which retrieves the arguments, while its form is being made and before the
    ''' form's own Load (.NET after it): the event is posted, so it reaches the handlers that the form's Load adds
    ''' (SearchFactory.GetReportDialog searches when the arguments have loaded).
    ''' </summary>
    Protected Overridable Sub OnArgumentsLoaded()
        If IsHandleCreated Then
            BeginInvoke(New Action(Sub() RaiseEvent ArgumentsLoaded(Me, EventArgs.Empty)))
            Return
        End If
        RaiseEvent ArgumentsLoaded(Me, EventArgs.Empty)
    End Sub

End Class
End Namespace
