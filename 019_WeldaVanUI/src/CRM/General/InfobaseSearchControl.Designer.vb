Namespace CRM.General
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InfobaseSearchControl
    Inherits WeldaVan.UI.CRM.Controls.ContainerWithTitleBarControl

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InfobaseSearchControl))
        Me.txtSearch = New WeldaVan.UI.Forms.TextBox()
        Me.cboType = New WeldaVan.UI.Forms.ComboBox()
        Me.pbBasicSearch = New System.Windows.Forms.PictureBox()
        Me.scResultsSplit = New System.Windows.Forms.SplitContainer()
        Me.rvResults = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.txtDetails = New WeldaVan.UI.Forms.TextBox()
        Me.pnlMain.SuspendLayout()
        CType(Me.pbBasicSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.scResultsSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scResultsSplit.Panel1.SuspendLayout()
        Me.scResultsSplit.Panel2.SuspendLayout()
        Me.scResultsSplit.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.scResultsSplit)
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.CompatibilityName = Nothing
        Me.txtSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.FullName = "TextBox1"
        Me.txtSearch.Location = New System.Drawing.Point(539, 11)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(218, 23)
        Me.txtSearch.TabIndex = 3
        '
        'cboType
        '
        Me.cboType.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboType.CompatibilityName = Nothing
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboType.FormattingEnabled = True
        Me.cboType.FullName = "ComboBox1"
        Me.cboType.Location = New System.Drawing.Point(763, 11)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(158, 23)
        Me.cboType.TabIndex = 4
        '
        'pbBasicSearch
        '
        Me.pbBasicSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbBasicSearch.Image = CType(resources.GetObject("pbBasicSearch.Image"), System.Drawing.Image)
        Me.pbBasicSearch.Location = New System.Drawing.Point(927, 9)
        Me.pbBasicSearch.Name = "pbBasicSearch"
        Me.pbBasicSearch.Size = New System.Drawing.Size(28, 28)
        Me.pbBasicSearch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbBasicSearch.TabIndex = 8
        Me.pbBasicSearch.TabStop = False
        '
        'scResultsSplit
        '
        Me.scResultsSplit.BackColor = System.Drawing.Color.LightGray
        Me.scResultsSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scResultsSplit.Location = New System.Drawing.Point(0, 0)
        Me.scResultsSplit.Name = "scResultsSplit"
        Me.scResultsSplit.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scResultsSplit.Panel1
        '
        Me.scResultsSplit.Panel1.Controls.Add(Me.rvResults)
        '
        'scResultsSplit.Panel2
        '
        Me.scResultsSplit.Panel2.Controls.Add(Me.txtDetails)
        Me.scResultsSplit.Size = New System.Drawing.Size(993, 418)
        Me.scResultsSplit.SplitterDistance = 191
        Me.scResultsSplit.TabIndex = 0
        '
        'rvResults
        '
        Me.rvResults.AllowFullRowSelect = True
        Me.rvResults.CompatibilityName = Nothing
        Me.rvResults.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rvResults.DrillDownEnabled = True
        Me.rvResults.FullName = "ReportViewer"
        Me.rvResults.Location = New System.Drawing.Point(0, 0)
        Me.rvResults.Name = "rvResults"
        Me.rvResults.Size = New System.Drawing.Size(993, 191)
        Me.rvResults.StylesEnabled = True
        Me.rvResults.TabIndex = 0
        '
        'txtDetails
        '
        Me.txtDetails.BackColor = System.Drawing.Color.White
        Me.txtDetails.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDetails.CompatibilityName = Nothing
        Me.txtDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDetails.FullName = "TextBox1"
        Me.txtDetails.Location = New System.Drawing.Point(0, 0)
        Me.txtDetails.Multiline = True
        Me.txtDetails.Name = "txtDetails"
        Me.txtDetails.ReadOnly = True
        Me.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDetails.Size = New System.Drawing.Size(993, 223)
        Me.txtDetails.TabIndex = 0
        '
        'InfobaseSearchControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pbBasicSearch)
        Me.Controls.Add(Me.cboType)
        Me.Controls.Add(Me.txtSearch)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "InfobaseSearchControl"
        Me.Controls.SetChildIndex(Me.pnlMain, 0)
        Me.Controls.SetChildIndex(Me.txtSearch, 0)
        Me.Controls.SetChildIndex(Me.cboType, 0)
        Me.Controls.SetChildIndex(Me.pbBasicSearch, 0)
        Me.pnlMain.ResumeLayout(False)
        CType(Me.pbBasicSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scResultsSplit.Panel1.ResumeLayout(False)
        Me.scResultsSplit.Panel2.ResumeLayout(False)
        Me.scResultsSplit.Panel2.PerformLayout()
        CType(Me.scResultsSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scResultsSplit.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtSearch As WeldaVan.UI.Forms.TextBox
    Friend WithEvents cboType As WeldaVan.UI.Forms.ComboBox
    Friend WithEvents pbBasicSearch As System.Windows.Forms.PictureBox
    Friend WithEvents scResultsSplit As SplitContainer
    Friend WithEvents rvResults As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents txtDetails As WeldaVan.UI.Forms.TextBox

End Class
End Namespace
