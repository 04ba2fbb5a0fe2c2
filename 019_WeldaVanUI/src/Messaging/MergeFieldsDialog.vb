' A modal picker lists merge fields and hands the chosen field name back through
' SelectedMergeField. Callers pass a document type through the ShowDialog overload. When the form
' is shown, it loads the standard fields for that type, then adds fields taken from the reports
' linked to the type. Typing in the filter box restarts a timer, and the filter is applied only
' when the timer ticks. The OK button, a double-click and the Enter key all go through the same
' selection check.
Imports WeldaVan.DataWindow

Namespace Messaging
Public Class MergeFieldsDialog

    Private ReadOnly _app As App
    Private _documentType As String
    Private _selectedMergeField As String

    Public Sub New(appObject As App)
        ' A Nothing argument falls back to the shared App instance.
        _app = If(appObject, App.SharedInstance)
        InitializeComponent()
        ' This lets Enter pressed inside the grid commit the current row exactly as the OK button
        ' does.
        AddHandler rvMergeFields.DataWindowControl.DataWindowKeyDown, AddressOf DataWindow_DataWindowKeyDown
    End Sub

    Public ReadOnly Property SelectedMergeField As String
        Get
            Return _selectedMergeField
        End Get
    End Property

    ''' <summary>
    ''' Loading waits for OnShown so that _documentType, set by the ShowDialog overload, is
    ''' available. Standard fields load first because SetDataStore installs the store into which the
    ''' custom rows are then inserted.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        LoadStandardMergeFields()
        LoadCustomMergeFields()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        ' Rows are numbered from 1, so a current row below 1 is treated as no selection.
        If rvMergeFields.CurrentRow < 1 Then
            MessageBox.Show(Me, "You must select a merge field.",
                            "No Field Selected", MessageBoxButtons.OK, MessageBoxIcon.Error,
                            MessageBoxDefaultButton.Button1)
            Return
        End If
        ' SelectedMergeField stays Nothing unless this line runs, so callers should read it only
        ' after an OK result.
        _selectedMergeField = rvMergeFields.GetItem(rvMergeFields.CurrentRow, "field")
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub rvMergeFields_DoubleClick(sender As Object, e As System.EventArgs) Handles rvMergeFields.DoubleClick
        btnOK_Click(sender, e)
    End Sub

    Private Sub pctFilter_Click(sender As System.Object, e As System.EventArgs) Handles pctFilter.Click
        txtFilter.Focus()
    End Sub

    Private Sub pnlFilter_Click(sender As System.Object, e As System.EventArgs) Handles pnlFilter.Click
        txtFilter.Focus()
    End Sub

    Private Sub txtFilter_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtFilter.TextChanged
        pctClear.Visible = txtFilter.Text <> String.Empty
        ' Stopping and restarting resets the interval, so filtering waits until typing pauses.
        tmrFilter.Stop()
        tmrFilter.Start()
    End Sub

    Private Sub pctClear_Click(sender As System.Object, e As System.EventArgs) Handles pctClear.Click
        txtFilter.Text = String.Empty
        txtFilter.Focus()
    End Sub

    Private Sub tmrFilter_Tick(sender As System.Object, e As System.EventArgs) Handles tmrFilter.Tick
        Dim filter As String = txtFilter.Text.Trim()
        If filter = String.Empty Then
            rvMergeFields.DataWindowControl.SetFilter(String.Empty)
        Else
            ' Perform filtering
            Dim escapedText As String = filter.Replace("~", "~~").Replace("""", "~""")
            ' Lowercasing both sides makes the match case-insensitive, and the % on each end makes
            ' it a contains match.
            rvMergeFields.DataWindowControl.SetFilter("lower(field) like lower(""%" & escapedText & "%"")")
        End If
        rvMergeFields.DataWindowControl.Filter()
        ' Stopping here means each pause in typing produces exactly one filter pass.
        tmrFilter.Stop()
    End Sub

    Private Sub DataWindow_DataWindowKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            btnOK_Click(sender, e)
        End If
    End Sub

    Public Overloads Function ShowDialog(owner As IWin32Window, documentType As String) As DialogResult
        ' This must be set before the base ShowDialog call, which raises OnShown and triggers
        ' loading.
        _documentType = documentType
        Return MyBase.ShowDialog(owner)
    End Function

    Private Sub LoadStandardMergeFields()
        ' Load pdp_datawindows.w_datawindow_mergefields
        Dim standardMergeFields As New DataStore(_app)
        standardMergeFields.Create(My.Resources.DataWindow_MergeFields)
        rvMergeFields.SetDataStore(standardMergeFields, True)

        ' Retrieve datawindow fields
        rvMergeFields.Retrieve(If(_documentType, String.Empty))
    End Sub

    Private Sub LoadCustomMergeFields()
        ' Without a document type only the standard fields are listed.
        If String.IsNullOrWhiteSpace(_documentType) Then Return

        ' Load pdp_datawindows.w_datawindow_reportfields
        Using reportFields As New DataStore(_app)
            reportFields.Create(My.Resources.DataWindow_ReportFields)

            ' Retrieve report fields for selected document type
            reportFields.Retrieve(_documentType)

            For i As Integer = 1 To reportFields.RowCount
                Dim reportId As String = reportFields.GetItem(i, "reportid")
                Select Case reportFields.GetItem(i, "replacetype")
                    Case "1"
                        ' Instantiate report's control objects
                        Using report As New DataStore(reportId, _app)
                            ' Union drops duplicate names, so a name that appears as both a column
                            ' and a child control yields one row.
                            Dim fieldNames = report.GetControlObjects(ControlType.Column).Select(Function(c) c.Value.Name).Union(
                                            report.GetControlObjects(ControlType.DataWindowChild).Select(Function(c) c.Value.Name))

                            ' Add a new row for each control object
                            For Each column As String In fieldNames
                                AddNewFieldRow(reportId, column, "report field")
                            Next
                        End Using
                    Case "2", "3"
                        ' Value, Object replacement used when retrieving data
                        ' while bulk reporting.
                        ' Individual messaging sets @object on the
                        ' load of the datawindow, replacing the
                        ' field with constant value.

                        ' Add a new row for the report itself
                        AddNewFieldRow("report", reportId, "report")
                    ' Type 4 and any unlisted replacetype value add no rows.
                    Case "4"
                        ' Custom Event (e.g. GetPickListDescription).
                        ' Not supported; not needed here.
                End Select
            Next
            ' Sorting after every insert places the custom rows among the standard ones.
            rvMergeFields.DataWindowControl.ApplySort()
        End Using
    End Sub

    Private Sub AddNewFieldRow(table As String, field As String, type As String)
        ' InsertRow returns the new row's number, which the SetItem calls then use.
        Dim row = rvMergeFields.InsertRow()
        rvMergeFields.SetItem(row, "table", table)
        rvMergeFields.SetItem(row, "field", field)
        rvMergeFields.SetItem(row, "type", type)
    End Sub
End Class
End Namespace
