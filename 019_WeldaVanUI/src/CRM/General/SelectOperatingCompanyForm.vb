' Shows a caller-supplied DataStore in rvMain and lets the user pick one row, returning that row's
' opco_code. SetReport must run before the form is shown, because the Load handler binds _report
' at that point. The OK button and a drill-down on a row both go through SelectOpco, so both paths
' apply the same check. Once ShowDialog returns OK, the caller reads the chosen code through
' GetSelectedOpco.
Imports WeldaVan.Core
Imports WeldaVan.DataWindow

Namespace CRM.General
Public Class SelectOperatingCompanyForm
    Private _report As DataStore
    ''' <summary>
    ''' Assigned only when a valid row is chosen, so a dialog closed with Cancel leaves it Nothing.
    ''' </summary>
    Private _selectedOpco As String

    Public Sub SetReport(ByVal report As DataStore)
        _report = report
    End Sub

    Private Sub SelectOperatingCompanyForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            rvMain.SetDataStore(_report, True)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub SelectOpco()
        ' A current row of zero or less counts as no selection: the user gets a prompt and the
        ' dialog stays open because DialogResult is not set.
        If rvMain.CurrentRow <= 0 Then
            MessageBox.Show("Please select an operating company.", Config.ApplicationTitle)
        Else
            _selectedOpco = rvMain.GetItem(rvMain.CurrentRow, "opco_code")
            ' Setting DialogResult to OK closes the modal form, and _selectedOpco has already been
            ' filled by then.
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Public Function GetSelectedOpco() As String
        Return _selectedOpco
    End Function

    Private Sub cbOK_Click(sender As Object, e As EventArgs) Handles cbOK.Click
        Try
            SelectOpco()

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cbCancel.Click
        Try
            DialogResult = System.Windows.Forms.DialogResult.Cancel

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub rvMain_DrillDown(sender As Object, e As EventArgs) Handles rvMain.DrillDown
        Try
            SelectOpco()

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub


End Class
End Namespace
