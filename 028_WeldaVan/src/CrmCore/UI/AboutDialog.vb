' Shows the application's formatted version and, on request, opens the installation's help site,
' the Windows system information tool or a fixed legal page; each handler passes any exception to
' ExceptionManager.HandleError instead of letting it escape.
Imports WeldaVan.UI.ErrorHandler

Namespace CrmCore.UI
Public Class AboutDialog
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.lblVersion.Text = "Prospect CRM © (" & Utilities.FormatVersionNumber(App.SharedInstance.GetVersionFromApp()) & ")"

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            Me.Close()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnTechSupp_Click(sender As Object, e As EventArgs) Handles btnTechSupp.Click
        Try
            Dim hostname As String
            ' The help address is this installation's domain with a help subdomain in front,
            ' opened through the default handler for web addresses.
            hostname = App.SharedInstance.GetInstallation().Get365Domain()
            Process.Start("https://help." & hostname & "/")
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub btnSysteminfo_Click(sender As Object, e As EventArgs) Handles btnSysteminfo.Click
        Try
            ' Started by program name alone, so Windows must be able to locate it; a failed launch
            ' is reported like any other error.
            Process.Start("msinfo32")
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub llblLicense_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblLicense.LinkClicked
        Try
            Process.Start("http://vendor.example/legal")
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub
End Class
End Namespace
