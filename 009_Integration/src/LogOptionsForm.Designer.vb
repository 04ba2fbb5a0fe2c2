<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LogOptionsForm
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nudDuration = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLogPath = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnLogPath = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblLogEnabled = New System.Windows.Forms.Label()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.txtLogForSchedules = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.nudDuration, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Enable logging for"
        '
        'nudDuration
        '
        Me.nudDuration.DecimalPlaces = 2
        Me.nudDuration.Location = New System.Drawing.Point(122, 50)
        Me.nudDuration.Name = "nudDuration"
        Me.nudDuration.Size = New System.Drawing.Size(56, 22)
        Me.nudDuration.TabIndex = 2
        Me.nudDuration.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Log Directory:"
        '
        'txtLogPath
        '
        Me.txtLogPath.Location = New System.Drawing.Point(122, 78)
        Me.txtLogPath.Name = "txtLogPath"
        Me.txtLogPath.ReadOnly = True
        Me.txtLogPath.Size = New System.Drawing.Size(226, 22)
        Me.txtLogPath.TabIndex = 4
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(204, 138)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(83, 23)
        Me.btnSave.TabIndex = 5
        Me.btnSave.Text = "Set Logging"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnLogPath
        '
        Me.btnLogPath.Location = New System.Drawing.Point(354, 78)
        Me.btnLogPath.Name = "btnLogPath"
        Me.btnLogPath.Size = New System.Drawing.Size(25, 22)
        Me.btnLogPath.TabIndex = 6
        Me.btnLogPath.Text = "..."
        Me.btnLogPath.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblStatus.Location = New System.Drawing.Point(18, 131)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(180, 30)
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(178, 55)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "hours."
        '
        'lblLogEnabled
        '
        Me.lblLogEnabled.AutoSize = True
        Me.lblLogEnabled.Location = New System.Drawing.Point(18, 28)
        Me.lblLogEnabled.Name = "lblLogEnabled"
        Me.lblLogEnabled.Size = New System.Drawing.Size(127, 13)
        Me.lblLogEnabled.TabIndex = 10
        Me.lblLogEnabled.Text = "Logging is currently off"
        '
        'btnStop
        '
        Me.btnStop.Location = New System.Drawing.Point(293, 138)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(86, 23)
        Me.btnStop.TabIndex = 11
        Me.btnStop.Text = "Stop Logging"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'txtLogForSchedules
        '
        Me.txtLogForSchedules.Location = New System.Drawing.Point(122, 106)
        Me.txtLogForSchedules.Name = "txtLogForSchedules"
        Me.txtLogForSchedules.Size = New System.Drawing.Size(226, 22)
        Me.txtLogForSchedules.TabIndex = 12
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 111)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Log for Schedules:"
        '
        'LogOptionsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(391, 171)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtLogForSchedules)
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.lblLogEnabled)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnLogPath)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtLogPath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nudDuration)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "LogOptionsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Logging"
        CType(Me.nudDuration, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents nudDuration As NumericUpDown
    Friend WithEvents Label2 As Label
    Friend WithEvents txtLogPath As TextBox
    Friend WithEvents btnSave As Button
    Friend WithEvents btnLogPath As Button
    Friend WithEvents lblStatus As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents lblLogEnabled As Label
    Friend WithEvents btnStop As Button
    Friend WithEvents txtLogForSchedules As TextBox
    Friend WithEvents Label4 As Label
End Class
