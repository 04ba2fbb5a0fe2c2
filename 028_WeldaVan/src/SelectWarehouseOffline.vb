' Modal picker that shows cached warehouses for one opco and hands back the chosen code. The
' constructor stores the opco. When the list control loads, it loads the cached warehouse report
' for that opco and filters its rows to it. OK copies the current row's warehousecode into
' WarehouseCode before closing, and Cancel closes without setting it.
Imports WeldaVan.UI.ErrorHandler

Public Class SelectWarehouseOffline
    Inherits WeldaVan.UI.Forms.BaseForm
    Private _app As App = App.SharedInstance

    Public _opco As String = "", _warehouseCode As String = ""
    ''' <summary>
    ''' Stays empty unless OK was pressed, so callers should check DialogResult first.
    ''' </summary>
    Public ReadOnly Property WarehouseCode As String
        Get
            Return _warehouseCode
        End Get
    End Property

    Public Sub New(ByVal as_opco As String)

        ' This call is required by the designer.
        InitializeComponent()
        _opco = as_opco
        Me.CompatibilityName = "w_response_select_warehouse_offline"
        Me.btnOK.CompatibilityName = "cb_ok"
        Me.btnCancel.CompatibilityName = "cb_cancel"
        Me.rvOfflineWarehouse.CompatibilityName = "dw_list"
    End Sub

    Private Sub rvOfflineWarehouse_Load(sender As Object, e As EventArgs) Handles rvOfflineWarehouse.Load
        Try
            Dim cacheResultset As WeldaVan.DataWindow.DataStore
            Dim ls_libraryList As String = _app.GetInstallation().GetCrmLibraryList()
            ' Appends the local library only when the file exists and is not already listed, so
            ' repeated loads do not add it twice.
            If System.IO.File.Exists("C:\Dev\CRM Current\Express.pbl") AndAlso Not ls_libraryList.Contains("C:\Dev\CRM Current\Express.pbl") Then
                _app.GetInstallation().SetCrmLibraryList(ls_libraryList + ";" + "C:\Dev\CRM Current\Express.pbl;")
            End If
            ' The opco is passed as the single retrieval argument for the cached report.
            cacheResultset = _app.GetCacheManager.LoadCachedReport("d_cache_warehouse_prospect", "", 1, {"datavalues\warehouse"}, {_opco})

            Me.rvOfflineWarehouse.SetDataStore(cacheResultset, True)
            ' The opco is quoted inside the filter expression, so the list shows only rows whose
            ' opco column equals it.
            Me.rvOfflineWarehouse.DataWindowControl.SetFilter("opco='" & _opco & "'")
            Me.rvOfflineWarehouse.DataWindowControl.Filter()


        Catch ex As Exception
            Exceptionmanager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            ' Reads the column from whichever row is current, then setting DialogResult closes a
            ' dialog shown modally.
            Me._warehouseCode = Me.rvOfflineWarehouse.GetItem(Me.rvOfflineWarehouse.CurrentRow, "warehousecode")
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Exceptionmanager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Exceptionmanager.HandleError(ex)
        End Try
    End Sub
End Class
