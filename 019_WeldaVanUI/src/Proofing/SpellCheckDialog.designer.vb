Namespace Proofing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SpellCheckDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SpellCheckDialog))
        Me.rtbText = New System.Windows.Forms.RichTextBox()
        Me.lstSuggestions = New System.Windows.Forms.ListBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.btnIgnoreOnce = New System.Windows.Forms.Button()
        Me.btnIgnoreAll = New System.Windows.Forms.Button()
        Me.btnAddToDictionary = New System.Windows.Forms.Button()
        Me.lblSuggestions = New System.Windows.Forms.Label()
        Me.btnChangeAll = New System.Windows.Forms.Button()
        Me.btnChange = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOptions = New System.Windows.Forms.Button()
        Me.btnUndo = New System.Windows.Forms.Button()
        Me.btnUndoEdit = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rtbText
        '
        Me.rtbText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtbText.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbText.Location = New System.Drawing.Point(12, 26)
        Me.rtbText.Name = "rtbText"
        Me.rtbText.Size = New System.Drawing.Size(328, 90)
        Me.rtbText.TabIndex = 0
        Me.rtbText.Text = ""
        '
        'lstSuggestions
        '
        Me.lstSuggestions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSuggestions.FormattingEnabled = True
        Me.lstSuggestions.Location = New System.Drawing.Point(12, 140)
        Me.lstSuggestions.Name = "lstSuggestions"
        Me.lstSuggestions.Size = New System.Drawing.Size(328, 95)
        Me.lstSuggestions.TabIndex = 1
        Me.lstSuggestions.Tag = "(No Spelling Suggestions)"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(12, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(97, 13)
        Me.label1.TabIndex = 2
        Me.label1.Text = "Not in Dictionary:"
        '
        'btnIgnoreOnce
        '
        Me.btnIgnoreOnce.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnIgnoreOnce.Location = New System.Drawing.Point(346, 24)
        Me.btnIgnoreOnce.Name = "btnIgnoreOnce"
        Me.btnIgnoreOnce.Size = New System.Drawing.Size(107, 23)
        Me.btnIgnoreOnce.TabIndex = 3
        Me.btnIgnoreOnce.Text = "&Ignore Once"
        Me.btnIgnoreOnce.UseVisualStyleBackColor = True
        '
        'btnIgnoreAll
        '
        Me.btnIgnoreAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnIgnoreAll.Location = New System.Drawing.Point(346, 53)
        Me.btnIgnoreAll.Name = "btnIgnoreAll"
        Me.btnIgnoreAll.Size = New System.Drawing.Size(107, 23)
        Me.btnIgnoreAll.TabIndex = 4
        Me.btnIgnoreAll.Text = "I&gnore All"
        Me.btnIgnoreAll.UseVisualStyleBackColor = True
        '
        'btnAddToDictionary
        '
        Me.btnAddToDictionary.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddToDictionary.Enabled = False
        Me.btnAddToDictionary.Location = New System.Drawing.Point(346, 82)
        Me.btnAddToDictionary.Name = "btnAddToDictionary"
        Me.btnAddToDictionary.Size = New System.Drawing.Size(107, 23)
        Me.btnAddToDictionary.TabIndex = 5
        Me.btnAddToDictionary.Text = "&Add to Dictionary"
        Me.btnAddToDictionary.UseVisualStyleBackColor = True
        '
        'lblSuggestions
        '
        Me.lblSuggestions.AutoSize = True
        Me.lblSuggestions.Location = New System.Drawing.Point(12, 122)
        Me.lblSuggestions.Name = "lblSuggestions"
        Me.lblSuggestions.Size = New System.Drawing.Size(74, 13)
        Me.lblSuggestions.TabIndex = 6
        Me.lblSuggestions.Text = "Suggestions:"
        '
        'btnChangeAll
        '
        Me.btnChangeAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChangeAll.Location = New System.Drawing.Point(346, 169)
        Me.btnChangeAll.Name = "btnChangeAll"
        Me.btnChangeAll.Size = New System.Drawing.Size(107, 23)
        Me.btnChangeAll.TabIndex = 8
        Me.btnChangeAll.Text = "Change All"
        Me.btnChangeAll.UseVisualStyleBackColor = True
        '
        'btnChange
        '
        Me.btnChange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnChange.Location = New System.Drawing.Point(346, 140)
        Me.btnChange.Name = "btnChange"
        Me.btnChange.Size = New System.Drawing.Size(107, 23)
        Me.btnChange.TabIndex = 7
        Me.btnChange.Text = "Change"
        Me.btnChange.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.Location = New System.Drawing.Point(346, 257)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(107, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOptions
        '
        Me.btnOptions.Enabled = False
        Me.btnOptions.Location = New System.Drawing.Point(12, 257)
        Me.btnOptions.Name = "btnOptions"
        Me.btnOptions.Size = New System.Drawing.Size(73, 23)
        Me.btnOptions.TabIndex = 10
        Me.btnOptions.Text = "&Options"
        Me.btnOptions.UseVisualStyleBackColor = True
        '
        'btnUndo
        '
        Me.btnUndo.Enabled = False
        Me.btnUndo.Location = New System.Drawing.Point(91, 257)
        Me.btnUndo.Name = "btnUndo"
        Me.btnUndo.Size = New System.Drawing.Size(73, 23)
        Me.btnUndo.TabIndex = 11
        Me.btnUndo.Text = "Undo"
        Me.btnUndo.UseVisualStyleBackColor = True
        Me.btnUndo.Visible = False
        '
        'btnUndoEdit
        '
        Me.btnUndoEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUndoEdit.Location = New System.Drawing.Point(346, 24)
        Me.btnUndoEdit.Name = "btnUndoEdit"
        Me.btnUndoEdit.Size = New System.Drawing.Size(107, 23)
        Me.btnUndoEdit.TabIndex = 12
        Me.btnUndoEdit.Text = "Undo Edit"
        Me.btnUndoEdit.UseVisualStyleBackColor = True
        Me.btnUndoEdit.Visible = False
        '
        'SpellCheckDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(465, 292)
        Me.Controls.Add(Me.btnUndoEdit)
        Me.Controls.Add(Me.btnUndo)
        Me.Controls.Add(Me.btnOptions)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnChangeAll)
        Me.Controls.Add(Me.btnChange)
        Me.Controls.Add(Me.btnAddToDictionary)
        Me.Controls.Add(Me.btnIgnoreAll)
        Me.Controls.Add(Me.btnIgnoreOnce)
        Me.Controls.Add(Me.lstSuggestions)
        Me.Controls.Add(Me.rtbText)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.lblSuggestions)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SpellCheckDialog"
        Me.ShowIcon = False
        Me.Text = "Spell Check"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents rtbText As System.Windows.Forms.RichTextBox
    Private WithEvents lstSuggestions As System.Windows.Forms.ListBox
    Private label1 As System.Windows.Forms.Label
    Private WithEvents btnIgnoreOnce As System.Windows.Forms.Button
    Private WithEvents btnIgnoreAll As System.Windows.Forms.Button
    Private WithEvents btnAddToDictionary As System.Windows.Forms.Button
    Private WithEvents lblSuggestions As System.Windows.Forms.Label
    Private WithEvents btnChangeAll As System.Windows.Forms.Button
    Private WithEvents btnChange As System.Windows.Forms.Button
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOptions As System.Windows.Forms.Button
    Private WithEvents btnUndo As System.Windows.Forms.Button
    Private WithEvents btnUndoEdit As System.Windows.Forms.Button
End Class
End Namespace
