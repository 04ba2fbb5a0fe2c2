<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EventSpyForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EventSpyForm))
        Me.cbRefresh = New System.Windows.Forms.Button()
        Me.cbClear = New System.Windows.Forms.Button()
        Me.cbOptions = New System.Windows.Forms.Button()
        Me.cbClose = New System.Windows.Forms.Button()
        Me.chkActive = New System.Windows.Forms.CheckBox()
        Me.chkAutoLoad = New System.Windows.Forms.CheckBox()
        Me.scMain = New System.Windows.Forms.SplitContainer()
        Me.tvEvents = New System.Windows.Forms.TreeView()
        Me.llOpenInWebBrowser = New System.Windows.Forms.LinkLabel()
        Me.txtPropertyValue = New System.Windows.Forms.TextBox()
        Me.chkOnTop = New System.Windows.Forms.CheckBox()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.scMain.Panel1.SuspendLayout()
        Me.scMain.Panel2.SuspendLayout()
        Me.scMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbRefresh
        '
        Me.cbRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbRefresh.Location = New System.Drawing.Point(824, 12)
        Me.cbRefresh.Name = "cbRefresh"
        Me.cbRefresh.Size = New System.Drawing.Size(75, 23)
        Me.cbRefresh.TabIndex = 1
        Me.cbRefresh.Text = "Refresh"
        Me.cbRefresh.UseVisualStyleBackColor = True
        '
        'cbClear
        '
        Me.cbClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbClear.Location = New System.Drawing.Point(824, 41)
        Me.cbClear.Name = "cbClear"
        Me.cbClear.Size = New System.Drawing.Size(75, 23)
        Me.cbClear.TabIndex = 2
        Me.cbClear.Text = "Clear"
        Me.cbClear.UseVisualStyleBackColor = True
        '
        'cbOptions
        '
        Me.cbOptions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbOptions.Location = New System.Drawing.Point(824, 164)
        Me.cbOptions.Name = "cbOptions"
        Me.cbOptions.Size = New System.Drawing.Size(75, 23)
        Me.cbOptions.TabIndex = 3
        Me.cbOptions.Text = "Options"
        Me.cbOptions.UseVisualStyleBackColor = True
        '
        'cbClose
        '
        Me.cbClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cbClose.Location = New System.Drawing.Point(824, 589)
        Me.cbClose.Name = "cbClose"
        Me.cbClose.Size = New System.Drawing.Size(75, 23)
        Me.cbClose.TabIndex = 4
        Me.cbClose.Text = "Close"
        Me.cbClose.UseVisualStyleBackColor = True
        '
        'chkActive
        '
        Me.chkActive.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkActive.AutoSize = True
        Me.chkActive.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkActive.Location = New System.Drawing.Point(824, 85)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(56, 17)
        Me.chkActive.TabIndex = 5
        Me.chkActive.Text = "Active"
        Me.chkActive.UseVisualStyleBackColor = True
        '
        'chkAutoLoad
        '
        Me.chkAutoLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAutoLoad.AutoSize = True
        Me.chkAutoLoad.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoLoad.Location = New System.Drawing.Point(824, 108)
        Me.chkAutoLoad.Name = "chkAutoLoad"
        Me.chkAutoLoad.Size = New System.Drawing.Size(79, 17)
        Me.chkAutoLoad.TabIndex = 6
        Me.chkAutoLoad.Text = "Auto Load"
        Me.chkAutoLoad.UseVisualStyleBackColor = True
        '
        'scMain
        '
        Me.scMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.scMain.Location = New System.Drawing.Point(12, 12)
        Me.scMain.Name = "scMain"
        Me.scMain.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'scMain.Panel1
        '
        Me.scMain.Panel1.Controls.Add(Me.tvEvents)
        '
        'scMain.Panel2
        '
        Me.scMain.Panel2.Controls.Add(Me.llOpenInWebBrowser)
        Me.scMain.Panel2.Controls.Add(Me.txtPropertyValue)
        Me.scMain.Size = New System.Drawing.Size(806, 600)
        Me.scMain.SplitterDistance = 524
        Me.scMain.TabIndex = 7
        '
        'tvEvents
        '
        Me.tvEvents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvEvents.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvEvents.Location = New System.Drawing.Point(0, 0)
        Me.tvEvents.Name = "tvEvents"
        Me.tvEvents.Size = New System.Drawing.Size(806, 524)
        Me.tvEvents.TabIndex = 0
        '
        'llOpenInWebBrowser
        '
        Me.llOpenInWebBrowser.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.llOpenInWebBrowser.AutoSize = True
        Me.llOpenInWebBrowser.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.llOpenInWebBrowser.Location = New System.Drawing.Point(665, 49)
        Me.llOpenInWebBrowser.Name = "llOpenInWebBrowser"
        Me.llOpenInWebBrowser.Size = New System.Drawing.Size(128, 13)
        Me.llOpenInWebBrowser.TabIndex = 8
        Me.llOpenInWebBrowser.TabStop = True
        Me.llOpenInWebBrowser.Text = "Open in Default Viewer"
        Me.llOpenInWebBrowser.Visible = False
        '
        'txtPropertyValue
        '
        Me.txtPropertyValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPropertyValue.Location = New System.Drawing.Point(0, 0)
        Me.txtPropertyValue.Multiline = True
        Me.txtPropertyValue.Name = "txtPropertyValue"
        Me.txtPropertyValue.ReadOnly = True
        Me.txtPropertyValue.Size = New System.Drawing.Size(806, 72)
        Me.txtPropertyValue.TabIndex = 0
        '
        'chkOnTop
        '
        Me.chkOnTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkOnTop.AutoSize = True
        Me.chkOnTop.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkOnTop.Location = New System.Drawing.Point(824, 131)
        Me.chkOnTop.Name = "chkOnTop"
        Me.chkOnTop.Size = New System.Drawing.Size(63, 17)
        Me.chkOnTop.TabIndex = 8
        Me.chkOnTop.Text = "On top"
        Me.chkOnTop.UseVisualStyleBackColor = True
        '
        'EventSpyForm
        '
        Me.AcceptButton = Me.cbRefresh
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cbClose
        Me.ClientSize = New System.Drawing.Size(911, 624)
        Me.Controls.Add(Me.chkOnTop)
        Me.Controls.Add(Me.scMain)
        Me.Controls.Add(Me.chkAutoLoad)
        Me.Controls.Add(Me.chkActive)
        Me.Controls.Add(Me.cbClose)
        Me.Controls.Add(Me.cbOptions)
        Me.Controls.Add(Me.cbClear)
        Me.Controls.Add(Me.cbRefresh)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "EventSpyForm"
        Me.Text = "Event Spy"
        Me.scMain.Panel1.ResumeLayout(False)
        Me.scMain.Panel2.ResumeLayout(False)
        Me.scMain.Panel2.PerformLayout()
        CType(Me.scMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.scMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbRefresh As System.Windows.Forms.Button
    Friend WithEvents cbClear As System.Windows.Forms.Button
    Friend WithEvents cbOptions As System.Windows.Forms.Button
    Friend WithEvents cbClose As System.Windows.Forms.Button
    Friend WithEvents chkActive As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoLoad As System.Windows.Forms.CheckBox
    Friend WithEvents scMain As System.Windows.Forms.SplitContainer
    Friend WithEvents tvEvents As System.Windows.Forms.TreeView
    Friend WithEvents txtPropertyValue As System.Windows.Forms.TextBox
    Friend WithEvents llOpenInWebBrowser As System.Windows.Forms.LinkLabel
    Friend WithEvents chkOnTop As System.Windows.Forms.CheckBox

End Class
