<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServiceSettings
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
        Me.components = New System.ComponentModel.Container()
        Me.cbClose = New System.Windows.Forms.Button()
        Me.cbDisable = New System.Windows.Forms.Button()
        Me.cbStop = New System.Windows.Forms.Button()
        Me.cbStart = New System.Windows.Forms.Button()
        Me.lblServiceName_t = New System.Windows.Forms.Label()
        Me.lblServiceName = New System.Windows.Forms.Label()
        Me.lblServiceDescription_t = New System.Windows.Forms.Label()
        Me.lblServiceDescription = New System.Windows.Forms.Label()
        Me.lblServiceStatus = New System.Windows.Forms.Label()
        Me.lblServiceStatus_t = New System.Windows.Forms.Label()
        Me.cbAdd = New System.Windows.Forms.Button()
        Me.cbRemove = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cbClose
        '
        Me.cbClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbClose.Location = New System.Drawing.Point(455, 227)
        Me.cbClose.Name = "cbClose"
        Me.cbClose.Size = New System.Drawing.Size(75, 29)
        Me.cbClose.TabIndex = 0
        Me.cbClose.Text = "Close"
        Me.cbClose.UseVisualStyleBackColor = True
        '
        'cbDisable
        '
        Me.cbDisable.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDisable.Location = New System.Drawing.Point(455, 82)
        Me.cbDisable.Name = "cbDisable"
        Me.cbDisable.Size = New System.Drawing.Size(75, 29)
        Me.cbDisable.TabIndex = 1
        Me.cbDisable.Text = "Disable"
        Me.cbDisable.UseVisualStyleBackColor = True
        '
        'cbStop
        '
        Me.cbStop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStop.Location = New System.Drawing.Point(455, 47)
        Me.cbStop.Name = "cbStop"
        Me.cbStop.Size = New System.Drawing.Size(75, 29)
        Me.cbStop.TabIndex = 2
        Me.cbStop.Text = "Stop"
        Me.cbStop.UseVisualStyleBackColor = True
        '
        'cbStart
        '
        Me.cbStart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStart.Location = New System.Drawing.Point(455, 12)
        Me.cbStart.Name = "cbStart"
        Me.cbStart.Size = New System.Drawing.Size(75, 29)
        Me.cbStart.TabIndex = 3
        Me.cbStart.Text = "Start"
        Me.cbStart.UseVisualStyleBackColor = True
        '
        'lblServiceName_t
        '
        Me.lblServiceName_t.AutoSize = True
        Me.lblServiceName_t.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServiceName_t.Location = New System.Drawing.Point(12, 12)
        Me.lblServiceName_t.Name = "lblServiceName_t"
        Me.lblServiceName_t.Size = New System.Drawing.Size(76, 13)
        Me.lblServiceName_t.TabIndex = 4
        Me.lblServiceName_t.Text = "Service Name:"
        '
        'lblServiceName
        '
        Me.lblServiceName.AutoSize = True
        Me.lblServiceName.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServiceName.Location = New System.Drawing.Point(12, 28)
        Me.lblServiceName.Name = "lblServiceName"
        Me.lblServiceName.Size = New System.Drawing.Size(0, 13)
        Me.lblServiceName.TabIndex = 5
        '
        'lblServiceDescription_t
        '
        Me.lblServiceDescription_t.AutoSize = True
        Me.lblServiceDescription_t.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServiceDescription_t.Location = New System.Drawing.Point(12, 47)
        Me.lblServiceDescription_t.Name = "lblServiceDescription_t"
        Me.lblServiceDescription_t.Size = New System.Drawing.Size(64, 13)
        Me.lblServiceDescription_t.TabIndex = 6
        Me.lblServiceDescription_t.Text = "Description:"
        '
        'lblServiceDescription
        '
        Me.lblServiceDescription.AutoSize = True
        Me.lblServiceDescription.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServiceDescription.Location = New System.Drawing.Point(12, 63)
        Me.lblServiceDescription.Name = "lblServiceDescription"
        Me.lblServiceDescription.Size = New System.Drawing.Size(0, 13)
        Me.lblServiceDescription.TabIndex = 7
        '
        'lblServiceStatus
        '
        Me.lblServiceStatus.AutoSize = True
        Me.lblServiceStatus.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServiceStatus.Location = New System.Drawing.Point(12, 98)
        Me.lblServiceStatus.Name = "lblServiceStatus"
        Me.lblServiceStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblServiceStatus.TabIndex = 9
        '
        'lblServiceStatus_t
        '
        Me.lblServiceStatus_t.AutoSize = True
        Me.lblServiceStatus_t.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServiceStatus_t.Location = New System.Drawing.Point(12, 82)
        Me.lblServiceStatus_t.Name = "lblServiceStatus_t"
        Me.lblServiceStatus_t.Size = New System.Drawing.Size(38, 13)
        Me.lblServiceStatus_t.TabIndex = 8
        Me.lblServiceStatus_t.Text = "Status"
        '
        'cbAdd
        '
        Me.cbAdd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAdd.Location = New System.Drawing.Point(455, 117)
        Me.cbAdd.Name = "cbAdd"
        Me.cbAdd.Size = New System.Drawing.Size(75, 29)
        Me.cbAdd.TabIndex = 10
        Me.cbAdd.Text = "Add"
        Me.cbAdd.UseVisualStyleBackColor = True
        '
        'cbRemove
        '
        Me.cbRemove.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRemove.Location = New System.Drawing.Point(455, 117)
        Me.cbRemove.Name = "cbRemove"
        Me.cbRemove.Size = New System.Drawing.Size(75, 29)
        Me.cbRemove.TabIndex = 11
        Me.cbRemove.Text = "Remove"
        Me.cbRemove.UseVisualStyleBackColor = True
        '
        'ServiceSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(542, 268)
        Me.Controls.Add(Me.cbAdd)
        Me.Controls.Add(Me.lblServiceStatus)
        Me.Controls.Add(Me.lblServiceStatus_t)
        Me.Controls.Add(Me.lblServiceDescription)
        Me.Controls.Add(Me.lblServiceDescription_t)
        Me.Controls.Add(Me.lblServiceName)
        Me.Controls.Add(Me.lblServiceName_t)
        Me.Controls.Add(Me.cbStart)
        Me.Controls.Add(Me.cbStop)
        Me.Controls.Add(Me.cbDisable)
        Me.Controls.Add(Me.cbClose)
        Me.Controls.Add(Me.cbRemove)
        Me.Name = "ServiceSettings"
        Me.Text = "Service Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents cbClose As Windows.Forms.Button
    Friend WithEvents cbDisable As Windows.Forms.Button
    Friend WithEvents cbStop As Windows.Forms.Button
    Friend WithEvents cbStart As Windows.Forms.Button
    Friend WithEvents lblServiceName_t As Windows.Forms.Label
    Friend WithEvents lblServiceName As Windows.Forms.Label
    Friend WithEvents lblServiceDescription_t As Windows.Forms.Label
    Friend WithEvents lblServiceDescription As Windows.Forms.Label
    Friend WithEvents lblServiceStatus As Windows.Forms.Label
    Friend WithEvents lblServiceStatus_t As Windows.Forms.Label
    Friend WithEvents cbAdd As Windows.Forms.Button
    Friend WithEvents cbRemove As Windows.Forms.Button
End Class
