<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigureConnectionOptions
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
        Me.pnlSystems = New System.Windows.Forms.Panel()
        Me.pnlSage = New System.Windows.Forms.Panel()
        Me.txtSageDataPath = New System.Windows.Forms.TextBox()
        Me.txtSageUser = New System.Windows.Forms.TextBox()
        Me.txtSageKey = New System.Windows.Forms.TextBox()
        Me.txtSageSerial = New System.Windows.Forms.TextBox()
        Me.txtSageLicensedTo = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.pnlExchequer = New System.Windows.Forms.Panel()
        Me.btnBrowseExchNetworkDrivePath = New System.Windows.Forms.Button()
        Me.btnBrowseExchDataPath = New System.Windows.Forms.Button()
        Me.txtExchNetworkDrivePath = New System.Windows.Forms.TextBox()
        Me.txtExchDataPath = New System.Windows.Forms.TextBox()
        Me.chkExchMapNetworkDrive = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.pnlNone = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pnlOpco = New System.Windows.Forms.Panel()
        Me.cmbOpco = New System.Windows.Forms.ComboBox()
        Me.lblOpco = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.pnlSystems.SuspendLayout()
        Me.pnlSage.SuspendLayout()
        Me.pnlExchequer.SuspendLayout()
        Me.pnlNone.SuspendLayout()
        Me.pnlOpco.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlSystems
        '
        Me.pnlSystems.Controls.Add(Me.pnlSage)
        Me.pnlSystems.Controls.Add(Me.pnlExchequer)
        Me.pnlSystems.Controls.Add(Me.pnlNone)
        Me.pnlSystems.Cursor = System.Windows.Forms.Cursors.Default
        Me.pnlSystems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlSystems.Location = New System.Drawing.Point(13, 34)
        Me.pnlSystems.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlSystems.Name = "pnlSystems"
        Me.pnlSystems.Size = New System.Drawing.Size(832, 855)
        Me.pnlSystems.TabIndex = 0
        '
        'pnlSage
        '
        Me.pnlSage.Controls.Add(Me.txtSageDataPath)
        Me.pnlSage.Controls.Add(Me.txtSageUser)
        Me.pnlSage.Controls.Add(Me.txtSageKey)
        Me.pnlSage.Controls.Add(Me.txtSageSerial)
        Me.pnlSage.Controls.Add(Me.txtSageLicensedTo)
        Me.pnlSage.Controls.Add(Me.Label9)
        Me.pnlSage.Controls.Add(Me.Label8)
        Me.pnlSage.Controls.Add(Me.Label7)
        Me.pnlSage.Controls.Add(Me.Label6)
        Me.pnlSage.Controls.Add(Me.Label5)
        Me.pnlSage.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlSage.Location = New System.Drawing.Point(0, 281)
        Me.pnlSage.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlSage.Name = "pnlSage"
        Me.pnlSage.Size = New System.Drawing.Size(832, 198)
        Me.pnlSage.TabIndex = 3
        Me.pnlSage.Tag = "exchequer"
        '
        'txtSageDataPath
        '
        Me.txtSageDataPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSageDataPath.Location = New System.Drawing.Point(117, 145)
        Me.txtSageDataPath.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSageDataPath.Name = "txtSageDataPath"
        Me.txtSageDataPath.ReadOnly = True
        Me.txtSageDataPath.Size = New System.Drawing.Size(710, 26)
        Me.txtSageDataPath.TabIndex = 11
        '
        'txtSageUser
        '
        Me.txtSageUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSageUser.Location = New System.Drawing.Point(117, 112)
        Me.txtSageUser.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSageUser.Name = "txtSageUser"
        Me.txtSageUser.ReadOnly = True
        Me.txtSageUser.Size = New System.Drawing.Size(710, 26)
        Me.txtSageUser.TabIndex = 10
        '
        'txtSageKey
        '
        Me.txtSageKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSageKey.Location = New System.Drawing.Point(117, 78)
        Me.txtSageKey.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSageKey.Name = "txtSageKey"
        Me.txtSageKey.Size = New System.Drawing.Size(710, 26)
        Me.txtSageKey.TabIndex = 9
        '
        'txtSageSerial
        '
        Me.txtSageSerial.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSageSerial.Location = New System.Drawing.Point(117, 44)
        Me.txtSageSerial.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSageSerial.Name = "txtSageSerial"
        Me.txtSageSerial.Size = New System.Drawing.Size(710, 26)
        Me.txtSageSerial.TabIndex = 8
        '
        'txtSageLicensedTo
        '
        Me.txtSageLicensedTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSageLicensedTo.Location = New System.Drawing.Point(117, 10)
        Me.txtSageLicensedTo.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSageLicensedTo.Name = "txtSageLicensedTo"
        Me.txtSageLicensedTo.Size = New System.Drawing.Size(710, 26)
        Me.txtSageLicensedTo.TabIndex = 7
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(36, 149)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(73, 19)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Data Path:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(20, 116)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(80, 19)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "User Name:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(18, 82)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 19)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Licence Key:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(56, 48)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(44, 19)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Serial:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 14)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(83, 19)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Licensed To:"
        '
        'pnlExchequer
        '
        Me.pnlExchequer.Controls.Add(Me.btnBrowseExchNetworkDrivePath)
        Me.pnlExchequer.Controls.Add(Me.btnBrowseExchDataPath)
        Me.pnlExchequer.Controls.Add(Me.txtExchNetworkDrivePath)
        Me.pnlExchequer.Controls.Add(Me.txtExchDataPath)
        Me.pnlExchequer.Controls.Add(Me.chkExchMapNetworkDrive)
        Me.pnlExchequer.Controls.Add(Me.Label3)
        Me.pnlExchequer.Controls.Add(Me.Label2)
        Me.pnlExchequer.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlExchequer.Location = New System.Drawing.Point(0, 113)
        Me.pnlExchequer.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlExchequer.Name = "pnlExchequer"
        Me.pnlExchequer.Size = New System.Drawing.Size(832, 168)
        Me.pnlExchequer.TabIndex = 1
        Me.pnlExchequer.Tag = "exchequer"
        '
        'btnBrowseExchNetworkDrivePath
        '
        Me.btnBrowseExchNetworkDrivePath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseExchNetworkDrivePath.Location = New System.Drawing.Point(794, 77)
        Me.btnBrowseExchNetworkDrivePath.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowseExchNetworkDrivePath.Name = "btnBrowseExchNetworkDrivePath"
        Me.btnBrowseExchNetworkDrivePath.Size = New System.Drawing.Size(33, 35)
        Me.btnBrowseExchNetworkDrivePath.TabIndex = 6
        Me.btnBrowseExchNetworkDrivePath.Text = "..."
        Me.btnBrowseExchNetworkDrivePath.UseVisualStyleBackColor = True
        '
        'btnBrowseExchDataPath
        '
        Me.btnBrowseExchDataPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseExchDataPath.Location = New System.Drawing.Point(794, 0)
        Me.btnBrowseExchDataPath.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBrowseExchDataPath.Name = "btnBrowseExchDataPath"
        Me.btnBrowseExchDataPath.Size = New System.Drawing.Size(33, 32)
        Me.btnBrowseExchDataPath.TabIndex = 5
        Me.btnBrowseExchDataPath.Text = "..."
        Me.btnBrowseExchDataPath.UseVisualStyleBackColor = True
        '
        'txtExchNetworkDrivePath
        '
        Me.txtExchNetworkDrivePath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExchNetworkDrivePath.Location = New System.Drawing.Point(171, 80)
        Me.txtExchNetworkDrivePath.Margin = New System.Windows.Forms.Padding(4)
        Me.txtExchNetworkDrivePath.Name = "txtExchNetworkDrivePath"
        Me.txtExchNetworkDrivePath.Size = New System.Drawing.Size(614, 26)
        Me.txtExchNetworkDrivePath.TabIndex = 4
        '
        'txtExchDataPath
        '
        Me.txtExchDataPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtExchDataPath.Location = New System.Drawing.Point(171, 0)
        Me.txtExchDataPath.Margin = New System.Windows.Forms.Padding(4)
        Me.txtExchDataPath.Name = "txtExchDataPath"
        Me.txtExchDataPath.Size = New System.Drawing.Size(614, 26)
        Me.txtExchDataPath.TabIndex = 3
        '
        'chkExchMapNetworkDrive
        '
        Me.chkExchMapNetworkDrive.AutoSize = True
        Me.chkExchMapNetworkDrive.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkExchMapNetworkDrive.Location = New System.Drawing.Point(17, 42)
        Me.chkExchMapNetworkDrive.Margin = New System.Windows.Forms.Padding(4)
        Me.chkExchMapNetworkDrive.Name = "chkExchMapNetworkDrive"
        Me.chkExchMapNetworkDrive.Size = New System.Drawing.Size(154, 23)
        Me.chkExchMapNetworkDrive.TabIndex = 2
        Me.chkExchMapNetworkDrive.Text = "Map network drive: "
        Me.chkExchMapNetworkDrive.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 83)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(130, 19)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Network drive path:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 4)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(139, 19)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Exchequer Data Path:"
        '
        'pnlNone
        '
        Me.pnlNone.Controls.Add(Me.Label1)
        Me.pnlNone.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlNone.Location = New System.Drawing.Point(0, 0)
        Me.pnlNone.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlNone.Name = "pnlNone"
        Me.pnlNone.Size = New System.Drawing.Size(832, 113)
        Me.pnlNone.TabIndex = 2
        Me.pnlNone.Tag = "none"
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(241, 47)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(312, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "There are no configurable options for this system."
        '
        'pnlOpco
        '
        Me.pnlOpco.Controls.Add(Me.cmbOpco)
        Me.pnlOpco.Controls.Add(Me.lblOpco)
        Me.pnlOpco.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlOpco.Location = New System.Drawing.Point(13, 0)
        Me.pnlOpco.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlOpco.Name = "pnlOpco"
        Me.pnlOpco.Size = New System.Drawing.Size(858, 56)
        Me.pnlOpco.TabIndex = 1
        '
        'cmbOpco
        '
        Me.cmbOpco.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOpco.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOpco.Enabled = False
        Me.cmbOpco.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbOpco.FormattingEnabled = True
        Me.cmbOpco.Items.AddRange(New Object() {"(Loading...)"})
        Me.cmbOpco.Location = New System.Drawing.Point(168, 12)
        Me.cmbOpco.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbOpco.Name = "cmbOpco"
        Me.cmbOpco.Size = New System.Drawing.Size(672, 25)
        Me.cmbOpco.TabIndex = 2
        '
        'lblOpco
        '
        Me.lblOpco.AutoSize = True
        Me.lblOpco.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOpco.Location = New System.Drawing.Point(7, 15)
        Me.lblOpco.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblOpco.Name = "lblOpco"
        Me.lblOpco.Size = New System.Drawing.Size(149, 19)
        Me.lblOpco.TabIndex = 2
        Me.lblOpco.Text = "Operating Company:"
        '
        'GroupBox1
        '
        Me.GroupBox1.AutoSize = True
        Me.GroupBox1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GroupBox1.Controls.Add(Me.pnlSystems)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(13, 56)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(13, 15, 13, 15)
        Me.GroupBox1.Size = New System.Drawing.Size(858, 904)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Options"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.btnSave)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(13, 960)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(858, 44)
        Me.Panel2.TabIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 18)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(318, 19)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Please note the application will restart after saving."
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(741, 10)
        Me.btnSave.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(100, 34)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'ConfigureConnectionOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 19.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(884, 1019)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.pnlOpco)
        Me.Controls.Add(Me.Panel2)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "ConfigureConnectionOptions"
        Me.Padding = New System.Windows.Forms.Padding(13, 0, 13, 15)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure System Options"
        Me.pnlSystems.ResumeLayout(False)
        Me.pnlSage.ResumeLayout(False)
        Me.pnlSage.PerformLayout()
        Me.pnlExchequer.ResumeLayout(False)
        Me.pnlExchequer.PerformLayout()
        Me.pnlNone.ResumeLayout(False)
        Me.pnlNone.PerformLayout()
        Me.pnlOpco.ResumeLayout(False)
        Me.pnlOpco.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlSystems As System.Windows.Forms.Panel
    Friend WithEvents pnlExchequer As System.Windows.Forms.Panel
    Friend WithEvents pnlOpco As System.Windows.Forms.Panel
    Friend WithEvents lblOpco As System.Windows.Forms.Label
    Friend WithEvents cmbOpco As System.Windows.Forms.ComboBox
    Friend WithEvents pnlNone As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkExchMapNetworkDrive As System.Windows.Forms.CheckBox
    Friend WithEvents txtExchDataPath As System.Windows.Forms.TextBox
    Friend WithEvents txtExchNetworkDrivePath As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseExchNetworkDrivePath As System.Windows.Forms.Button
    Friend WithEvents btnBrowseExchDataPath As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlSage As System.Windows.Forms.Panel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSageDataPath As System.Windows.Forms.TextBox
    Friend WithEvents txtSageUser As System.Windows.Forms.TextBox
    Friend WithEvents txtSageKey As System.Windows.Forms.TextBox
    Friend WithEvents txtSageSerial As System.Windows.Forms.TextBox
    Friend WithEvents txtSageLicensedTo As System.Windows.Forms.TextBox
End Class
