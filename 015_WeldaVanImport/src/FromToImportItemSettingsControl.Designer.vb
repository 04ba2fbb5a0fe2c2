<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FromToImportItemSettingsControl
    Inherits WeldaVan.Import.ImportItemSettingsControl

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
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.cmbUseRange = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'txtTo
        '
        Me.txtTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTo.Location = New System.Drawing.Point(633, 3)
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Size = New System.Drawing.Size(145, 20)
        Me.txtTo.TabIndex = 12
        Me.txtTo.Text = "ZZZZZZZZ"
        '
        'txtFrom
        '
        Me.txtFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFrom.Location = New System.Drawing.Point(453, 3)
        Me.txtFrom.Name = "txtFrom"
        Me.txtFrom.Size = New System.Drawing.Size(145, 20)
        Me.txtFrom.TabIndex = 11
        Me.txtFrom.Text = "00000000"
        '
        'lblFrom
        '
        Me.lblFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFrom.AutoSize = True
        Me.lblFrom.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFrom.Location = New System.Drawing.Point(412, 6)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(35, 13)
        Me.lblFrom.TabIndex = 10
        Me.lblFrom.Text = "From:"
        '
        'lblTo
        '
        Me.lblTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTo.AutoSize = True
        Me.lblTo.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTo.Location = New System.Drawing.Point(604, 6)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(23, 13)
        Me.lblTo.TabIndex = 9
        Me.lblTo.Text = "To:"
        '
        'cmbUseRange
        '
        Me.cmbUseRange.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbUseRange.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbUseRange.FormattingEnabled = True
        Me.cmbUseRange.Items.AddRange(New Object() {"All Data", "Use Range", "Auto Range"})
        Me.cmbUseRange.Location = New System.Drawing.Point(285, 3)
        Me.cmbUseRange.Name = "cmbUseRange"
        Me.cmbUseRange.Size = New System.Drawing.Size(121, 21)
        Me.cmbUseRange.TabIndex = 13
        '
        'FromToImportItemSettingsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmbUseRange)
        Me.Controls.Add(Me.txtTo)
        Me.Controls.Add(Me.txtFrom)
        Me.Controls.Add(Me.lblFrom)
        Me.Controls.Add(Me.lblTo)
        Me.Name = "FromToImportItemSettingsControl"
        Me.Size = New System.Drawing.Size(781, 25)
        Me.Controls.SetChildIndex(Me.cbAdvancedSettings, 0)
        Me.Controls.SetChildIndex(Me.lblTo, 0)
        Me.Controls.SetChildIndex(Me.lblFrom, 0)
        Me.Controls.SetChildIndex(Me.txtFrom, 0)
        Me.Controls.SetChildIndex(Me.txtTo, 0)
        Me.Controls.SetChildIndex(Me.cmbUseRange, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Public WithEvents txtTo As System.Windows.Forms.TextBox

    Public WithEvents txtFrom As System.Windows.Forms.TextBox

    Public WithEvents lblFrom As System.Windows.Forms.Label

    Public WithEvents lblTo As System.Windows.Forms.Label

    Public WithEvents cmbUseRange As System.Windows.Forms.ComboBox
End Class
