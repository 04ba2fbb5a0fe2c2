Namespace CrmCore.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CrmHostForm
    Inherits WeldaVan.UI.Forms.RibbonForm

    'Form overrides dispose to clean up the component list.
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

    Friend WithEvents Windows8Theme1 As Telerik.WinControls.Themes.Windows8Theme
    Friend WithEvents object_434db41b_00be_4899_b6af_c678d54e156f As Telerik.WinControls.RootRadElement
    Friend WithEvents statusStrip As Telerik.WinControls.UI.RadStatusStrip
    Friend WithEvents RadLabelElement1 As Telerik.WinControls.UI.RadLabelElement
    Friend WithEvents pnlStatusBar As System.Windows.Forms.Panel
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents pbFormIcon As System.Windows.Forms.PictureBox
    Friend WithEvents RadButtonElement1 As Telerik.WinControls.UI.RadButtonElement
    Friend WithEvents TreeViewDataBindingListBindingSource As BindingSource
    Friend WithEvents ReportsMenuRowBindingSource As BindingSource
    Friend WithEvents OfficeShape1 As Telerik.WinControls.UI.OfficeShape
    Friend WithEvents TabOffice12Shape1 As Telerik.WinControls.UI.TabOffice12Shape
    Friend WithEvents rbMain As Telerik.WinControls.UI.RadRibbonBar
    Friend WithEvents lblUserName As ImageLabel
    Friend WithEvents pbUserIcon As System.Windows.Forms.PictureBox
    Friend WithEvents DockContainer1 As DockContainer
    Friend WithEvents pnlCrmControls As System.Windows.Forms.Panel
    Friend WithEvents pnlCrmPadding As System.Windows.Forms.Panel
    Friend WithEvents pnlCrmHost As System.Windows.Forms.Panel
    Friend WithEvents CrmTabs As CrmTabControl
    Friend WithEvents RadRibbonBarBackstageView1 As Telerik.WinControls.UI.RadRibbonBarBackstageView
End Class
End Namespace
