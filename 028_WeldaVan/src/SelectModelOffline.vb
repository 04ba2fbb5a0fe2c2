' Lets the user pick a model account for one opco from a cached offline report and hands its
' sledger ID back to the caller. The constructor stores the opco. When the list control loads, it
' briefly extends the CRM library list, force-loads the report and limits it to that opco and to
' model accounts, then retrieves. OK copies the current row's sledgerid into SledgerID and closes
' with DialogResult.OK.
Imports System.Windows.Forms
Imports WeldaVan.UI.Forms
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.Core
Imports WeldaVan.Configuration
Imports WeldaVan.Integration
Imports WeldaVan.Configuration.UserProfiles
Imports Sybase.DataWindow
Imports Sybase.PowerBuilder
Imports WeldaVan.DataWindow
Imports WeldaVan.BusinessObjects
Imports WeldaVan.CrmCore
Imports WeldaVan.CrmCore.BusinessObject

Public Class SelectModelOffline
    Inherits UI.Forms.BaseForm

    Private _app As App
    Public _opco As String
    ''' <summary>
    ''' Stays empty until OK reads a row, so callers should check DialogResult before using
    ''' SledgerID.
    ''' </summary>
    Public _sledgerID As String

    Public ReadOnly Property SledgerID() As String
        Get
            Return _sledgerID
        End Get
    End Property
    Public Sub New(as_opco As String)
        ' This call is required by the windows form designer.
        _app = App.SharedInstance
        _opco = ""
        _sledgerID = ""
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _opco = as_opco

        Me.CompatibilityName = "w_response_select_sledger_model_offline"
        btnOK.CompatibilityName = "cb_ok"
        btnCancel.CompatibilityName = "cb_cancel"
        rvModelAccount.CompatibilityName = "dw_list"
    End Sub

    Private Sub rvModelAccount_Load(sender As Object, e As EventArgs) Handles rvModelAccount.Load
        Dim libinstring As String = Nothing
        Try
            libinstring = _app.GetInstallation().GetCrmLibraryList()

            ' The extra library is only needed while the report loads and retrieves; the Finally
            ' block puts the original list back.
            _app.GetInstallation().SetCrmLibraryList(libinstring & ";C:\Dev\CRM Current\Express.pbl;")

            Dim ds As WeldaVan.DataWindow.DataStore
            ds = _app.GetCacheManager().LoadCachedReport("d_cache_sledger_offline", "", CacheManager.LoadCachedMode.Force, New String() {""}, New String() {_opco})

            rvModelAccount.SetDataStore(ds, True)
            ' Single quotes are doubled so the opco stays one SQL literal, e.g. O'Brien becomes
            ' 'O''Brien'.
            rvModelAccount.DataWindowControl.AddSelectCriteria("sledger.opco='" & Replace(_opco, "'", "''") & "'")
            rvModelAccount.DataWindowControl.AddSelectCriteria("sledger.ismodelaccount=1")

            rvModelAccount.DataWindowControl.Retrieve()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        Finally
            ' If GetCrmLibraryList itself threw, libinstring is still Nothing and there is nothing
            ' to restore.
            If libinstring IsNot Nothing Then _app.GetInstallation().SetCrmLibraryList(libinstring)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            ' If this throws, DialogResult is never set, so the dialog stays open and SledgerID
            ' keeps its old value.
            _sledgerID = rvModelAccount.GetItem(rvModelAccount.CurrentRow, "sledger_sledgerid")
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = DialogResult.Cancel
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub
End Class
