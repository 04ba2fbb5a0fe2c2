Imports System.Linq
Imports WeldaVan.DataWindow
Imports WeldaVan.Core
Imports WeldaVan.UI.DataWindow

Namespace CRM.Search.Controls
''' <summary>
''' Represents a user control which is placed inside the search control to be used for 
''' advanced searching.
''' </summary>
''' <remarks></remarks>
Public Class AdvancedSearchTypeControl
    Inherits SearchTypeControl


#Region "Fields"
    Private _report As DataStore
    Private _dsSet As Boolean
    ''' <summary>
    ''' Set in Load; before that SetReport only stores the report.
    ''' </summary>
    Private _loaded As Boolean
    ''' <summary>
    ''' True while the grid shows results, False while it holds query criteria. It gates drill-down
    ''' and record-change notification.
    ''' </summary>
    Private _showingResults As Boolean
#End Region

    ''' <summary>
    ''' Creates a new instance of this type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        rvResults.DataWindowControl.BorderStyle = Sybase.DataWindow.DataWindowBorderStyle.None
        rvResults.CompatibilityName = "dw_list"
    End Sub

    ''' <summary>
    ''' Gets the advanced search type
    ''' </summary>
    ''' <returns>AdvancedSearchType.</returns>
    ''' <remarks></remarks>
    Public Function GetSearchType() As AdvancedSearchType
        Return DirectCast(MyBase.GetSearchType(), AdvancedSearchType)
    End Function

#Region "Public Overrides"

    ''' <summary>
    ''' Gets the row number of the current row 
    ''' </summary>
    ''' <returns>Returns the row number</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetCurrentRow() As Integer
        Return rvResults.CurrentRow
    End Function

    ''' <summary>
    ''' Selects or Unselectsa row in the searchList
    ''' </summary>
    ''' <param name="row"></param>
    ''' <param name="selected"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SelectRow(ByVal row As Integer, ByVal selected As Boolean)

        rvResults.SelectRow(row, selected)

    End Sub

    ''' <summary>
    ''' Performs a selection of all items found in the search result.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub PerformSelectAll()
        ' In SelectRow, row 0 means every row.
        rvResults.SelectRow(0, True)
    End Sub

    ''' <summary>
    ''' Performs a selection of none.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub PerformSelectNone()
        rvResults.SelectRow(0, False)
    End Sub

    ''' <summary>
    ''' Perform drill down
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function DrillDown() As Integer

        ' Rows are 1-based and 0 means no current row. In query mode the rows hold criteria, not
        ' records.
        If _showingResults AndAlso GetCurrentRow() > 0 Then

            If GetMultiSelect() Then

                ' The selected row numbers are converted to Integer for DoDrillDown.
                rvResults.DataWindowControl.DrillDownService.DoDrillDown(rvResults.DataWindowControl.GetSelectedRows().Select(Function(r) CInt(r)).ToArray)

            Else

                rvResults.DataWindowControl.DrillDownService.DoDrillDown(GetCurrentRow())

            End If


            Return 1
        Else

            Return -1
        End If


    End Function

    ''' <summary>
    ''' Gets whether this list items can be selected for example for multiselect purposes
    ''' </summary>
    ''' <returns>Returns true if selectable, false otherwise</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMultiSelect() As Boolean
        Return rvResults.DataWindowControl.AllowSelectMultipleRows

    End Function

    ''' <summary>
    ''' Sets whether this list items can be selected for example for multiselect purposes
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetMultiSelect(ByVal enabled As Boolean)

        rvResults.DataWindowControl.AllowSelectMultipleRows = enabled

    End Sub

#End Region

    Private Sub AdvancedSearchReturnToQueryBarControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvancedSearchReturnToQueryBarControl1.Click
        Try

            ' Query mode goes on first, so the focused grid accepts criteria at once.
            InitialiseQueryMode()
            rvResults.Focus()
            ShowHeaderPanel(False)

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub


    Protected Overrides Sub OnSearchTriggered(ByVal e As System.EventArgs)

        If Not rvResults.DataWindowControl.AcceptText Then
            Return
        End If
        SwitchFromQueryEditor(rvResults)
        MyBase.OnSearchTriggered(e)

    End Sub

    ''' <summary>
    ''' Nothing is ignored. Load calls this again to bind a report that arrived earlier. Redraw
    ''' stays off while it is rebound and switched to query mode.
    ''' </summary>
    Sub SetReport(ByVal ds As DataStore)
        If ds Is Nothing Then
            Return
        End If


        _report = ds
        If _loaded Then
            rvResults.SetRedrawOff()
            rvResults.SetDataStore(ds, False)

            InitialiseQueryMode()
            rvResults.SetRedrawOn()
        End If
    End Sub

    ''' <summary>
    ''' Each auto-retrieving drop-down is retrieved once and then has AutoRetrieve cleared, so later
    ''' returns to query mode skip it.
    ''' </summary>
    Private Sub RetrieveAllDropDowns()
        For Each colObj In rvResults.GetControlObjects(ControlType.Column)
            Dim column = CType(colObj.Value, DWColumn)

            If column.GetEditStyle = EditStyle.DropDownDataWindow Then
                Dim dw = CType(column, DWColumnDDDW)
                If (dw.AutoRetrieve) Then
                    rvResults.DataWindowControl.RetrieveDropDown(dw.Name)
                    dw.AutoRetrieve = False
                End If
            End If
        Next
    End Sub

#Region "Advanced Search"


    ''' <summary>
    ''' Initialise the query mode for the search result data window
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitialiseQueryMode()

        InitialiseQueryMode(rvResults)
        ' Runs after query mode is set.
        RetrieveAllDropDowns()

    End Sub

    ''' <summary>
    ''' Tab order runs left to right by X. count rises for every graphic object, including hidden
    ''' columns and text. With a label at X 10 and columns at X 50 and 90, the columns get 2 and 3.
    ''' </summary>
    Private Sub InitialiseQueryMode(ByVal dw As IDataWindow)

        Dim lines As New List(Of String)

        Dim count = 0

        For Each Field In dw.GetControlObjects(ControlType.GraphicObjects).OrderBy(Function(x) x.Value.Location.X)
            count += 1
            Select Case Field.Value.GetControlType
                Case ControlType.Column
                    If Field.Value.Visible Then
                        lines.Add(Field.Key & ".TabSequence=" & count)
                        Dim col = CType(Field.Value, DWColumn)
                        Select Case col.GetEditStyle
                            Case EditStyle.DropDownDataWindow
                                'Set DropDownDataWindows to allow edit...
                                lines.Add(Field.Key & ".dddw.AllowEdit=Yes")
                            Case EditStyle.DropDownListBox
                                'Set DropDownListBoxes to allow edit...
                                lines.Add(Field.Key & ".ddlb.AllowEdit=Yes")
                            Case Else
                                lines.Add(Field.Key & ".Edit.AutoHScroll=Yes")
                        End Select

                    End If
                    'Ensures that when you choose a dw column, the criteria dialog 
                    'does not open but allows you to enter values.
                    lines.Add(Field.Key & ".Criteria.Dialog=No")

                Case ControlType.ComputedField
                    Dim comp = CType(Field.Value, DWComputedColumn)
                    ' Tab 0 keeps computed fields out of criteria entry.
                    lines.Add(Field.Key & ".TabSequence=0")
            End Select
        Next
        ' Query mode is switched on after the column settings, in the same call.
        lines.Add("datawindow.querymode=yes")

        'Convert Tabbed Strings to Modify Command
        Dim modStr = Trim(String.Join(" ", lines))
        ' One space-separated Modify, such as "c.TabSequence=1 c.Edit.AutoHScroll=Yes
        ' c.Criteria.Dialog=No datawindow.querymode=yes".
        dw.Modify(modStr)

    End Sub

    ''' <summary>
    ''' Returns False and leaves the grid in query mode when AcceptText rejects the pending entry.
    ''' On True, EndRetrieve ends the search.
    ''' </summary>
    Public Function SwitchFromQueryEditor() As Boolean
        If rvResults.DataWindowControl.AcceptText Then
            rvResults.SetRedrawOff()
            SwitchFromQueryEditor(rvResults)
            rvResults.SetRedrawOn()
            ' Results mode is marked before Retrieve, so events raised during the retrieve see
            ' _showingResults as True.
            ShowHeaderPanel(True)

            rvResults.Retrieve()

            Return True
        End If
        Return False
    End Function

    Private Sub ShowHeaderPanel(ByVal show As Boolean)

        ' Invoke blocks until the UI thread has applied the change.
        If Me.InvokeRequired Then
            Me.Invoke(New MethodInvoker(Sub() ShowHeaderPanel(show)))
        Else
            If show Then
                scMain.Panel1Collapsed = False
                ' 31 matches the bar height and Panel1MinSize.
                scMain.SplitterDistance = 31
                scMain.Panel1.Visible = True
            Else
                scMain.Panel1Collapsed = True
                scMain.Panel1.Visible = False
            End If

            ' The bar is visible only while results are shown.
            _showingResults = show
        End If

    End Sub

    ''' <summary>
    ''' Switch from quey mode = true of Datawindow to query mode = false
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SwitchFromQueryEditor(ByVal dw As IDataWindow)

        Dim lines As New List(Of String)

        Dim count = 0

        ' Only visible objects are reset. Tab 0 stops editing of the result rows.
        For Each Field In dw.GetControlObjects(ControlType.GraphicObjects).Where(Function(x) x.Value.Visible).OrderBy(Function(x) x.Value.Location.X)
            lines.Add(Field.Key & ".TabSequence=0")
        Next
        lines.Add("datawindow.querymode=no")

        'Convert Tabbed Strings to Modify Command
        Dim modStr = Trim(String.Join(" ", lines))
        dw.Modify(modStr)

    End Sub


    Private Sub AdvancedSearchTypeControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Must come before SetReport, or the report would only be stored again.
            _loaded = True
            SetReport(_report)
            ' Starts in query mode with the bar hidden.
            ShowHeaderPanel(False)

            Dim autoPopupMoveColumns As String

            Using appInst = New AppProfile(App.SharedInstance)

                ' Defaults to "1"; any other value stops the column chooser opening.
                autoPopupMoveColumns = appInst.GetProfileSetting("ChooseMoveColumns", "AlwaysPopupOnAdvancedSearch", "1")
            End Using
            If autoPopupMoveColumns = "1" Then
                Using frmMove As New ChooseMoveColumns
                    frmMove.SetDataWindow(rvResults, rvResults.DataWindowControl.GetDataWindowName, "", "")
                    frmMove.SetAdvancedSearch()
                    frmMove.ShowDialog(Me)
                End Using
            End If

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Gets the Results Report Viewer.
    ''' </summary>
    ''' <returns>ReportViewer.</returns>
    ''' <remarks></remarks>
    Public Function GetResultsReportViewer() As ReportViewer
        Return rvResults
    End Function

    ''' <summary>
    ''' Results retrieve finished.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="EndRetrieveEventArgs" /> instance containing the event data.</param>
    Private Sub rvResults_EndRetrieve(sender As Object, e As Sybase.DataWindow.EndRetrieveEventArgs) Handles rvResults.EndRetrieve
        Try

            GetSearchType.Parent.SearchFinished()

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Focus on rvResults report viewer row changed
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="RowFocusChangedEventArgs" /> instance containing the event data.</param>
    Private Sub rvResults_RowFocusChanged(sender As Object, e As Sybase.DataWindow.RowFocusChangedEventArgs) Handles rvResults.RowFocusChanged

        Try
            ' Row 0 means no row. In query mode the rows are criteria, so no record change is
            ' raised.
            If _showingResults = True AndAlso e.RowNumber > 0 Then


                GetParent.OnSelectedRecordChanged(sender, New SelectedRecordChangedEventArgs With {.SelectedRecord = rvResults.DrillDownService.GetDrillDownValue(rvResults.CurrentRow)})

            End If

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' DoubleClick event to perfom drill down on the selected result
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub rvResults_DoubleClick(sender As Object, e As EventArgs) Handles rvResults.DoubleClick
        Try

            ' Double-clicks while entering criteria are ignored.
            If _showingResults = True Then
                DrillDown()
            End If

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
