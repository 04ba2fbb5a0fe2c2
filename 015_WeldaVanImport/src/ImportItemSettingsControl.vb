' At runtime, the advanced-settings check box is shown only when the machine-wide
' ShowAdvancedSettings registry value is "1". A missing value or key leaves it hidden.
Imports WeldaVan.Integration
Imports System.Windows.Forms
Imports Microsoft.Win32

Public Class ImportItemSettingsControl
    Private Sub ImportItemSettingsControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.DesignMode Then
            If Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration\Import", "ShowAdvancedSettings", "0") = "1" Then
                Me.cbAdvancedSettings.Visible = True
            Else
                Me.cbAdvancedSettings.Visible = False
            End If
        End If
    End Sub
End Class
