Namespace DataWindow
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChooseMoveColumns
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ChooseMoveColumns))
        Me.lstAvailableItems = New System.Windows.Forms.ListBox()
        Me.lstVisibleItems = New System.Windows.Forms.ListBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.cbCancel = New System.Windows.Forms.Button()
        Me.cbOK = New System.Windows.Forms.Button()
        Me.cbRestoreOriginal = New System.Windows.Forms.Button()
        Me.lblAvailableColumns = New System.Windows.Forms.Label()
        Me.lblDisplayedColumns = New System.Windows.Forms.Label()
        Me.chkAlwaysPopup = New System.Windows.Forms.CheckBox()
        Me.btnAllright = New System.Windows.Forms.Button()
        Me.btnRight = New System.Windows.Forms.Button()
        Me.btnLeft = New System.Windows.Forms.Button()
        Me.btnAllLeft = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstAvailableItems
        '
        Me.lstAvailableItems.AllowDrop = True
        Me.lstAvailableItems.FormattingEnabled = True
        Me.lstAvailableItems.Location = New System.Drawing.Point(12, 66)
        Me.lstAvailableItems.Name = "lstAvailableItems"
        Me.lstAvailableItems.Size = New System.Drawing.Size(172, 277)
        Me.lstAvailableItems.TabIndex = 0
        '
        'lstVisibleItems
        '
        Me.lstVisibleItems.AllowDrop = True
        Me.lstVisibleItems.FormattingEnabled = True
        Me.lstVisibleItems.Location = New System.Drawing.Point(234, 66)
        Me.lstVisibleItems.Name = "lstVisibleItems"
        Me.lstVisibleItems.Size = New System.Drawing.Size(172, 277)
        Me.lstVisibleItems.TabIndex = 1
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(366, 28)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "Drag columns to select the ones you want to display and to set column sequence"
        '
        'cbCancel
        '
        Me.cbCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCancel.Location = New System.Drawing.Point(331, 372)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.Size = New System.Drawing.Size(75, 29)
        Me.cbCancel.TabIndex = 3
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = True
        '
        'cbOK
        '
        Me.cbOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbOK.Location = New System.Drawing.Point(249, 372)
        Me.cbOK.Name = "cbOK"
        Me.cbOK.Size = New System.Drawing.Size(75, 29)
        Me.cbOK.TabIndex = 4
        Me.cbOK.Text = "OK"
        Me.cbOK.UseVisualStyleBackColor = True
        '
        'cbRestoreOriginal
        '
        Me.cbRestoreOriginal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRestoreOriginal.Location = New System.Drawing.Point(12, 372)
        Me.cbRestoreOriginal.Name = "cbRestoreOriginal"
        Me.cbRestoreOriginal.Size = New System.Drawing.Size(97, 29)
        Me.cbRestoreOriginal.TabIndex = 5
        Me.cbRestoreOriginal.Text = "Restore Original"
        Me.cbRestoreOriginal.UseVisualStyleBackColor = True
        '
        'lblAvailableColumns
        '
        Me.lblAvailableColumns.AutoSize = True
        Me.lblAvailableColumns.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAvailableColumns.Location = New System.Drawing.Point(12, 50)
        Me.lblAvailableColumns.Name = "lblAvailableColumns"
        Me.lblAvailableColumns.Size = New System.Drawing.Size(93, 13)
        Me.lblAvailableColumns.TabIndex = 6
        Me.lblAvailableColumns.Text = "Available Columns"
        '
        'lblDisplayedColumns
        '
        Me.lblDisplayedColumns.AutoSize = True
        Me.lblDisplayedColumns.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDisplayedColumns.Location = New System.Drawing.Point(232, 50)
        Me.lblDisplayedColumns.Name = "lblDisplayedColumns"
        Me.lblDisplayedColumns.Size = New System.Drawing.Size(96, 13)
        Me.lblDisplayedColumns.TabIndex = 7
        Me.lblDisplayedColumns.Text = "Displayed Columns"
        '
        'chkAlwaysPopup
        '
        Me.chkAlwaysPopup.AutoSize = True
        Me.chkAlwaysPopup.Location = New System.Drawing.Point(12, 349)
        Me.chkAlwaysPopup.Name = "chkAlwaysPopup"
        Me.chkAlwaysPopup.Size = New System.Drawing.Size(216, 17)
        Me.chkAlwaysPopup.TabIndex = 8
        Me.chkAlwaysPopup.Text = "Always popup for advanced searches"
        Me.chkAlwaysPopup.UseVisualStyleBackColor = True
        Me.chkAlwaysPopup.Visible = False
        '
        'btnAllright
        '
        Me.btnAllright.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAllright.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAllright.Location = New System.Drawing.Point(190, 142)
        Me.btnAllright.Name = "btnAllright"
        Me.btnAllright.Size = New System.Drawing.Size(38, 25)
        Me.btnAllright.TabIndex = 9
        Me.btnAllright.Text = ">>"
        Me.btnAllright.UseVisualStyleBackColor = True
        '
        'btnRight
        '
        Me.btnRight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRight.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRight.Location = New System.Drawing.Point(190, 173)
        Me.btnRight.Name = "btnRight"
        Me.btnRight.Size = New System.Drawing.Size(38, 25)
        Me.btnRight.TabIndex = 10
        Me.btnRight.Text = ">"
        Me.btnRight.UseVisualStyleBackColor = True
        '
        'btnLeft
        '
        Me.btnLeft.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnLeft.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLeft.Location = New System.Drawing.Point(190, 204)
        Me.btnLeft.Name = "btnLeft"
        Me.btnLeft.Size = New System.Drawing.Size(38, 25)
        Me.btnLeft.TabIndex = 11
        Me.btnLeft.Text = "<"
        Me.btnLeft.UseVisualStyleBackColor = True
        '
        'btnAllLeft
        '
        Me.btnAllLeft.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAllLeft.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAllLeft.Location = New System.Drawing.Point(190, 235)
        Me.btnAllLeft.Name = "btnAllLeft"
        Me.btnAllLeft.Size = New System.Drawing.Size(38, 25)
        Me.btnAllLeft.TabIndex = 12
        Me.btnAllLeft.Text = "<<"
        Me.btnAllLeft.UseVisualStyleBackColor = True
        '
        'ChooseMoveColumns
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(418, 413)
        Me.Controls.Add(Me.btnAllLeft)
        Me.Controls.Add(Me.btnLeft)
        Me.Controls.Add(Me.btnRight)
        Me.Controls.Add(Me.btnAllright)
        Me.Controls.Add(Me.chkAlwaysPopup)
        Me.Controls.Add(Me.cbRestoreOriginal)
        Me.Controls.Add(Me.cbOK)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lstVisibleItems)
        Me.Controls.Add(Me.lstAvailableItems)
        Me.Controls.Add(Me.lblDisplayedColumns)
        Me.Controls.Add(Me.lblAvailableColumns)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChooseMoveColumns"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Displayed Columns"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstAvailableItems As System.Windows.Forms.ListBox
    Friend WithEvents lstVisibleItems As System.Windows.Forms.ListBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents cbCancel As System.Windows.Forms.Button
    Friend WithEvents cbOK As System.Windows.Forms.Button
    Friend WithEvents cbRestoreOriginal As System.Windows.Forms.Button
    Friend WithEvents lblAvailableColumns As System.Windows.Forms.Label
    Friend WithEvents lblDisplayedColumns As System.Windows.Forms.Label
    Friend WithEvents chkAlwaysPopup As System.Windows.Forms.CheckBox
    Friend WithEvents btnAllright As System.Windows.Forms.Button
    Friend WithEvents btnRight As System.Windows.Forms.Button
    Friend WithEvents btnLeft As System.Windows.Forms.Button
    Friend WithEvents btnAllLeft As System.Windows.Forms.Button
End Class
End Namespace
