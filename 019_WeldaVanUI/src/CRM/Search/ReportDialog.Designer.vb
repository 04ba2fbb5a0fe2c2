Namespace CRM.Search
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportDialog
    Inherits WeldaVan.UI.Forms.BaseForm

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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportDialog))
        Me.flpButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.pnlActions = New System.Windows.Forms.Panel()
        Me.flpSelectButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.cbSelectAll = New System.Windows.Forms.Button()
        Me.cbSelectNone = New System.Windows.Forms.Button()
        Me.MainSearchControl = New WeldaVan.UI.CRM.Search.Controls.SearchControl()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.tabMain = New WeldaVan.UI.CRM.Detail.DetailTabControl()
        Me.flpButtons.SuspendLayout()
        Me.pnlActions.SuspendLayout()
        Me.flpSelectButtons.SuspendLayout()
        Me.pnlMain.SuspendLayout()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'flpButtons
        '
        Me.flpButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flpButtons.Controls.Add(Me.btnCancel)
        Me.flpButtons.Controls.Add(Me.btnOK)
        Me.flpButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.flpButtons.Location = New System.Drawing.Point(195, 6)
        Me.flpButtons.Name = "flpButtons"
        Me.flpButtons.Size = New System.Drawing.Size(585, 28)
        Me.flpButtons.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(507, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(426, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'pnlActions
        '
        Me.pnlActions.Controls.Add(Me.flpSelectButtons)
        Me.pnlActions.Controls.Add(Me.flpButtons)
        Me.pnlActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlActions.Location = New System.Drawing.Point(0, 521)
        Me.pnlActions.Name = "pnlActions"
        Me.pnlActions.Size = New System.Drawing.Size(783, 43)
        Me.pnlActions.TabIndex = 1
        '
        'flpSelectButtons
        '
        Me.flpSelectButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.flpSelectButtons.Controls.Add(Me.cbSelectAll)
        Me.flpSelectButtons.Controls.Add(Me.cbSelectNone)
        Me.flpSelectButtons.Location = New System.Drawing.Point(12, 6)
        Me.flpSelectButtons.Name = "flpSelectButtons"
        Me.flpSelectButtons.Padding = New System.Windows.Forms.Padding(3, 3, 0, 0)
        Me.flpSelectButtons.Size = New System.Drawing.Size(177, 28)
        Me.flpSelectButtons.TabIndex = 2
        Me.flpSelectButtons.Visible = False
        '
        'cbSelectAll
        '
        Me.cbSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSelectAll.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSelectAll.Location = New System.Drawing.Point(6, 3)
        Me.cbSelectAll.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.cbSelectAll.Name = "cbSelectAll"
        Me.cbSelectAll.Size = New System.Drawing.Size(75, 23)
        Me.cbSelectAll.TabIndex = 1
        Me.cbSelectAll.Text = "Select All"
        Me.cbSelectAll.UseVisualStyleBackColor = True
        '
        'cbSelectNone
        '
        Me.cbSelectNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbSelectNone.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSelectNone.Location = New System.Drawing.Point(87, 3)
        Me.cbSelectNone.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.cbSelectNone.Name = "cbSelectNone"
        Me.cbSelectNone.Size = New System.Drawing.Size(87, 23)
        Me.cbSelectNone.TabIndex = 0
        Me.cbSelectNone.Text = "Select None"
        Me.cbSelectNone.UseVisualStyleBackColor = True
        '
        'MainSearchControl
        '
        Me.MainSearchControl.BackColor = System.Drawing.Color.White
        Me.MainSearchControl.CompatibilityName = Nothing
        Me.MainSearchControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainSearchControl.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MainSearchControl.FullName = "SearchControl"
        Me.MainSearchControl.IsBaseControl = True
        Me.MainSearchControl.Location = New System.Drawing.Point(0, 0)
        Me.MainSearchControl.MultiSelect = False
        Me.MainSearchControl.Name = "MainSearchControl"
        Me.MainSearchControl.Size = New System.Drawing.Size(783, 374)
        Me.MainSearchControl.TabIndex = 0
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.scMain)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(783, 521)
        Me.pnlMain.TabIndex = 0
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.MainSearchControl)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.tabMain)
        Me.scMain.Size = New System.Drawing.Size(783, 521)
        Me.scMain.SplitterDistance = 374
        Me.scMain.TabIndex = 1
        '
        'tabMain
        '
        Me.tabMain.CompatibilityName = Nothing
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Enabled = False
        Me.tabMain.FullName = "DetailTabControl1"
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(783, 143)
        Me.tabMain.TabIndex = 0
        '
        'ReportDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(783, 564)
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlActions)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "ReportDialog"
        Me.Text = "SearchForm"
        Me.flpButtons.ResumeLayout(False)
        Me.pnlActions.ResumeLayout(False)
        Me.flpSelectButtons.ResumeLayout(False)
        Me.pnlMain.ResumeLayout(False)
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlActions As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents flpButtons As FlowLayoutPanel
    Friend WithEvents MainSearchControl As Controls.SearchControl
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents tabMain As Detail.DetailTabControl
    Public WithEvents flpSelectButtons As FlowLayoutPanel
    Public WithEvents cbSelectAll As Button
    Public WithEvents cbSelectNone As Button
End Class
End Namespace
