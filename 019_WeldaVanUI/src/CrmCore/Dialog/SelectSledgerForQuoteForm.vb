' Shows a grid of sales ledgers from a DataStore the caller supplies, and records the opco, ledger
' id and currency code of the row the user picks. Callers must call SetDivision before the form
' loads, because Load binds that store to the grid. Both the OK button and a double-click go
' through MakeSelection, which captures the three values and closes the form with OK. After the
' dialog returns OK, the caller reads the values through the getters.
Imports WeldaVan.DataWindow

Namespace CrmCore.Dialog
Public Class SelectSledgerForQuoteForm
    Dim _report As DataStore
    Dim _selectedLedger As String
    Dim _selectedOpco As String
    Dim _selectedCurrencyCode As String

    Public Sub SetDivision(report As DataStore)
        _report = report
    End Sub

    Private Sub SelectSledgerForQuoteForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' The store must already be set by SetDivision; any exception from binding goes to the
            ' shared error handler.
            Me.rvMain.SetDataStore(_report, True)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Function GetSalesLedger() As String
        Return _selectedLedger
    End Function

    Public Function GetOpco() As String
        Return _selectedOpco
    End Function

    Public Function GetCurrencyCode() As String
        Return _selectedCurrencyCode
    End Function

    Private Sub MakeSelection()
        ' A CurrentRow below 1 means no row is current, so the form stays open and the fields stay
        ' unchanged.
        If Me.rvMain.CurrentRow < 1 Then
            MessageBox.Show("Please select a sales ledger.", Config.ApplicationTitle)
        Else
            _selectedOpco = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "opco")
            _selectedLedger = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "sledgerid")
            _selectedCurrencyCode = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "currencycode")

            ' Setting DialogResult closes a modal form, so the three fields are filled before the
            ' caller sees OK.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub cbOK_Click(sender As Object, e As EventArgs) Handles cbOK.Click
        Try
            MakeSelection()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cbCancel_Click(sender As Object, e As EventArgs) Handles cbCancel.Click
        Try
            DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub rvMain_DoubleClick(sender As Object, e As EventArgs) Handles rvMain.DoubleClick
        Try
            MakeSelection()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
