Imports WeldaVan


Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated(), _
 System.Runtime.InteropServices.ComVisible(False)> _
Partial Class WizardForm
    Inherits BaseForm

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
        Me.components = New System.ComponentModel.Container
        Me.scMain = New System.Windows.Forms.SplitContainer
        Me.m_separator = New System.Windows.Forms.GroupBox
        Me.m_finishButton = New System.Windows.Forms.Button
        Me.m_backButton = New System.Windows.Forms.Button
        Me.m_nextButton = New System.Windows.Forms.Button
        Me.m_cancelButton = New System.Windows.Forms.Button
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'scMain
        '
        Me.scMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.scMain.IsSplitterFixed = True
        Me.scMain.Location = New System.Drawing.Point(0, 0)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.m_separator)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.m_finishButton)
        Me.scMain.Panel2.Controls.Add(Me.m_backButton)
        Me.scMain.Panel2.Controls.Add(Me.m_nextButton)
        Me.scMain.Panel2.Controls.Add(Me.m_cancelButton)
        Me.scMain.Panel2MinSize = 30
        Me.scMain.Size = New System.Drawing.Size(660, 540)
        Me.scMain.SplitterDistance = 508
        Me.scMain.SplitterWidth = 2
        Me.scMain.TabIndex = 12
        '
        'm_separator
        '
        Me.m_separator.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.m_separator.Location = New System.Drawing.Point(0, 506)
        Me.m_separator.Name = "m_separator"
        Me.m_separator.Size = New System.Drawing.Size(660, 2)
        Me.m_separator.TabIndex = 14
        Me.m_separator.TabStop = False
        '
        'm_finishButton
        '
        Me.m_finishButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_finishButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_finishButton.Location = New System.Drawing.Point(249, 4)
        Me.m_finishButton.Name = "m_finishButton"
        Me.m_finishButton.Size = New System.Drawing.Size(75, 23)
        Me.m_finishButton.TabIndex = 17
        Me.m_finishButton.Text = "&Finish"
        Me.m_finishButton.UseVisualStyleBackColor = True
        Me.m_finishButton.Visible = False
        '
        'm_backButton
        '
        Me.m_backButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_backButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_backButton.Location = New System.Drawing.Point(411, 4)
        Me.m_backButton.Name = "m_backButton"
        Me.m_backButton.Size = New System.Drawing.Size(75, 23)
        Me.m_backButton.TabIndex = 13
        Me.m_backButton.Text = "< &Back"
        Me.m_backButton.UseVisualStyleBackColor = True
        '
        'm_nextButton
        '
        Me.m_nextButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_nextButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_nextButton.Location = New System.Drawing.Point(492, 4)
        Me.m_nextButton.Name = "m_nextButton"
        Me.m_nextButton.Size = New System.Drawing.Size(75, 23)
        Me.m_nextButton.TabIndex = 14
        Me.m_nextButton.Text = "&Next >"
        Me.m_nextButton.UseVisualStyleBackColor = True
        '
        'm_cancelButton
        '
        Me.m_cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.m_cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_cancelButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.m_cancelButton.Location = New System.Drawing.Point(573, 4)
        Me.m_cancelButton.Name = "m_cancelButton"
        Me.m_cancelButton.Size = New System.Drawing.Size(75, 23)
        Me.m_cancelButton.TabIndex = 16
        Me.m_cancelButton.Text = "Cancel"
        Me.m_cancelButton.UseVisualStyleBackColor = True
        '
        'WizardForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ClientSize = New System.Drawing.Size(660, 540)
        Me.Controls.Add(Me.scMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WizardForm"
        Me.ShowInTaskbar = False
        Me.Text = "Wizard"
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        Me.scMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents scMain As System.Windows.Forms.SplitContainer
    Public WithEvents m_finishButton As System.Windows.Forms.Button
    Public WithEvents m_backButton As System.Windows.Forms.Button
    Public WithEvents m_nextButton As System.Windows.Forms.Button
    Public WithEvents m_cancelButton As System.Windows.Forms.Button
    Protected m_separator As System.Windows.Forms.GroupBox

End Class
End Namespace
