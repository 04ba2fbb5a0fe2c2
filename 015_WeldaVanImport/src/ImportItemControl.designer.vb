<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImportItemControl
    Inherits Integration.IntegrationItemControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
                If Not rvSource Is Nothing AndAlso Not rvSource.DataWindowControl Is Nothing Then
                    rvSource.DataWindowControl.Dispose()
                End If
                If Not rvTarget Is Nothing AndAlso Not rvTarget.DataWindowControl Is Nothing Then
                    rvTarget.DataWindowControl.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.lblTargetTitle = New System.Windows.Forms.Label()
        Me.lblSourceTitle = New System.Windows.Forms.Label()
        Me.lblTargetRows = New System.Windows.Forms.Label()
        Me.lblSourceRows = New System.Windows.Forms.Label()
        Me.rvTarget = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.rvSource = New WeldaVan.UI.DataWindow.ReportViewer()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.SplitContainer1.Panel1Collapsed = True
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblTargetTitle)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblSourceTitle)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblTargetRows)
        Me.SplitContainer1.Panel2.Controls.Add(Me.lblSourceRows)
        Me.SplitContainer1.Panel2.Controls.Add(Me.rvTarget)
        Me.SplitContainer1.Panel2.Controls.Add(Me.rvSource)
        Me.SplitContainer1.Size = New System.Drawing.Size(899, 552)
        Me.SplitContainer1.SplitterDistance = 99
        Me.SplitContainer1.TabIndex = 12
        '
        'lblTargetTitle
        '
        Me.lblTargetTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTargetTitle.Location = New System.Drawing.Point(0, 178)
        Me.lblTargetTitle.Name = "lblTargetTitle"
        Me.lblTargetTitle.Size = New System.Drawing.Size(100, 13)
        Me.lblTargetTitle.TabIndex = 17
        Me.lblTargetTitle.Text = "Target:"
        '
        'lblSourceTitle
        '
        Me.lblSourceTitle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSourceTitle.Location = New System.Drawing.Point(0, 1)
        Me.lblSourceTitle.Name = "lblSourceTitle"
        Me.lblSourceTitle.Size = New System.Drawing.Size(100, 13)
        Me.lblSourceTitle.TabIndex = 16
        Me.lblSourceTitle.Text = "Source:"
        '
        'lblTargetRows
        '
        Me.lblTargetRows.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTargetRows.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTargetRows.Location = New System.Drawing.Point(570, 178)
        Me.lblTargetRows.Name = "lblTargetRows"
        Me.lblTargetRows.Size = New System.Drawing.Size(326, 13)
        Me.lblTargetRows.TabIndex = 15
        Me.lblTargetRows.Text = "0/0"
        Me.lblTargetRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSourceRows
        '
        Me.lblSourceRows.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSourceRows.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSourceRows.Location = New System.Drawing.Point(570, 1)
        Me.lblSourceRows.Name = "lblSourceRows"
        Me.lblSourceRows.Size = New System.Drawing.Size(326, 13)
        Me.lblSourceRows.TabIndex = 14
        Me.lblSourceRows.Text = "0/0"
        Me.lblSourceRows.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'rvTarget
        '
        Me.rvTarget.AllowFullRowSelect = False
        Me.rvTarget.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rvTarget.DrillDownEnabled = True
        Me.rvTarget.Location = New System.Drawing.Point(0, 194)
        Me.rvTarget.Name = "rvTarget"
        Me.rvTarget.Size = New System.Drawing.Size(896, 355)
        Me.rvTarget.StylesEnabled = False
        Me.rvTarget.TabIndex = 13
        '
        'rvSource
        '
        Me.rvSource.AllowFullRowSelect = False
        Me.rvSource.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rvSource.DrillDownEnabled = True
        Me.rvSource.Location = New System.Drawing.Point(0, 17)
        Me.rvSource.Name = "rvSource"
        Me.rvSource.Size = New System.Drawing.Size(896, 145)
        Me.rvSource.StylesEnabled = False
        Me.rvSource.TabIndex = 12
        '
        'ImportItemControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Name = "ImportItemControl"
        Me.Size = New System.Drawing.Size(899, 552)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents lblTargetTitle As Label
    Friend WithEvents lblSourceTitle As Label
    Friend WithEvents lblTargetRows As Label
    Friend WithEvents lblSourceRows As Label
    Friend WithEvents rvTarget As UI.DataWindow.ReportViewer
    Friend WithEvents rvSource As UI.DataWindow.ReportViewer
End Class
