' Chooses an operating company from the cached opco list. It returns the code directly when there
' is exactly one row, otherwise it asks the user. An empty string means the dialog was cancelled.
Imports System.Windows.Forms
Imports WeldaVan.DataWindow
Imports WeldaVan.Configuration

Namespace CRM.General
    Public Class DialogFactory
        Public Shared Function SelectOperatingCompany() As String
            Dim ds = App.SharedInstance.GetCacheManager().LoadCachedReport("d_ddl_opco", "", CacheManager.LoadCachedMode.Generate, "datavalues\homecurrency")
            ' Only a single row skips the dialog; zero rows still show it.
            If ds.RowCount = 1 Then
                Return ds.GetItem(1, "opco_code")
            End If

            'Get Opco
            Using dialog As New SelectOperatingCompanyForm
                dialog.SetReport(ds)
                If dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Return dialog.GetSelectedOpco
                End If
            End Using
            Return ""
        End Function
    End Class
End Namespace
