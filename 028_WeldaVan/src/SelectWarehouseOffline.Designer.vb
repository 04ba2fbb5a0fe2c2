<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SelectWarehouseOffline
    Inherits WeldaVan.UI.Forms.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectWarehouseOffline))
        Me.lblWarehouseOffline = New WeldaVan.UI.Forms.Label()
        Me.rvOfflineWarehouse = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.btnOK = New WeldaVan.UI.Forms.Button()
        Me.btnCancel = New WeldaVan.UI.Forms.Button()
        Me.SuspendLayout()
        '
        'lblWarehouseOffline
        '
        Me.lblWarehouseOffline.AutoSize = True
        Me.lblWarehouseOffline.Location = New System.Drawing.Point(13, 11)
        Me.lblWarehouseOffline.Name = "lblWarehouseOffline"
        Me.lblWarehouseOffline.Size = New System.Drawing.Size(106, 13)
        Me.lblWarehouseOffline.TabIndex = 0
        Me.lblWarehouseOffline.Text = "Select a warehouse"
        '
        'rvOfflineWarehouse
        '
        Me.rvOfflineWarehouse.AllowFullRowSelect = True
        Me.rvOfflineWarehouse.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvOfflineWarehouse.CompatibilityName = Nothing
        Me.rvOfflineWarehouse.DrillDownEnabled = True
        Me.rvOfflineWarehouse.FullName = "w_response_select_warehouse_offline.dw_list"
        Me.rvOfflineWarehouse.Location = New System.Drawing.Point(16, 30)
        Me.rvOfflineWarehouse.Name = "rvOfflineWarehouse"
        Me.rvOfflineWarehouse.Size = New System.Drawing.Size(599, 425)
        Me.rvOfflineWarehouse.StylesEnabled = True
        Me.rvOfflineWarehouse.TabIndex = 1
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.CompatibilityName = Nothing
        Me.btnOK.FullName = "w_response_select_warehouse_offline.cb_ok"
        Me.btnOK.Location = New System.Drawing.Point(621, 30)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.CompatibilityName = Nothing
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FullName = "w_response_select_warehouse_offline.cb_cancel"
        Me.btnCancel.Location = New System.Drawing.Point(621, 59)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'SelectWarehouseOffline
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(708, 467)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rvOfflineWarehouse)
        Me.Controls.Add(Me.lblWarehouseOffline)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectWarehouseOffline"
        Me.Text = "Warehouses"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWarehouseOffline As WeldaVan.UI.Forms.Label
    Friend WithEvents rvOfflineWarehouse As WeldaVan.UI.DataWindow.ReportViewer
    Friend WithEvents btnOK As WeldaVan.UI.Forms.Button
    Friend WithEvents btnCancel As WeldaVan.UI.Forms.Button
End Class
