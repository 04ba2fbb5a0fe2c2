Namespace Messaging
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MergeFieldsDialog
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
        Me.components = New System.ComponentModel.Container()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.rvMergeFields = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pnlFilter = New System.Windows.Forms.Panel()
        Me.pctClear = New System.Windows.Forms.PictureBox()
        Me.pctFilter = New System.Windows.Forms.PictureBox()
        Me.txtFilter = New System.Windows.Forms.TextBox()
        Me.tmrFilter = New System.Windows.Forms.Timer(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFilter.SuspendLayout()
        CType(Me.pctClear, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(352, 420)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(228, 420)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(118, 24)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "&Insert Merge Field"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.Location = New System.Drawing.Point(50, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(377, 32)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "The following merge fields are configured for this document type."
        '
        'rvMergeFields
        '
        Me.rvMergeFields.AllowFullRowSelect = True
        Me.rvMergeFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvMergeFields.CompatibilityName = Nothing
        Me.rvMergeFields.DrillDownEnabled = False
        Me.rvMergeFields.FullName = "ReportViewer"
        Me.rvMergeFields.Location = New System.Drawing.Point(12, 75)
        Me.rvMergeFields.Name = "rvMergeFields"
        Me.rvMergeFields.Size = New System.Drawing.Size(415, 339)
        Me.rvMergeFields.StylesEnabled = True
        Me.rvMergeFields.TabIndex = 2
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Field32
        Me.PictureBox1.Location = New System.Drawing.Point(12, 9)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'pnlFilter
        '
        Me.pnlFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFilter.Controls.Add(Me.pctClear)
        Me.pnlFilter.Controls.Add(Me.pctFilter)
        Me.pnlFilter.Controls.Add(Me.txtFilter)
        Me.pnlFilter.Location = New System.Drawing.Point(12, 47)
        Me.pnlFilter.Name = "pnlFilter"
        Me.pnlFilter.Size = New System.Drawing.Size(415, 22)
        Me.pnlFilter.TabIndex = 1
        '
        'pctClear
        '
        Me.pctClear.Dock = System.Windows.Forms.DockStyle.Right
        Me.pctClear.Image = My.Resources.Clear
        Me.pctClear.Location = New System.Drawing.Point(393, 0)
        Me.pctClear.Name = "pctClear"
        Me.pctClear.Size = New System.Drawing.Size(20, 20)
        Me.pctClear.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pctClear.TabIndex = 1
        Me.pctClear.TabStop = False
        '
        'pctFilter
        '
        Me.pctFilter.Dock = System.Windows.Forms.DockStyle.Left
        Me.pctFilter.Image = My.Resources.Filter
        Me.pctFilter.Location = New System.Drawing.Point(0, 0)
        Me.pctFilter.Name = "pctFilter"
        Me.pctFilter.Size = New System.Drawing.Size(20, 20)
        Me.pctFilter.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pctFilter.TabIndex = 1
        Me.pctFilter.TabStop = False
        '
        'txtFilter
        '
        Me.txtFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilter.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFilter.Location = New System.Drawing.Point(23, 3)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.Size = New System.Drawing.Size(364, 15)
        Me.txtFilter.TabIndex = 0
        '
        'tmrFilter
        '
        Me.tmrFilter.Interval = 1000
        '
        'MergeFieldsDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(439, 455)
        Me.Controls.Add(Me.pnlFilter)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.rvMergeFields)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(410, 349)
        Me.Name = "MergeFieldsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Merge Fields"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFilter.ResumeLayout(False)
        Me.pnlFilter.PerformLayout()
        CType(Me.pctClear, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctFilter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents rvMergeFields As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pnlFilter As System.Windows.Forms.Panel
    Friend WithEvents pctFilter As System.Windows.Forms.PictureBox
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents pctClear As System.Windows.Forms.PictureBox
    Friend WithEvents tmrFilter As System.Windows.Forms.Timer
End Class
End Namespace
