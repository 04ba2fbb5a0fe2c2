<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ValidationErrorPage
    Inherits WeldaVan.UI.Forms.InteriorWizardPage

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
        Me.components = New System.ComponentModel.Container()
        Me.optSolution1 = New System.Windows.Forms.RadioButton()
        Me.lblErrorTitle = New System.Windows.Forms.Label()
        Me.lblErrorDescription = New System.Windows.Forms.Label()
        Me.lblPotentialSolutions = New System.Windows.Forms.Label()
        Me.lblSolutionDesc1 = New System.Windows.Forms.Label()
        Me.optSolution2 = New System.Windows.Forms.RadioButton()
        Me.optSolution3 = New System.Windows.Forms.RadioButton()
        Me.optSolution4 = New System.Windows.Forms.RadioButton()
        Me.optSolution5 = New System.Windows.Forms.RadioButton()
        Me.lblSolutionDesc2 = New System.Windows.Forms.Label()
        Me.lblSolutionDesc3 = New System.Windows.Forms.Label()
        Me.lblSolutionDesc4 = New System.Windows.Forms.Label()
        Me.lblSolutionDesc5 = New System.Windows.Forms.Label()
        Me.m_headerPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_headerPanel
        '
        Me.m_headerPanel.Size = New System.Drawing.Size(798, 58)
        '
        'm_subtitleLabel
        '
        Me.m_subtitleLabel.Size = New System.Drawing.Size(690, 26)
        Me.m_subtitleLabel.Text = "Please select an option below to resolve the current validation error:"
        '
        'm_titleLabel
        '
        Me.m_titleLabel.Size = New System.Drawing.Size(711, 13)
        Me.m_titleLabel.Text = "Validation Error 1 of 15"
        '
        'optSolution1
        '
        Me.optSolution1.AutoSize = True
        Me.optSolution1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSolution1.Location = New System.Drawing.Point(15, 151)
        Me.optSolution1.Name = "optSolution1"
        Me.optSolution1.Size = New System.Drawing.Size(136, 17)
        Me.optSolution1.TabIndex = 10
        Me.optSolution1.TabStop = True
        Me.optSolution1.Text = "Potential Solution 1"
        Me.optSolution1.UseVisualStyleBackColor = True
        '
        'lblErrorTitle
        '
        Me.lblErrorTitle.AutoSize = True
        Me.lblErrorTitle.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorTitle.Location = New System.Drawing.Point(12, 72)
        Me.lblErrorTitle.Name = "lblErrorTitle"
        Me.lblErrorTitle.Size = New System.Drawing.Size(67, 14)
        Me.lblErrorTitle.TabIndex = 20
        Me.lblErrorTitle.Text = "Error Title"
        '
        'lblErrorDescription
        '
        Me.lblErrorDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblErrorDescription.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblErrorDescription.Location = New System.Drawing.Point(12, 86)
        Me.lblErrorDescription.Name = "lblErrorDescription"
        Me.lblErrorDescription.Size = New System.Drawing.Size(773, 31)
        Me.lblErrorDescription.TabIndex = 21
        Me.lblErrorDescription.Text = "This is an example for the details of a problem"
        '
        'lblPotentialSolutions
        '
        Me.lblPotentialSolutions.AutoSize = True
        Me.lblPotentialSolutions.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPotentialSolutions.Location = New System.Drawing.Point(12, 123)
        Me.lblPotentialSolutions.Name = "lblPotentialSolutions"
        Me.lblPotentialSolutions.Size = New System.Drawing.Size(125, 14)
        Me.lblPotentialSolutions.TabIndex = 22
        Me.lblPotentialSolutions.Text = "Potential Solutions"
        '
        'lblSolutionDesc1
        '
        Me.lblSolutionDesc1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSolutionDesc1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSolutionDesc1.Location = New System.Drawing.Point(33, 171)
        Me.lblSolutionDesc1.Name = "lblSolutionDesc1"
        Me.lblSolutionDesc1.Size = New System.Drawing.Size(752, 41)
        Me.lblSolutionDesc1.TabIndex = 23
        Me.lblSolutionDesc1.Text = "The solution will do x y and z"
        '
        'optSolution2
        '
        Me.optSolution2.AutoSize = True
        Me.optSolution2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSolution2.Location = New System.Drawing.Point(15, 215)
        Me.optSolution2.Name = "optSolution2"
        Me.optSolution2.Size = New System.Drawing.Size(136, 17)
        Me.optSolution2.TabIndex = 24
        Me.optSolution2.TabStop = True
        Me.optSolution2.Text = "Potential Solution 2"
        Me.optSolution2.UseVisualStyleBackColor = True
        '
        'optSolution3
        '
        Me.optSolution3.AutoSize = True
        Me.optSolution3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSolution3.Location = New System.Drawing.Point(15, 279)
        Me.optSolution3.Name = "optSolution3"
        Me.optSolution3.Size = New System.Drawing.Size(136, 17)
        Me.optSolution3.TabIndex = 26
        Me.optSolution3.TabStop = True
        Me.optSolution3.Text = "Potential Solution 3"
        Me.optSolution3.UseVisualStyleBackColor = True
        '
        'optSolution4
        '
        Me.optSolution4.AutoSize = True
        Me.optSolution4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSolution4.Location = New System.Drawing.Point(15, 343)
        Me.optSolution4.Name = "optSolution4"
        Me.optSolution4.Size = New System.Drawing.Size(136, 17)
        Me.optSolution4.TabIndex = 28
        Me.optSolution4.TabStop = True
        Me.optSolution4.Text = "Potential Solution 4"
        Me.optSolution4.UseVisualStyleBackColor = True
        '
        'optSolution5
        '
        Me.optSolution5.AutoSize = True
        Me.optSolution5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optSolution5.Location = New System.Drawing.Point(15, 407)
        Me.optSolution5.Name = "optSolution5"
        Me.optSolution5.Size = New System.Drawing.Size(136, 17)
        Me.optSolution5.TabIndex = 30
        Me.optSolution5.TabStop = True
        Me.optSolution5.Text = "Potential Solution 5"
        Me.optSolution5.UseVisualStyleBackColor = True
        '
        'lblSolutionDesc2
        '
        Me.lblSolutionDesc2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSolutionDesc2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSolutionDesc2.Location = New System.Drawing.Point(33, 235)
        Me.lblSolutionDesc2.Name = "lblSolutionDesc2"
        Me.lblSolutionDesc2.Size = New System.Drawing.Size(752, 41)
        Me.lblSolutionDesc2.TabIndex = 31
        Me.lblSolutionDesc2.Text = "The solution will do x y and z"
        '
        'lblSolutionDesc3
        '
        Me.lblSolutionDesc3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSolutionDesc3.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSolutionDesc3.Location = New System.Drawing.Point(33, 299)
        Me.lblSolutionDesc3.Name = "lblSolutionDesc3"
        Me.lblSolutionDesc3.Size = New System.Drawing.Size(752, 41)
        Me.lblSolutionDesc3.TabIndex = 32
        Me.lblSolutionDesc3.Text = "The solution will do x y and z"
        '
        'lblSolutionDesc4
        '
        Me.lblSolutionDesc4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSolutionDesc4.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSolutionDesc4.Location = New System.Drawing.Point(33, 363)
        Me.lblSolutionDesc4.Name = "lblSolutionDesc4"
        Me.lblSolutionDesc4.Size = New System.Drawing.Size(752, 41)
        Me.lblSolutionDesc4.TabIndex = 33
        Me.lblSolutionDesc4.Text = "The solution will do x y and z"
        '
        'lblSolutionDesc5
        '
        Me.lblSolutionDesc5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSolutionDesc5.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSolutionDesc5.Location = New System.Drawing.Point(33, 427)
        Me.lblSolutionDesc5.Name = "lblSolutionDesc5"
        Me.lblSolutionDesc5.Size = New System.Drawing.Size(752, 41)
        Me.lblSolutionDesc5.TabIndex = 34
        Me.lblSolutionDesc5.Text = "The solution will do x y and z"
        '
        'ValidationErrorPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblSolutionDesc5)
        Me.Controls.Add(Me.lblSolutionDesc4)
        Me.Controls.Add(Me.lblSolutionDesc3)
        Me.Controls.Add(Me.lblSolutionDesc2)
        Me.Controls.Add(Me.optSolution5)
        Me.Controls.Add(Me.optSolution4)
        Me.Controls.Add(Me.optSolution3)
        Me.Controls.Add(Me.optSolution2)
        Me.Controls.Add(Me.lblSolutionDesc1)
        Me.Controls.Add(Me.lblPotentialSolutions)
        Me.Controls.Add(Me.lblErrorDescription)
        Me.Controls.Add(Me.lblErrorTitle)
        Me.Controls.Add(Me.optSolution1)
        Me.Name = "ValidationErrorPage"
        Me.Size = New System.Drawing.Size(798, 501)
        Me.Controls.SetChildIndex(Me.m_headerPanel, 0)
        Me.Controls.SetChildIndex(Me.optSolution1, 0)
        Me.Controls.SetChildIndex(Me.lblErrorTitle, 0)
        Me.Controls.SetChildIndex(Me.lblErrorDescription, 0)
        Me.Controls.SetChildIndex(Me.lblPotentialSolutions, 0)
        Me.Controls.SetChildIndex(Me.lblSolutionDesc1, 0)
        Me.Controls.SetChildIndex(Me.optSolution2, 0)
        Me.Controls.SetChildIndex(Me.optSolution3, 0)
        Me.Controls.SetChildIndex(Me.optSolution4, 0)
        Me.Controls.SetChildIndex(Me.optSolution5, 0)
        Me.Controls.SetChildIndex(Me.lblSolutionDesc2, 0)
        Me.Controls.SetChildIndex(Me.lblSolutionDesc3, 0)
        Me.Controls.SetChildIndex(Me.lblSolutionDesc4, 0)
        Me.Controls.SetChildIndex(Me.lblSolutionDesc5, 0)
        Me.m_headerPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents optSolution1 As System.Windows.Forms.RadioButton
    Friend WithEvents lblErrorTitle As System.Windows.Forms.Label
    Friend WithEvents lblErrorDescription As System.Windows.Forms.Label
    Friend WithEvents lblPotentialSolutions As System.Windows.Forms.Label
    Friend WithEvents lblSolutionDesc1 As System.Windows.Forms.Label
    Friend WithEvents optSolution2 As System.Windows.Forms.RadioButton
    Friend WithEvents optSolution3 As System.Windows.Forms.RadioButton
    Friend WithEvents optSolution4 As System.Windows.Forms.RadioButton
    Friend WithEvents optSolution5 As System.Windows.Forms.RadioButton
    Friend WithEvents lblSolutionDesc2 As System.Windows.Forms.Label
    Friend WithEvents lblSolutionDesc3 As System.Windows.Forms.Label
    Friend WithEvents lblSolutionDesc4 As System.Windows.Forms.Label
    Friend WithEvents lblSolutionDesc5 As System.Windows.Forms.Label

End Class
