Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CrmTabControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pvMain As Telerik.WinControls.UI.RadPageView
    Friend WithEvents Office2013LightTheme1 As Telerik.WinControls.Themes.Office2013LightTheme
    Friend WithEvents ctxMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxCloseTab As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxCloseOtherTabs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxCloseAllTabs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxDuplicateTab As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents object_24a65d60_24bd_47cf_a4a0_d84a79a894d8 As Telerik.WinControls.RootRadElement
End Class
End Namespace
