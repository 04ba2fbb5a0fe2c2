<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PricelistCustomerImportItemSettingsControl
    Inherits Import.FromToImportItemSettingsControl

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
        Me.chkQtyBreaks = New System.Windows.Forms.CheckBox
        Me.chkEffectiveDates = New System.Windows.Forms.CheckBox
        Me.chkSpecialPrices = New System.Windows.Forms.CheckBox
        Me.chkMarkup = New System.Windows.Forms.CheckBox
        Me.chkMargin = New System.Windows.Forms.CheckBox
        Me.chkBandPrices = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'chkQtyBreaks
        '
        Me.chkQtyBreaks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkQtyBreaks.AutoSize = True
        Me.chkQtyBreaks.Location = New System.Drawing.Point(668, 29)
        Me.chkQtyBreaks.Name = "chkQtyBreaks"
        Me.chkQtyBreaks.Size = New System.Drawing.Size(110, 17)
        Me.chkQtyBreaks.TabIndex = 14
        Me.chkQtyBreaks.Text = "Import Qty Breaks"
        Me.chkQtyBreaks.UseVisualStyleBackColor = True
        '
        'chkEffectiveDates
        '
        Me.chkEffectiveDates.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEffectiveDates.AutoSize = True
        Me.chkEffectiveDates.Location = New System.Drawing.Point(93, 29)
        Me.chkEffectiveDates.Name = "chkEffectiveDates"
        Me.chkEffectiveDates.Size = New System.Drawing.Size(121, 17)
        Me.chkEffectiveDates.TabIndex = 15
        Me.chkEffectiveDates.Text = "Use Effective Dates"
        Me.chkEffectiveDates.UseVisualStyleBackColor = True
        '
        'chkSpecialPrices
        '
        Me.chkSpecialPrices.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSpecialPrices.AutoSize = True
        Me.chkSpecialPrices.Enabled = False
        Me.chkSpecialPrices.Location = New System.Drawing.Point(220, 29)
        Me.chkSpecialPrices.Name = "chkSpecialPrices"
        Me.chkSpecialPrices.Size = New System.Drawing.Size(125, 17)
        Me.chkSpecialPrices.TabIndex = 16
        Me.chkSpecialPrices.Text = "Import Special Prices"
        Me.chkSpecialPrices.UseVisualStyleBackColor = True
        '
        'chkMarkup
        '
        Me.chkMarkup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMarkup.AutoSize = True
        Me.chkMarkup.Enabled = False
        Me.chkMarkup.Location = New System.Drawing.Point(568, 29)
        Me.chkMarkup.Name = "chkMarkup"
        Me.chkMarkup.Size = New System.Drawing.Size(94, 17)
        Me.chkMarkup.TabIndex = 17
        Me.chkMarkup.Text = "Import Markup"
        Me.chkMarkup.UseVisualStyleBackColor = True
        '
        'chkMargin
        '
        Me.chkMargin.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMargin.AutoSize = True
        Me.chkMargin.Enabled = False
        Me.chkMargin.Location = New System.Drawing.Point(472, 29)
        Me.chkMargin.Name = "chkMargin"
        Me.chkMargin.Size = New System.Drawing.Size(90, 17)
        Me.chkMargin.TabIndex = 18
        Me.chkMargin.Text = "Import Margin"
        Me.chkMargin.UseVisualStyleBackColor = True
        '
        'chkBandPrices
        '
        Me.chkBandPrices.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkBandPrices.AutoSize = True
        Me.chkBandPrices.Enabled = False
        Me.chkBandPrices.Location = New System.Drawing.Point(351, 29)
        Me.chkBandPrices.Name = "chkBandPrices"
        Me.chkBandPrices.Size = New System.Drawing.Size(115, 17)
        Me.chkBandPrices.TabIndex = 19
        Me.chkBandPrices.Text = "Import Band Prices"
        Me.chkBandPrices.UseVisualStyleBackColor = True
        '
        'PricelistCustomerImportItemSettingsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkBandPrices)
        Me.Controls.Add(Me.chkMargin)
        Me.Controls.Add(Me.chkMarkup)
        Me.Controls.Add(Me.chkSpecialPrices)
        Me.Controls.Add(Me.chkEffectiveDates)
        Me.Controls.Add(Me.chkQtyBreaks)
        Me.Name = "PricelistCustomerImportItemSettingsControl"
        Me.Size = New System.Drawing.Size(781, 49)
        Me.Controls.SetChildIndex(Me.chkQtyBreaks, 0)
        Me.Controls.SetChildIndex(Me.cbAdvancedSettings, 0)
        Me.Controls.SetChildIndex(Me.chkEffectiveDates, 0)
        Me.Controls.SetChildIndex(Me.chkSpecialPrices, 0)
        Me.Controls.SetChildIndex(Me.chkMarkup, 0)
        Me.Controls.SetChildIndex(Me.chkMargin, 0)
        Me.Controls.SetChildIndex(Me.chkBandPrices, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkQtyBreaks As System.Windows.Forms.CheckBox
    Friend WithEvents chkEffectiveDates As System.Windows.Forms.CheckBox
    Friend WithEvents chkSpecialPrices As System.Windows.Forms.CheckBox
    Friend WithEvents chkMarkup As System.Windows.Forms.CheckBox
    Friend WithEvents chkMargin As System.Windows.Forms.CheckBox
    Friend WithEvents chkBandPrices As System.Windows.Forms.CheckBox

End Class
