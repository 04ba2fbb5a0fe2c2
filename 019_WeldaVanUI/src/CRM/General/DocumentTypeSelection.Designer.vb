Namespace CRM.General
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DocumentTypeSelection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DocumentTypeSelection))
        Me.rvDocType = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.btnOK = New WeldaVan.UI.Forms.Button()
        Me.btnCancel = New WeldaVan.UI.Forms.Button()
        Me.btnRefresh = New WeldaVan.UI.Forms.Button()
        Me.cboGroups = New WeldaVan.UI.Forms.ComboBox()
        Me.lblTitle = New WeldaVan.UI.Forms.Label()
        Me.pbDocumentIcon = New WeldaVan.UI.Forms.PictureBox()
        CType(Me.pbDocumentIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rvDocType
        '
        Me.rvDocType.AllowFullRowSelect = True
        Me.rvDocType.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvDocType.CompatibilityName = Nothing
        Me.rvDocType.DrillDownEnabled = True
        Me.rvDocType.FullName = "ReportViewer"
        Me.rvDocType.Location = New System.Drawing.Point(12, 76)
        Me.rvDocType.Name = "rvDocType"
        Me.rvDocType.Size = New System.Drawing.Size(329, 364)
        Me.rvDocType.StylesEnabled = True
        Me.rvDocType.TabIndex = 0
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.CompatibilityName = Nothing
        Me.btnOK.FullName = "Button1"
        Me.btnOK.Location = New System.Drawing.Point(347, 47)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.CompatibilityName = Nothing
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FullName = "Button2"
        Me.btnCancel.Location = New System.Drawing.Point(347, 76)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnRefresh
        '
        Me.btnRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRefresh.CompatibilityName = Nothing
        Me.btnRefresh.FullName = "Button4"
        Me.btnRefresh.Location = New System.Drawing.Point(347, 417)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 4
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'cboGroups
        '
        Me.cboGroups.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboGroups.CompatibilityName = Nothing
        Me.cboGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGroups.FormattingEnabled = True
        Me.cboGroups.FullName = "ComboBox1"
        Me.cboGroups.Location = New System.Drawing.Point(12, 48)
        Me.cboGroups.Name = "cboGroups"
        Me.cboGroups.Size = New System.Drawing.Size(329, 23)
        Me.cboGroups.TabIndex = 5
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(50, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(97, 15)
        Me.lblTitle.TabIndex = 6
        Me.lblTitle.Text = "Select a template"
        '
        'pbDocumentIcon
        '
        Me.pbDocumentIcon.CompatibilityName = Nothing
        Me.pbDocumentIcon.FullName = "Document Icon"
        Me.pbDocumentIcon.Location = New System.Drawing.Point(12, 9)
        Me.pbDocumentIcon.Name = "pbDocumentIcon"
        Me.pbDocumentIcon.Size = New System.Drawing.Size(32, 32)
        Me.pbDocumentIcon.TabIndex = 7
        Me.pbDocumentIcon.TabStop = False
        '
        'DocumentTypeSelection
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(434, 449)
        Me.Controls.Add(Me.pbDocumentIcon)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.cboGroups)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rvDocType)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DocumentTypeSelection"
        Me.Text = "Document Type"
        CType(Me.pbDocumentIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rvDocType As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents btnOK As WeldaVan.UI.Forms.Button
    Friend WithEvents btnCancel As WeldaVan.UI.Forms.Button
    Friend WithEvents btnRefresh As WeldaVan.UI.Forms.Button
    Friend WithEvents cboGroups As WeldaVan.UI.Forms.ComboBox
    Friend WithEvents lblTitle As WeldaVan.UI.Forms.Label
    Friend WithEvents pbDocumentIcon As WeldaVan.UI.Forms.PictureBox
End Class
End Namespace
