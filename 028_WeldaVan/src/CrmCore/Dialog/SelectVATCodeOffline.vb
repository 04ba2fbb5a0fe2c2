' Modal dialog that lists offline VAT codes for one operating company and division and hands back
' the chosen tax code. The constructor stores the opco and division. When the report view loads,
' it takes its layout from the cache manager and retrieves rows using those two values. Choosing a
' row with OK or by drill-down copies that row's vatrate_taxcode into _vatCode and closes the
' dialog with OK. Callers such as DialogFactory.GetVatCode read VATCode after ShowDialog returns
' OK.
Imports WeldaVan.UI.Forms
Imports WeldaVan.Configuration.CacheManager

Namespace CrmCore.Dialog
Public Class SelectVATCOdeOffline
    ' ------------------------------------------------------------------------
    ' Application instance member.
    ' ------------------------------------------------------------------------
    Private _app As App = App.SharedInstance()

    ' ------------------------------------------------------------------------
    ' Member variables.
    ' ------------------------------------------------------------------------
    Public _opco As String = ""
    Public _divNo As String = ""
    Public _vatCode As String = ""

    ' ------------------------------------------------------------------------
    ' VATCode property.
    ' ------------------------------------------------------------------------
    Public ReadOnly Property VATCode() As String
        Get
            ' Stays empty unless a row was picked, so after a cancel it still returns an empty
            ' string.
            Return _vatCode
        End Get
    End Property

    Public Sub New(as_opco As String, as_divNo As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.CompatibilityName = "w_response_select_vatcode_offline"
        ' These compatibility names are assigned after InitializeComponent because the controls
        ' only exist once it has run.
        Me.btnOK.CompatibilityName = "cb_ok"
        Me.btnCancel.CompatibilityName = "cb_cancel"
        Me.rvOfflineVATCodes.CompatibilityName = "dw_list"

        _opco = as_opco
        _divNo = as_divNo

    End Sub

    Private Sub rvOfflineVATCodes_Load(sender As Object, e As EventArgs) Handles rvOfflineVATCodes.Load

        Try

            Dim params As New LoadCachedReportParameters()
            params.ReportName = "d_list_taxcode_offline_by_div"
            params.RemoveFlag(LoadCachedReportFlags.CacheReport)

            Using dataStore As DataWindow.DataStore = _app.GetCacheManager().LoadCachedReport(params)

                Me.rvOfflineVATCodes.SetDataStore(dataStore)

            End Using

            ' Rows are fetched only after the data store is attached, with the opco and division
            ' stored by the constructor as the retrieval arguments.
            Me.rvOfflineVATCodes.Retrieve(_opco, _divNo)

        Catch ex As Exception

            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

        Try

            VatCodeSelected()

        Catch ex As Exception

            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try

    End Sub

    Private Sub VatCodeSelected()

        ' Rows are numbered from 1, so a value below 1 means nothing is selected; the dialog stays
        ' open because DialogResult is left unchanged.
        If Me.rvOfflineVATCodes.CurrentRow < 1 Then

            MessageBox.Show("Please select a row first.")
            Exit Sub

        End If

        ' The tax code of the selected row is kept for the VATCode property before the dialog
        ' closes.
        _vatCode = Me.rvOfflineVATCodes.GetItem(rvOfflineVATCodes.CurrentRow, "vatrate_taxcode")

        ' Setting DialogResult on a modal form closes it and makes ShowDialog return OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Try

            ' Closing with Cancel leaves _vatCode untouched.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Catch ex As Exception

            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try

    End Sub

    ''' <summary>
    ''' A drill-down on a row takes the same path as the OK button, including the check that a row
    ''' is selected.
    ''' </summary>
    Private Sub rvOfflineVATCodes_DrillDown(sender As Object, e As EventArgs) Handles rvOfflineVATCodes.DrillDown

        Try

            VatCodeSelected()

        Catch ex As Exception

            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)

        End Try

    End Sub

End Class
End Namespace
