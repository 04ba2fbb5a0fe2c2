<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveConfirm
    Inherits System.Windows.Forms.Form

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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkPrompt = New System.Windows.Forms.CheckBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.chkOpenDoc = New System.Windows.Forms.CheckBox()
        Me.chkOpenParent = New System.Windows.Forms.CheckBox()
        Me.chkShowPS = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(95, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(396, 24)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "The selected message has been saved successfully into CRM."
        '
        'chkPrompt
        '
        Me.chkPrompt.AutoSize = True
        Me.chkPrompt.Location = New System.Drawing.Point(99, 125)
        Me.chkPrompt.Name = "chkPrompt"
        Me.chkPrompt.Size = New System.Drawing.Size(280, 17)
        Me.chkPrompt.TabIndex = 2
        Me.chkPrompt.Text = "Always do this action and don't prompt me again"
        Me.chkPrompt.UseVisualStyleBackColor = True
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(208, 154)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(86, 27)
        Me.OK_Button.TabIndex = 3
        Me.OK_Button.Text = "OK"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.Save_Large
        Me.PictureBox1.Location = New System.Drawing.Point(14, 14)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(75, 74)
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'chkOpenDoc
        '
        Me.chkOpenDoc.AutoSize = True
        Me.chkOpenDoc.Location = New System.Drawing.Point(148, 43)
        Me.chkOpenDoc.Name = "chkOpenDoc"
        Me.chkOpenDoc.Size = New System.Drawing.Size(235, 17)
        Me.chkOpenDoc.TabIndex = 5
        Me.chkOpenDoc.Text = "Open the newly saved document in CRM"
        Me.chkOpenDoc.UseVisualStyleBackColor = True
        '
        'chkOpenParent
        '
        Me.chkOpenParent.AutoSize = True
        Me.chkOpenParent.Location = New System.Drawing.Point(148, 69)
        Me.chkOpenParent.Name = "chkOpenParent"
        Me.chkOpenParent.Size = New System.Drawing.Size(233, 17)
        Me.chkOpenParent.TabIndex = 6
        Me.chkOpenParent.Text = "Open the selected parent record in CRM"
        Me.chkOpenParent.UseVisualStyleBackColor = True
        '
        'chkShowPS
        '
        Me.chkShowPS.AutoSize = True
        Me.chkShowPS.Location = New System.Drawing.Point(148, 96)
        Me.chkShowPS.Name = "chkShowPS"
        Me.chkShowPS.Size = New System.Drawing.Size(241, 17)
        Me.chkShowPS.TabIndex = 7
        Me.chkShowPS.Text = "Show the Prospect 365 CRM window now"
        Me.chkShowPS.UseVisualStyleBackColor = True
        '
        'SaveConfirm
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(505, 194)
        Me.Controls.Add(Me.chkShowPS)
        Me.Controls.Add(Me.chkOpenParent)
        Me.Controls.Add(Me.chkOpenDoc)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.chkPrompt)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SaveConfirm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Save Successful"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkPrompt As System.Windows.Forms.CheckBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkOpenDoc As System.Windows.Forms.CheckBox
    Friend WithEvents chkOpenParent As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowPS As System.Windows.Forms.CheckBox
End Class
