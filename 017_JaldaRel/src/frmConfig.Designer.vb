<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents optClickNotifyAnswerCall As System.Windows.Forms.RadioButton
	Public WithEvents optClickNotifyShowTab As System.Windows.Forms.RadioButton
	Public WithEvents Label6 As System.Windows.Forms.Label
	Public WithEvents Frame6 As System.Windows.Forms.GroupBox
	Public WithEvents chkLogMissedCalls As System.Windows.Forms.CheckBox
	Public WithEvents txtRecentlyDialiedLength As System.Windows.Forms.TextBox
	Public WithEvents Label7 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Frame5 As System.Windows.Forms.GroupBox
	Public cmnDlgSave As System.Windows.Forms.SaveFileDialog
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdSave As System.Windows.Forms.Button
	Public WithEvents chkCallerID As System.Windows.Forms.CheckBox
	Public WithEvents Frame4 As System.Windows.Forms.GroupBox
	Public WithEvents chkStripPrefixOnIncoming As System.Windows.Forms.CheckBox
	Public WithEvents txtInternalLength As System.Windows.Forms.TextBox
	Public WithEvents txtDialingPrefix As System.Windows.Forms.TextBox
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents Frame3 As System.Windows.Forms.GroupBox
	Public WithEvents chkEnabled As System.Windows.Forms.CheckBox
	Public WithEvents lstDevices As System.Windows.Forms.ComboBox
	Public WithEvents cmbDeviceConfigure As System.Windows.Forms.Button
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Public WithEvents Picture1 As System.Windows.Forms.PictureBox
	Public WithEvents chkLogEvents As System.Windows.Forms.CheckBox
	Public WithEvents txtLogFile As System.Windows.Forms.TextBox
	Public WithEvents cmbSelectLogFile As System.Windows.Forms.Button
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Frame6 = New System.Windows.Forms.GroupBox()
        Me.optClickNotifyAnswerCall = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.optClickNotifyShowTab = New System.Windows.Forms.RadioButton()
        Me.Frame5 = New System.Windows.Forms.GroupBox()
        Me.chkLogMissedCalls = New System.Windows.Forms.CheckBox()
        Me.txtRecentlyDialiedLength = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cmnDlgSave = New System.Windows.Forms.SaveFileDialog()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.Frame4 = New System.Windows.Forms.GroupBox()
        Me.chkCallerID = New System.Windows.Forms.CheckBox()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.chkStripPrefixOnIncoming = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtInternalLength = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDialingPrefix = New System.Windows.Forms.TextBox()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.chkEnabled = New System.Windows.Forms.CheckBox()
        Me.cmbDeviceConfigure = New System.Windows.Forms.Button()
        Me.lstDevices = New System.Windows.Forms.ComboBox()
        Me.Picture1 = New System.Windows.Forms.PictureBox()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.chkLogEvents = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbSelectLogFile = New System.Windows.Forms.Button()
        Me.txtLogFile = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Frame6.SuspendLayout()
        Me.Frame5.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.Frame2.SuspendLayout()
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Frame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame6
        '
        Me.Frame6.BackColor = System.Drawing.SystemColors.Control
        Me.Frame6.Controls.Add(Me.optClickNotifyAnswerCall)
        Me.Frame6.Controls.Add(Me.Label6)
        Me.Frame6.Controls.Add(Me.optClickNotifyShowTab)
        Me.Frame6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Frame6.Location = New System.Drawing.Point(8, 329)
        Me.Frame6.Name = "Frame6"
        Me.Frame6.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame6.Size = New System.Drawing.Size(242, 111)
        Me.Frame6.TabIndex = 31
        Me.Frame6.TabStop = False
        Me.Frame6.Text = "Incoming Call Notifications"
        '
        'optClickNotifyAnswerCall
        '
        Me.optClickNotifyAnswerCall.BackColor = System.Drawing.SystemColors.Control
        Me.optClickNotifyAnswerCall.Cursor = System.Windows.Forms.Cursors.Default
        Me.optClickNotifyAnswerCall.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optClickNotifyAnswerCall.Location = New System.Drawing.Point(13, 72)
        Me.optClickNotifyAnswerCall.Name = "optClickNotifyAnswerCall"
        Me.optClickNotifyAnswerCall.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optClickNotifyAnswerCall.Size = New System.Drawing.Size(81, 17)
        Me.optClickNotifyAnswerCall.TabIndex = 35
        Me.optClickNotifyAnswerCall.TabStop = True
        Me.optClickNotifyAnswerCall.Text = "Answer Call"
        Me.optClickNotifyAnswerCall.UseVisualStyleBackColor = False
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(13, 17)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(201, 30)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Behaviour on clicking an incoming call notification:"
        '
        'optClickNotifyShowTab
        '
        Me.optClickNotifyShowTab.BackColor = System.Drawing.SystemColors.Control
        Me.optClickNotifyShowTab.Cursor = System.Windows.Forms.Cursors.Default
        Me.optClickNotifyShowTab.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optClickNotifyShowTab.Location = New System.Drawing.Point(13, 52)
        Me.optClickNotifyShowTab.Name = "optClickNotifyShowTab"
        Me.optClickNotifyShowTab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optClickNotifyShowTab.Size = New System.Drawing.Size(193, 17)
        Me.optClickNotifyShowTab.TabIndex = 34
        Me.optClickNotifyShowTab.TabStop = True
        Me.optClickNotifyShowTab.Text = "Show Telephony Tab"
        Me.optClickNotifyShowTab.UseVisualStyleBackColor = False
        '
        'Frame5
        '
        Me.Frame5.BackColor = System.Drawing.SystemColors.Control
        Me.Frame5.Controls.Add(Me.chkLogMissedCalls)
        Me.Frame5.Controls.Add(Me.txtRecentlyDialiedLength)
        Me.Frame5.Controls.Add(Me.Label5)
        Me.Frame5.Controls.Add(Me.Label7)
        Me.Frame5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Frame5.Location = New System.Drawing.Point(8, 192)
        Me.Frame5.Name = "Frame5"
        Me.Frame5.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame5.Size = New System.Drawing.Size(242, 134)
        Me.Frame5.TabIndex = 24
        Me.Frame5.TabStop = False
        Me.Frame5.Text = "Call History and Missed Calls"
        '
        'chkLogMissedCalls
        '
        Me.chkLogMissedCalls.BackColor = System.Drawing.SystemColors.Control
        Me.chkLogMissedCalls.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLogMissedCalls.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkLogMissedCalls.Location = New System.Drawing.Point(16, 61)
        Me.chkLogMissedCalls.Name = "chkLogMissedCalls"
        Me.chkLogMissedCalls.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkLogMissedCalls.Size = New System.Drawing.Size(161, 17)
        Me.chkLogMissedCalls.TabIndex = 36
        Me.chkLogMissedCalls.Text = "Log Missed Calls"
        Me.chkLogMissedCalls.UseVisualStyleBackColor = False
        '
        'txtRecentlyDialiedLength
        '
        Me.txtRecentlyDialiedLength.AcceptsReturn = True
        Me.txtRecentlyDialiedLength.BackColor = System.Drawing.SystemColors.Window
        Me.txtRecentlyDialiedLength.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtRecentlyDialiedLength.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtRecentlyDialiedLength.Location = New System.Drawing.Point(16, 33)
        Me.txtRecentlyDialiedLength.MaxLength = 0
        Me.txtRecentlyDialiedLength.Name = "txtRecentlyDialiedLength"
        Me.txtRecentlyDialiedLength.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtRecentlyDialiedLength.Size = New System.Drawing.Size(65, 22)
        Me.txtRecentlyDialiedLength.TabIndex = 27
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(13, 17)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label5.Size = New System.Drawing.Size(196, 13)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Maximum size of the Call History List:"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(32, 81)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(197, 48)
        Me.Label7.TabIndex = 37
        Me.Label7.Text = "(Note: Missed call logging is not recommended for users in hunt groups)"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(453, 415)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(81, 25)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSave.Location = New System.Drawing.Point(366, 415)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSave.Size = New System.Drawing.Size(81, 25)
        Me.cmdSave.TabIndex = 6
        Me.cmdSave.Text = "&Save"
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'Frame4
        '
        Me.Frame4.BackColor = System.Drawing.SystemColors.Control
        Me.Frame4.Controls.Add(Me.chkCallerID)
        Me.Frame4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Frame4.Location = New System.Drawing.Point(256, 329)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame4.Size = New System.Drawing.Size(279, 78)
        Me.Frame4.TabIndex = 4
        Me.Frame4.TabStop = False
        Me.Frame4.Text = "Advanced"
        '
        'chkCallerID
        '
        Me.chkCallerID.BackColor = System.Drawing.SystemColors.Control
        Me.chkCallerID.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkCallerID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkCallerID.Location = New System.Drawing.Point(18, 18)
        Me.chkCallerID.Name = "chkCallerID"
        Me.chkCallerID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkCallerID.Size = New System.Drawing.Size(258, 51)
        Me.chkCallerID.TabIndex = 13
        Me.chkCallerID.Text = "Respond to caller ID events (not recommended on most systems)"
        Me.chkCallerID.UseVisualStyleBackColor = False
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Controls.Add(Me.txtInternalLength)
        Me.Frame3.Controls.Add(Me.txtDialingPrefix)
        Me.Frame3.Controls.Add(Me.chkStripPrefixOnIncoming)
        Me.Frame3.Controls.Add(Me.Label2)
        Me.Frame3.Controls.Add(Me.Label3)
        Me.Frame3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Frame3.Location = New System.Drawing.Point(256, 160)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(279, 166)
        Me.Frame3.TabIndex = 3
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "Dialling"
        '
        'chkStripPrefixOnIncoming
        '
        Me.chkStripPrefixOnIncoming.AutoSize = True
        Me.chkStripPrefixOnIncoming.BackColor = System.Drawing.SystemColors.Control
        Me.chkStripPrefixOnIncoming.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkStripPrefixOnIncoming.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkStripPrefixOnIncoming.Location = New System.Drawing.Point(18, 113)
        Me.chkStripPrefixOnIncoming.Name = "chkStripPrefixOnIncoming"
        Me.chkStripPrefixOnIncoming.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkStripPrefixOnIncoming.Size = New System.Drawing.Size(250, 17)
        Me.chkStripPrefixOnIncoming.TabIndex = 30
        Me.chkStripPrefixOnIncoming.Text = "Strip dialling prefix from incoming numbers"
        Me.chkStripPrefixOnIncoming.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(13, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(201, 13)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Maximum length of internal numbers:"
        '
        'txtInternalLength
        '
        Me.txtInternalLength.AcceptsReturn = True
        Me.txtInternalLength.BackColor = System.Drawing.SystemColors.Window
        Me.txtInternalLength.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtInternalLength.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtInternalLength.Location = New System.Drawing.Point(16, 34)
        Me.txtInternalLength.MaxLength = 0
        Me.txtInternalLength.Name = "txtInternalLength"
        Me.txtInternalLength.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtInternalLength.Size = New System.Drawing.Size(49, 22)
        Me.txtInternalLength.TabIndex = 21
        Me.txtInternalLength.Text = "5"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(15, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(81, 13)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "Dialling Prefix:"
        '
        'txtDialingPrefix
        '
        Me.txtDialingPrefix.AcceptsReturn = True
        Me.txtDialingPrefix.BackColor = System.Drawing.SystemColors.Window
        Me.txtDialingPrefix.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDialingPrefix.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtDialingPrefix.Location = New System.Drawing.Point(16, 84)
        Me.txtDialingPrefix.MaxLength = 0
        Me.txtDialingPrefix.Name = "txtDialingPrefix"
        Me.txtDialingPrefix.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtDialingPrefix.Size = New System.Drawing.Size(49, 22)
        Me.txtDialingPrefix.TabIndex = 20
        '
        'Frame2
        '
        Me.Frame2.BackColor = System.Drawing.SystemColors.Control
        Me.Frame2.Controls.Add(Me.chkEnabled)
        Me.Frame2.Controls.Add(Me.cmbDeviceConfigure)
        Me.Frame2.Controls.Add(Me.lstDevices)
        Me.Frame2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Frame2.Location = New System.Drawing.Point(8, 64)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame2.Size = New System.Drawing.Size(242, 125)
        Me.Frame2.TabIndex = 2
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Device"
        '
        'chkEnabled
        '
        Me.chkEnabled.BackColor = System.Drawing.SystemColors.Control
        Me.chkEnabled.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkEnabled.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEnabled.Location = New System.Drawing.Point(16, 18)
        Me.chkEnabled.Name = "chkEnabled"
        Me.chkEnabled.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkEnabled.Size = New System.Drawing.Size(201, 33)
        Me.chkEnabled.TabIndex = 11
        Me.chkEnabled.Text = "Enable WeldaVan CRM TAPI Telephony Integration"
        Me.chkEnabled.UseVisualStyleBackColor = False
        '
        'cmbDeviceConfigure
        '
        Me.cmbDeviceConfigure.BackColor = System.Drawing.SystemColors.Control
        Me.cmbDeviceConfigure.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbDeviceConfigure.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmbDeviceConfigure.Location = New System.Drawing.Point(136, 90)
        Me.cmbDeviceConfigure.Name = "cmbDeviceConfigure"
        Me.cmbDeviceConfigure.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbDeviceConfigure.Size = New System.Drawing.Size(81, 25)
        Me.cmbDeviceConfigure.TabIndex = 9
        Me.cmbDeviceConfigure.Text = "&Configure..."
        Me.cmbDeviceConfigure.UseVisualStyleBackColor = False
        '
        'lstDevices
        '
        Me.lstDevices.BackColor = System.Drawing.SystemColors.Window
        Me.lstDevices.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstDevices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstDevices.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstDevices.Location = New System.Drawing.Point(16, 59)
        Me.lstDevices.Name = "lstDevices"
        Me.lstDevices.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstDevices.Size = New System.Drawing.Size(201, 21)
        Me.lstDevices.TabIndex = 10
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Image = CType(resources.GetObject("Picture1.Image"), System.Drawing.Image)
        Me.Picture1.Location = New System.Drawing.Point(8, 8)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(48, 48)
        Me.Picture1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Picture1.TabIndex = 1
        Me.Picture1.TabStop = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.txtLogFile)
        Me.Frame1.Controls.Add(Me.chkLogEvents)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Controls.Add(Me.cmbSelectLogFile)
        Me.Frame1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Frame1.Location = New System.Drawing.Point(256, 64)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(279, 89)
        Me.Frame1.TabIndex = 0
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Logging"
        '
        'chkLogEvents
        '
        Me.chkLogEvents.AutoSize = True
        Me.chkLogEvents.BackColor = System.Drawing.SystemColors.Control
        Me.chkLogEvents.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkLogEvents.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkLogEvents.Location = New System.Drawing.Point(18, 63)
        Me.chkLogEvents.Name = "chkLogEvents"
        Me.chkLogEvents.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkLogEvents.Size = New System.Drawing.Size(105, 17)
        Me.chkLogEvents.TabIndex = 18
        Me.chkLogEvents.Text = "Log TAPI Events"
        Me.chkLogEvents.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(15, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(48, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Log file:"
        '
        'cmbSelectLogFile
        '
        Me.cmbSelectLogFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmbSelectLogFile.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbSelectLogFile.Enabled = False
        Me.cmbSelectLogFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmbSelectLogFile.Location = New System.Drawing.Point(235, 34)
        Me.cmbSelectLogFile.Name = "cmbSelectLogFile"
        Me.cmbSelectLogFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSelectLogFile.Size = New System.Drawing.Size(33, 19)
        Me.cmbSelectLogFile.TabIndex = 16
        Me.cmbSelectLogFile.Text = "..."
        Me.cmbSelectLogFile.UseVisualStyleBackColor = False
        '
        'txtLogFile
        '
        Me.txtLogFile.AcceptsReturn = True
        Me.txtLogFile.BackColor = System.Drawing.SystemColors.Window
        Me.txtLogFile.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLogFile.Enabled = False
        Me.txtLogFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLogFile.Location = New System.Drawing.Point(18, 34)
        Me.txtLogFile.MaxLength = 0
        Me.txtLogFile.Name = "txtLogFile"
        Me.txtLogFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLogFile.Size = New System.Drawing.Size(211, 22)
        Me.txtLogFile.TabIndex = 17
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(4, Byte), Integer), CType(CType(89, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Label4.Location = New System.Drawing.Point(72, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(305, 17)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Select the telephony device or edit settings below."
        '
        'frmConfig
        '
        Me.AcceptButton = Me.cmdSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(546, 452)
        Me.Controls.Add(Me.Frame6)
        Me.Controls.Add(Me.Frame5)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.Frame4)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Picture1)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Label4)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(244, 285)
        Me.MaximizeBox = False
        Me.Name = "frmConfig"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Configure Telephony"
        Me.Frame6.ResumeLayout(False)
        Me.Frame5.ResumeLayout(False)
        Me.Frame5.PerformLayout()
        Me.Frame4.ResumeLayout(False)
        Me.Frame3.ResumeLayout(False)
        Me.Frame3.PerformLayout()
        Me.Frame2.ResumeLayout(False)
        CType(Me.Picture1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Label4 As System.Windows.Forms.Label
#End Region 
End Class
