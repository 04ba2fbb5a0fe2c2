<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ASyncIntegrationItemSettingsControl
    Inherits IntegrationItemSettingsControl

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.spnNumberOfThreads = New System.Windows.Forms.NumericUpDown()
        Me.lblNumberOfThreads = New System.Windows.Forms.Label()
        CType(Me.spnNumberOfThreads, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'spnNumberOfThreads
        '
        Me.spnNumberOfThreads.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.spnNumberOfThreads.Location = New System.Drawing.Point(625, 2)
        Me.spnNumberOfThreads.Name = "spnNumberOfThreads"
        Me.spnNumberOfThreads.Size = New System.Drawing.Size(56, 20)
        Me.spnNumberOfThreads.TabIndex = 1
        '
        'lblNumberOfThreads
        '
        Me.lblNumberOfThreads.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNumberOfThreads.AutoSize = True
        Me.lblNumberOfThreads.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumberOfThreads.Location = New System.Drawing.Point(516, 4)
        Me.lblNumberOfThreads.Name = "lblNumberOfThreads"
        Me.lblNumberOfThreads.Size = New System.Drawing.Size(103, 13)
        Me.lblNumberOfThreads.TabIndex = 2
        Me.lblNumberOfThreads.Text = "Number of Threads:"
        '
        'FileDownloadIntegrationItemSettingsControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.spnNumberOfThreads)
        Me.Controls.Add(Me.lblNumberOfThreads)
        Me.Name = "FileDownloadIntegrationItemSettingsControl"
        Me.Controls.SetChildIndex(Me.lblNumberOfThreads, 0)
        Me.Controls.SetChildIndex(Me.spnNumberOfThreads, 0)
        CType(Me.spnNumberOfThreads, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents spnNumberOfThreads As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblNumberOfThreads As System.Windows.Forms.Label

End Class
