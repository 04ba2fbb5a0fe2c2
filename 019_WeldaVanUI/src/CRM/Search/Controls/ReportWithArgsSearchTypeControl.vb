' A search-type control showing an arguments form above a results list in a splitter. When the
' control loads, SetReport binds both viewers to the reports supplied by the search type, sizes
' the arguments pane, rebuilds and retrieves the arguments form, and starts the search at once if
' the form was hidden. The first finished arguments retrieve raises OnArgumentsLoaded, Enter in
' the arguments raises OnSearchTriggered, and each finished results retrieve reports
' SearchFinished to the search type's parent. Row focus changes pass the current row's drill-down
' value to the parent.
Imports System.Linq
Imports System.Collections.Generic

Namespace CRM.Search.Controls
Public Class ReportWithArgsSearchTypeControl
    Inherits SearchTypeControl
    ''' <summary>
    ''' Set only in the Load handler, so SetReport does nothing until the control has loaded.
    ''' </summary>
    Private _loaded As Boolean
    ''' <summary>
    ''' Makes OnArgumentsLoaded fire once, on the first completed arguments retrieve only.
    ''' </summary>
    Private _firstRetrieve As Boolean = True
    ''' <summary>
    ''' Set by HideArgumentsForm; it skips the height calculation, and SetReport then searches
    ''' without user input if it was set before Load.
    ''' </summary>
    Private _hideArguments As Boolean = False

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        rvArguments.DataWindowControl.BorderStyle = Sybase.DataWindow.DataWindowBorderStyle.None
        rvArguments.DataWindowControl.ScrollBars = Sybase.DataWindow.DataWindowScrollBars.UserConfigurable
        rvResults.DataWindowControl.BorderStyle = Sybase.DataWindow.DataWindowBorderStyle.None
        rvResults.DataWindowControl.ScrollBars = Sybase.DataWindow.DataWindowScrollBars.UserConfigurable
        rvResults.CompatibilityName = "dw_list"
        rvArguments.CompatibilityName = "uo_criteria.uo_argumentsform.dw_criteria"
        rvArguments.DataWindowControl.SetRetrieveOffload(True)
        rvResults.DataWindowControl.SetRetrieveOffload(True)

    End Sub
    Public Function GetResultsReportViewer() As DataWindow.ReportViewer
        Return Me.rvResults
    End Function
    Public Sub AcceptText()
        rvArguments.AcceptText()
    End Sub
    ''' <summary>
    ''' Shadows the base method with a typed result; DirectCast throws if the base returns another
    ''' search type.
    ''' </summary>
    Public Shadows Function GetSearchType() As ReportWithArgsSearchType
        Return DirectCast(MyBase.GetSearchType(), ReportWithArgsSearchType)
    End Function
    Public Overrides Sub Initialise()
        MyBase.Initialise()
    End Sub

    Private Sub SetReport()
        Try
            If _loaded Then
                rvArguments.AllowFullRowSelect = False
                rvArguments.SetDataStore(GetSearchType.GetArgumentsReport, False)
                rvResults.SetDataStore(GetSearchType.GetResultsReport, False)
                Me.SetArgumentFormHeight()
                rvArguments.Focus()
                ' Runs after SetDataStore, so it rebuilds from the newly bound arguments report's
                ' syntax.
                RetrieveRetArgs()
                If _hideArguments Then
                    GetSearchType.Parent.PerformSearch()
                End If
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Overrides Function GetCurrentRow() As Integer
        Return rvResults.CurrentRow
    End Function

    Public Overrides Sub SelectRow(ByVal row As Integer, ByVal selected As Boolean)
        rvResults.SelectRow(row, selected)
    End Sub
    Public Overloads Overrides Sub PerformSelectAll()
        ' Passes row 0, relying on the viewer treating 0 as every row, as DataWindow SelectRow
        ' does.
        rvResults.SelectRow(0, True)
    End Sub
    Public Overloads Overrides Sub PerformSelectNone()
        rvResults.SelectRow(0, False)
    End Sub

    Private Sub SetArgumentFormHeight()
        If _hideArguments Then Exit Sub
        'calculate the height of the visible objects in the argument form.
        Dim Index As Integer, Value As Integer, Maximum As Integer
        ' Only edit-mask fields whose visible property is not "0" count; each bottom edge is
        ' height plus Y, and the largest is kept. Example: fields of height 80 at Y 20 and 60 at Y
        ' 120 give 100 and 180, so Maximum is 180.
        For Each kvp As KeyValuePair(Of String, WeldaVan.DataWindow.BaseDataWindowChild) In rvArguments.GetControlObjects(WeldaVan.DataWindow.ControlType.EditMask).ToList.Where(Function(x) rvArguments.Describe(x.Key & ".visible") <> "0")
            Index = CInt(rvArguments.Describe(kvp.Key & ".Height"))
            Value = Index + kvp.Value.Location.Y
            If Value > Maximum Then
                Maximum = Value
            End If
        Next
        'size the argument form to fit the visible columns
        scMain.FixedPanel = FixedPanel.None
        ' Adds 100 units of padding below the lowest field, then converts to pixels; Maximum 180
        ' gives 280 units.
        scMain.SplitterDistance = Sybase.DataWindow.Utility.UnitsToPixels(Maximum + 100, Sybase.DataWindow.Axis.Y)
        ' Fixing Panel1 afterwards makes later resizes change only the results pane.
        scMain.FixedPanel = FixedPanel.Panel1
    End Sub


    Private Sub rvArguments_EndRetrieve(ByVal sender As Object, ByVal e As Sybase.DataWindow.EndRetrieveEventArgs) Handles rvArguments.EndRetrieve
        If _firstRetrieve Then
            _firstRetrieve = False
            Me.OnArgumentsLoaded()
        End If
    End Sub

    Private Sub rvArguments_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles rvArguments.KeyDown
        ' Plain Enter only; any Ctrl, Alt or Shift modifier suppresses the search.
        If e.KeyCode = Keys.Enter And Not (e.Control Or e.Alt Or e.Shift) Then

            Me.OnSearchTriggered(Nothing)
        End If
    End Sub

    Private Sub ReportWithArgsSearchTypeControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            _loaded = True
            SetReport()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Public Sub RetrieveRetArgs()
        'Set the values of the search argument form.
        Dim strArgs As String
        strArgs = rvArguments.Syntax
        strArgs = Replace(strArgs, "column=(type=char(", "column=(type=char(25")
        ' Prefixes update=yes to every updatewhereclause=yes, then Create rebuilds the form from
        ' the edited syntax.
        strArgs = Replace(strArgs, "updatewhereclause=yes", "update=yes updatewhereclause=yes")
        rvArguments.Create(strArgs)
        strArgs = GetSetting("Braberex", "Retrival Arguments", GetSearchType.GetCustomSearch.RetrievalArgumentsReport, "")
        ' Completing this retrieve fires rvArguments_EndRetrieve, which raises OnArgumentsLoaded
        ' the first time.
        Dim lng As Long = rvArguments.Retrieve()
    End Sub

    Private Sub rvResults_EndRetrieve(ByVal sender As Object, ByVal e As Sybase.DataWindow.EndRetrieveEventArgs) Handles rvResults.EndRetrieve
        Try
            ' Errors while notifying the parent go to ExceptionManager instead of escaping the
            ' event.
            GetSearchType.Parent.SearchFinished()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Public Sub HideArgumentsForm()
        _hideArguments = True
        ' Minimum size must drop to 0 before the splitter distance can reach 0.
        scMain.Panel1MinSize = 0
        scMain.SplitterDistance = 0
        scMain.IsSplitterFixed = True
    End Sub
#Region "DrillDown"
    Public Overrides Function DrillDown() As Integer
        ' A current row of 0 or less means nothing is focused, so no drill-down happens and -1 is
        ' returned.
        If GetCurrentRow() > 0 Then
            If Me.GetMultiSelect Then
                ' With multi-select every selected row is drilled into, converted to an Integer
                ' array; otherwise only the current row is.
                rvResults.DataWindowControl.DrillDownService.DoDrillDown(rvResults.DataWindowControl.GetSelectedRows().Select(Function(r) CInt(r)).ToArray)
            Else
                rvResults.DataWindowControl.DrillDownService.DoDrillDown(GetCurrentRow)
            End If
            Return 1
        Else
            Return -1
        End If
    End Function

    Private Sub rvResults_RowFocusChanged(ByVal sender As Object, ByVal e As Sybase.DataWindow.RowFocusChangedEventArgs) Handles rvResults.RowFocusChanged
        Try
            ' Sends the drill-down value of the newly focused row; any failure is routed to
            ' ExceptionManager.
            Me.GetParent.OnSelectedRecordChanged(sender, New SelectedRecordChangedEventArgs() With {.SelectedRecord = rvResults.DrillDownService.GetDrillDownValue(rvResults.CurrentRow)})
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

End Class
End Namespace
