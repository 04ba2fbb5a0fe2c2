<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ASyncIntegrationItemControl
    Inherits IntegrationItemControl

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
        Me.lblItemsInQueue_t = New System.Windows.Forms.Label()
        Me.lblItemsInQueue = New System.Windows.Forms.Label()
        Me.pbItemsLoaded = New System.Windows.Forms.ProgressBar()
        Me.pbItemsProcessed = New System.Windows.Forms.ProgressBar()
        Me.lblItemsLoaded = New System.Windows.Forms.Label()
        Me.lblItemsProcessed = New System.Windows.Forms.Label()
        Me.lblLoadedCount = New System.Windows.Forms.Label()
        Me.lblProcessedCount = New System.Windows.Forms.Label()
        Me.lblNumberProcessed_t = New System.Windows.Forms.Label()
        Me.lblNumberProcessed = New System.Windows.Forms.Label()
        Me.lblCurrentStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblItemsInQueue_t
        '
        Me.lblItemsInQueue_t.AutoSize = True
        Me.lblItemsInQueue_t.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblItemsInQueue_t.Location = New System.Drawing.Point(2, 10)
        Me.lblItemsInQueue_t.Name = "lblItemsInQueue_t"
        Me.lblItemsInQueue_t.Size = New System.Drawing.Size(82, 13)
        Me.lblItemsInQueue_t.TabIndex = 0
        Me.lblItemsInQueue_t.Text = "Items in queue:"
        '
        'lblItemsInQueue
        '
        Me.lblItemsInQueue.AutoSize = True
        Me.lblItemsInQueue.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblItemsInQueue.Location = New System.Drawing.Point(108, 10)
        Me.lblItemsInQueue.Name = "lblItemsInQueue"
        Me.lblItemsInQueue.Size = New System.Drawing.Size(13, 13)
        Me.lblItemsInQueue.TabIndex = 1
        Me.lblItemsInQueue.Text = "0"
        '
        'pbItemsLoaded
        '
        Me.pbItemsLoaded.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbItemsLoaded.Location = New System.Drawing.Point(6, 159)
        Me.pbItemsLoaded.Name = "pbItemsLoaded"
        Me.pbItemsLoaded.Size = New System.Drawing.Size(823, 23)
        Me.pbItemsLoaded.TabIndex = 4
        '
        'pbItemsProcessed
        '
        Me.pbItemsProcessed.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbItemsProcessed.Location = New System.Drawing.Point(5, 227)
        Me.pbItemsProcessed.Name = "pbItemsProcessed"
        Me.pbItemsProcessed.Size = New System.Drawing.Size(823, 23)
        Me.pbItemsProcessed.TabIndex = 5
        '
        'lblItemsLoaded
        '
        Me.lblItemsLoaded.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblItemsLoaded.AutoSize = True
        Me.lblItemsLoaded.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblItemsLoaded.Location = New System.Drawing.Point(3, 143)
        Me.lblItemsLoaded.Name = "lblItemsLoaded"
        Me.lblItemsLoaded.Size = New System.Drawing.Size(76, 13)
        Me.lblItemsLoaded.TabIndex = 7
        Me.lblItemsLoaded.Text = "Items Loaded:"
        '
        'lblItemsProcessed
        '
        Me.lblItemsProcessed.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblItemsProcessed.AutoSize = True
        Me.lblItemsProcessed.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblItemsProcessed.Location = New System.Drawing.Point(3, 211)
        Me.lblItemsProcessed.Name = "lblItemsProcessed"
        Me.lblItemsProcessed.Size = New System.Drawing.Size(90, 13)
        Me.lblItemsProcessed.TabIndex = 8
        Me.lblItemsProcessed.Text = "Items Processed:"
        '
        'lblLoadedCount
        '
        Me.lblLoadedCount.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblLoadedCount.AutoSize = True
        Me.lblLoadedCount.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLoadedCount.Location = New System.Drawing.Point(718, 143)
        Me.lblLoadedCount.Name = "lblLoadedCount"
        Me.lblLoadedCount.Size = New System.Drawing.Size(13, 13)
        Me.lblLoadedCount.TabIndex = 9
        Me.lblLoadedCount.Text = "0"
        '
        'lblProcessedCount
        '
        Me.lblProcessedCount.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.lblProcessedCount.AutoSize = True
        Me.lblProcessedCount.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProcessedCount.Location = New System.Drawing.Point(718, 211)
        Me.lblProcessedCount.Name = "lblProcessedCount"
        Me.lblProcessedCount.Size = New System.Drawing.Size(13, 13)
        Me.lblProcessedCount.TabIndex = 10
        Me.lblProcessedCount.Text = "0"
        '
        'lblNumberProcessed_t
        '
        Me.lblNumberProcessed_t.AutoSize = True
        Me.lblNumberProcessed_t.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumberProcessed_t.Location = New System.Drawing.Point(2, 33)
        Me.lblNumberProcessed_t.Name = "lblNumberProcessed_t"
        Me.lblNumberProcessed_t.Size = New System.Drawing.Size(100, 13)
        Me.lblNumberProcessed_t.TabIndex = 2
        Me.lblNumberProcessed_t.Text = "Number Processed:"
        '
        'lblNumberProcessed
        '
        Me.lblNumberProcessed.AutoSize = True
        Me.lblNumberProcessed.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNumberProcessed.Location = New System.Drawing.Point(108, 33)
        Me.lblNumberProcessed.Name = "lblNumberProcessed"
        Me.lblNumberProcessed.Size = New System.Drawing.Size(13, 13)
        Me.lblNumberProcessed.TabIndex = 3
        Me.lblNumberProcessed.Text = "0"
        '
        'lblCurrentStatus
        '
        Me.lblCurrentStatus.AutoSize = True
        Me.lblCurrentStatus.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrentStatus.Location = New System.Drawing.Point(3, 56)
        Me.lblCurrentStatus.Name = "lblCurrentStatus"
        Me.lblCurrentStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblCurrentStatus.TabIndex = 11
        '
        'ASyncIntegrationItemControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblCurrentStatus)
        Me.Controls.Add(Me.lblProcessedCount)
        Me.Controls.Add(Me.lblLoadedCount)
        Me.Controls.Add(Me.lblItemsProcessed)
        Me.Controls.Add(Me.lblItemsLoaded)
        Me.Controls.Add(Me.pbItemsProcessed)
        Me.Controls.Add(Me.pbItemsLoaded)
        Me.Controls.Add(Me.lblNumberProcessed)
        Me.Controls.Add(Me.lblNumberProcessed_t)
        Me.Controls.Add(Me.lblItemsInQueue)
        Me.Controls.Add(Me.lblItemsInQueue_t)
        Me.Name = "ASyncIntegrationItemControl"
        Me.Size = New System.Drawing.Size(832, 392)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblItemsInQueue_t As System.Windows.Forms.Label
    Friend WithEvents lblItemsInQueue As System.Windows.Forms.Label
    Friend WithEvents pbItemsLoaded As System.Windows.Forms.ProgressBar
    Friend WithEvents pbItemsProcessed As System.Windows.Forms.ProgressBar
    Friend WithEvents lblItemsLoaded As System.Windows.Forms.Label
    Friend WithEvents lblItemsProcessed As System.Windows.Forms.Label
    Friend WithEvents lblLoadedCount As System.Windows.Forms.Label
    Friend WithEvents lblProcessedCount As System.Windows.Forms.Label
    Friend WithEvents lblNumberProcessed_t As System.Windows.Forms.Label
    Friend WithEvents lblNumberProcessed As System.Windows.Forms.Label
    Friend WithEvents lblCurrentStatus As System.Windows.Forms.Label

End Class
