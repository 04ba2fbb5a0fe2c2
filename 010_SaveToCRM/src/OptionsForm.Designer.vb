<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsForm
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkOverrideMark = New System.Windows.Forms.CheckBox()
        Me.chkMarkSavedMessages = New System.Windows.Forms.CheckBox()
        Me.chkShowSaveConfirm = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rdoAlwaysPop = New System.Windows.Forms.RadioButton()
        Me.rdoNeverPop = New System.Windows.Forms.RadioButton()
        Me.rdoPopOnRemoved = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtAttachSize = New System.Windows.Forms.TextBox()
        Me.chkAutoRemove = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.chkDefaultDesc = New System.Windows.Forms.CheckBox()
        Me.chkShowCRM = New System.Windows.Forms.CheckBox()
        Me.chkOpenParent = New System.Windows.Forms.CheckBox()
        Me.chkOpenByDefault = New System.Windows.Forms.CheckBox()
        Me.chkTryToSend = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.txtExcludeDomain = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.chkBlankAddrPrompt = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox5.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(436, 355)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(181, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(84, 30)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(93, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(85, 30)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkOverrideMark)
        Me.GroupBox1.Controls.Add(Me.chkMarkSavedMessages)
        Me.GroupBox1.Location = New System.Drawing.Point(85, 177)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(285, 68)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Message Marking"
        '
        'chkOverrideMark
        '
        Me.chkOverrideMark.AutoSize = True
        Me.chkOverrideMark.Location = New System.Drawing.Point(6, 42)
        Me.chkOverrideMark.Name = "chkOverrideMark"
        Me.chkOverrideMark.Size = New System.Drawing.Size(169, 17)
        Me.chkOverrideMark.TabIndex = 5
        Me.chkOverrideMark.Text = "Old Style Mark (Follow-up flag)"
        Me.chkOverrideMark.UseVisualStyleBackColor = True
        '
        'chkMarkSavedMessages
        '
        Me.chkMarkSavedMessages.AutoSize = True
        Me.chkMarkSavedMessages.Location = New System.Drawing.Point(6, 19)
        Me.chkMarkSavedMessages.Name = "chkMarkSavedMessages"
        Me.chkMarkSavedMessages.Size = New System.Drawing.Size(135, 17)
        Me.chkMarkSavedMessages.TabIndex = 4
        Me.chkMarkSavedMessages.Text = "Mark Saved Messages"
        Me.chkMarkSavedMessages.UseVisualStyleBackColor = True
        '
        'chkShowSaveConfirm
        '
        Me.chkShowSaveConfirm.AutoSize = True
        Me.chkShowSaveConfirm.Location = New System.Drawing.Point(6, 114)
        Me.chkShowSaveConfirm.Name = "chkShowSaveConfirm"
        Me.chkShowSaveConfirm.Size = New System.Drawing.Size(178, 17)
        Me.chkShowSaveConfirm.TabIndex = 2
        Me.chkShowSaveConfirm.Text = "Show Save Confirmation Prompt"
        Me.chkShowSaveConfirm.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rdoAlwaysPop)
        Me.GroupBox3.Controls.Add(Me.rdoNeverPop)
        Me.GroupBox3.Controls.Add(Me.rdoPopOnRemoved)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.txtAttachSize)
        Me.GroupBox3.Controls.Add(Me.chkAutoRemove)
        Me.GroupBox3.Location = New System.Drawing.Point(376, 15)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(241, 157)
        Me.GroupBox3.TabIndex = 7
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Attachments"
        '
        'rdoAlwaysPop
        '
        Me.rdoAlwaysPop.AutoSize = True
        Me.rdoAlwaysPop.Location = New System.Drawing.Point(6, 65)
        Me.rdoAlwaysPop.Name = "rdoAlwaysPop"
        Me.rdoAlwaysPop.Size = New System.Drawing.Size(154, 17)
        Me.rdoAlwaysPop.TabIndex = 17
        Me.rdoAlwaysPop.Text = "Always Popup Attachments"
        Me.rdoAlwaysPop.UseVisualStyleBackColor = True
        '
        'rdoNeverPop
        '
        Me.rdoNeverPop.AutoSize = True
        Me.rdoNeverPop.Location = New System.Drawing.Point(6, 19)
        Me.rdoNeverPop.Name = "rdoNeverPop"
        Me.rdoNeverPop.Size = New System.Drawing.Size(150, 17)
        Me.rdoNeverPop.TabIndex = 15
        Me.rdoNeverPop.Text = "Never Popup Attachments"
        Me.rdoNeverPop.UseVisualStyleBackColor = True
        '
        'rdoPopOnRemoved
        '
        Me.rdoPopOnRemoved.AutoSize = True
        Me.rdoPopOnRemoved.Checked = True
        Me.rdoPopOnRemoved.Location = New System.Drawing.Point(6, 42)
        Me.rdoPopOnRemoved.Name = "rdoPopOnRemoved"
        Me.rdoPopOnRemoved.Size = New System.Drawing.Size(152, 17)
        Me.rdoPopOnRemoved.TabIndex = 16
        Me.rdoPopOnRemoved.TabStop = True
        Me.rdoPopOnRemoved.Text = "Only When Auto Removed"
        Me.rdoPopOnRemoved.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(170, 114)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "KB"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 114)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Attachment Size"
        '
        'txtAttachSize
        '
        Me.txtAttachSize.Location = New System.Drawing.Point(129, 111)
        Me.txtAttachSize.Name = "txtAttachSize"
        Me.txtAttachSize.Size = New System.Drawing.Size(35, 20)
        Me.txtAttachSize.TabIndex = 8
        '
        'chkAutoRemove
        '
        Me.chkAutoRemove.AutoSize = True
        Me.chkAutoRemove.Location = New System.Drawing.Point(6, 89)
        Me.chkAutoRemove.Name = "chkAutoRemove"
        Me.chkAutoRemove.Size = New System.Drawing.Size(183, 17)
        Me.chkAutoRemove.TabIndex = 8
        Me.chkAutoRemove.Text = "Auto Remove Large Attachments"
        Me.chkAutoRemove.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkDefaultDesc)
        Me.GroupBox4.Controls.Add(Me.chkShowCRM)
        Me.GroupBox4.Controls.Add(Me.chkOpenParent)
        Me.GroupBox4.Controls.Add(Me.chkOpenByDefault)
        Me.GroupBox4.Controls.Add(Me.chkShowSaveConfirm)
        Me.GroupBox4.Controls.Add(Me.chkTryToSend)
        Me.GroupBox4.Location = New System.Drawing.Point(85, 12)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(285, 162)
        Me.GroupBox4.TabIndex = 8
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Default Post-Save Actions"
        '
        'chkDefaultDesc
        '
        Me.chkDefaultDesc.AutoSize = True
        Me.chkDefaultDesc.Location = New System.Drawing.Point(6, 136)
        Me.chkDefaultDesc.Name = "chkDefaultDesc"
        Me.chkDefaultDesc.Size = New System.Drawing.Size(161, 17)
        Me.chkDefaultDesc.TabIndex = 5
        Me.chkDefaultDesc.Text = "Prompt If Default Description"
        Me.chkDefaultDesc.UseVisualStyleBackColor = True
        '
        'chkShowCRM
        '
        Me.chkShowCRM.AutoSize = True
        Me.chkShowCRM.Location = New System.Drawing.Point(6, 91)
        Me.chkShowCRM.Name = "chkShowCRM"
        Me.chkShowCRM.Size = New System.Drawing.Size(122, 17)
        Me.chkShowCRM.TabIndex = 4
        Me.chkShowCRM.Text = "Show CRM Window"
        Me.chkShowCRM.UseVisualStyleBackColor = True
        '
        'chkOpenParent
        '
        Me.chkOpenParent.AutoSize = True
        Me.chkOpenParent.Location = New System.Drawing.Point(6, 44)
        Me.chkOpenParent.Name = "chkOpenParent"
        Me.chkOpenParent.Size = New System.Drawing.Size(163, 17)
        Me.chkOpenParent.TabIndex = 3
        Me.chkOpenParent.Text = "Open Parent Record In CRM"
        Me.chkOpenParent.UseVisualStyleBackColor = True
        '
        'chkOpenByDefault
        '
        Me.chkOpenByDefault.AutoSize = True
        Me.chkOpenByDefault.Location = New System.Drawing.Point(6, 67)
        Me.chkOpenByDefault.Name = "chkOpenByDefault"
        Me.chkOpenByDefault.Size = New System.Drawing.Size(165, 17)
        Me.chkOpenByDefault.TabIndex = 1
        Me.chkOpenByDefault.Text = "Open The Document In CRM"
        Me.chkOpenByDefault.UseVisualStyleBackColor = True
        '
        'chkTryToSend
        '
        Me.chkTryToSend.AutoSize = True
        Me.chkTryToSend.Location = New System.Drawing.Point(6, 21)
        Me.chkTryToSend.Name = "chkTryToSend"
        Me.chkTryToSend.Size = New System.Drawing.Size(176, 17)
        Me.chkTryToSend.TabIndex = 0
        Me.chkTryToSend.Text = "Attempt To Send Unsent Emails"
        Me.chkTryToSend.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtExcludeDomain)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Location = New System.Drawing.Point(85, 249)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(532, 97)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Suggestion Tuning"
        '
        'txtExcludeDomain
        '
        Me.txtExcludeDomain.Location = New System.Drawing.Point(123, 64)
        Me.txtExcludeDomain.Name = "txtExcludeDomain"
        Me.txtExcludeDomain.Size = New System.Drawing.Size(321, 20)
        Me.txtExcludeDomain.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Exclude Domain:"
        '
        'Label4
        '
        Me.Label4.AutoEllipsis = True
        Me.Label4.Location = New System.Drawing.Point(5, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(521, 40)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "When suggesting records, addresses from a certain domain can be excluded to avoid" & _
            " basing suggestions on internal addresses."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.SaveToCRM.My.Resources.Resources.Settings
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(64, 64)
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chkBlankAddrPrompt)
        Me.GroupBox5.Location = New System.Drawing.Point(376, 178)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(241, 66)
        Me.GroupBox5.TabIndex = 11
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Contact Updates"
        '
        'chkBlankAddrPrompt
        '
        Me.chkBlankAddrPrompt.AutoSize = True
        Me.chkBlankAddrPrompt.Location = New System.Drawing.Point(6, 19)
        Me.chkBlankAddrPrompt.Name = "chkBlankAddrPrompt"
        Me.chkBlankAddrPrompt.Size = New System.Drawing.Size(171, 17)
        Me.chkBlankAddrPrompt.TabIndex = 4
        Me.chkBlankAddrPrompt.Text = "Prompt To Update Blank Email"
        Me.chkBlankAddrPrompt.UseVisualStyleBackColor = True
        '
        'OptionsForm
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(629, 403)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionsForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Options"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkOverrideMark As System.Windows.Forms.CheckBox
    Friend WithEvents chkMarkSavedMessages As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowSaveConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtAttachSize As System.Windows.Forms.TextBox
    Friend WithEvents chkAutoRemove As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkOpenByDefault As System.Windows.Forms.CheckBox
    Friend WithEvents chkTryToSend As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents chkOpenParent As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowCRM As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtExcludeDomain As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents rdoAlwaysPop As System.Windows.Forms.RadioButton
    Friend WithEvents rdoNeverPop As System.Windows.Forms.RadioButton
    Friend WithEvents rdoPopOnRemoved As System.Windows.Forms.RadioButton
    Friend WithEvents chkDefaultDesc As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents chkBlankAddrPrompt As System.Windows.Forms.CheckBox

End Class
