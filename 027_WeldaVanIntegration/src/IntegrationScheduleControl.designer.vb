<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IntegrationScheduleControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(IntegrationScheduleControl))
        Me.dtpEvery = New System.Windows.Forms.NumericUpDown()
        Me.dtpTo = New System.Windows.Forms.DateTimePicker()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.lblEvery = New System.Windows.Forms.Label()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lblAt = New System.Windows.Forms.Label()
        Me.chkSunday = New System.Windows.Forms.CheckBox()
        Me.chkSaturday = New System.Windows.Forms.CheckBox()
        Me.chkFriday = New System.Windows.Forms.CheckBox()
        Me.chkThursday = New System.Windows.Forms.CheckBox()
        Me.chkWednesday = New System.Windows.Forms.CheckBox()
        Me.chkTuesday = New System.Windows.Forms.CheckBox()
        Me.chkMonday = New System.Windows.Forms.CheckBox()
        Me.optRecurring = New System.Windows.Forms.RadioButton()
        Me.optDaily = New System.Windows.Forms.RadioButton()
        Me.cbStart = New System.Windows.Forms.Button()
        Me.cbStop = New System.Windows.Forms.Button()
        Me.EmailContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EmailStandardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmailOtherToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cbSaveSettings = New System.Windows.Forms.Button()
        Me.cbAdvancedSettings = New System.Windows.Forms.Button()
        Me.lblMessageCount = New System.Windows.Forms.LinkLabel()
        Me.cmbShowData = New System.Windows.Forms.ComboBox()
        Me.pnlMail = New System.Windows.Forms.Panel()
        Me.grpMain = New System.Windows.Forms.GroupBox()
        Me.lvMain = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.chkOnlyShowSelected = New System.Windows.Forms.CheckBox()
        Me.llSelectNone = New System.Windows.Forms.LinkLabel()
        Me.llInvertSelection = New System.Windows.Forms.LinkLabel()
        Me.llSelectAll = New System.Windows.Forms.LinkLabel()
        Me.grpItemDetail = New System.Windows.Forms.GroupBox()
        Me.cbRunOnce = New System.Windows.Forms.Button()
        Me.optDisabled = New System.Windows.Forms.RadioButton()
        CType(Me.dtpEvery, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EmailContextMenuStrip.SuspendLayout()
        Me.grpMain.SuspendLayout()
        Me.grpItemDetail.SuspendLayout()
        Me.SuspendLayout()
        '
        'dtpEvery
        '
        Me.dtpEvery.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpEvery.Location = New System.Drawing.Point(861, 345)
        Me.dtpEvery.Maximum = New Decimal(New Integer() {1440, 0, 0, 0})
        Me.dtpEvery.Name = "dtpEvery"
        Me.dtpEvery.Size = New System.Drawing.Size(54, 20)
        Me.dtpEvery.TabIndex = 16
        '
        'dtpTo
        '
        Me.dtpTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpTo.CustomFormat = "HH:mm"
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTo.Location = New System.Drawing.Point(861, 306)
        Me.dtpTo.Name = "dtpTo"
        Me.dtpTo.ShowUpDown = True
        Me.dtpTo.Size = New System.Drawing.Size(54, 20)
        Me.dtpTo.TabIndex = 15
        Me.dtpTo.Value = New Date(2010, 11, 18, 0, 0, 0, 0)
        '
        'dtpFrom
        '
        Me.dtpFrom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpFrom.CustomFormat = "HH:mm"
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFrom.Location = New System.Drawing.Point(861, 267)
        Me.dtpFrom.Name = "dtpFrom"
        Me.dtpFrom.ShowUpDown = True
        Me.dtpFrom.Size = New System.Drawing.Size(54, 20)
        Me.dtpFrom.TabIndex = 13
        Me.dtpFrom.Value = New Date(2010, 11, 18, 0, 0, 0, 0)
        '
        'lblEvery
        '
        Me.lblEvery.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEvery.AutoSize = True
        Me.lblEvery.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvery.Location = New System.Drawing.Point(858, 329)
        Me.lblEvery.Name = "lblEvery"
        Me.lblEvery.Size = New System.Drawing.Size(66, 13)
        Me.lblEvery.TabIndex = 12
        Me.lblEvery.Text = "Every (min):"
        '
        'lblTo
        '
        Me.lblTo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTo.AutoSize = True
        Me.lblTo.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTo.Location = New System.Drawing.Point(858, 290)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(23, 13)
        Me.lblTo.TabIndex = 11
        Me.lblTo.Text = "To:"
        '
        'lblAt
        '
        Me.lblAt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAt.AutoSize = True
        Me.lblAt.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAt.Location = New System.Drawing.Point(858, 251)
        Me.lblAt.Name = "lblAt"
        Me.lblAt.Size = New System.Drawing.Size(22, 13)
        Me.lblAt.TabIndex = 10
        Me.lblAt.Text = "At:"
        '
        'chkSunday
        '
        Me.chkSunday.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSunday.AutoSize = True
        Me.chkSunday.Checked = True
        Me.chkSunday.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSunday.Location = New System.Drawing.Point(861, 231)
        Me.chkSunday.MinimumSize = New System.Drawing.Size(59, 17)
        Me.chkSunday.Name = "chkSunday"
        Me.chkSunday.Size = New System.Drawing.Size(59, 17)
        Me.chkSunday.TabIndex = 9
        Me.chkSunday.Text = "Sun"
        Me.chkSunday.UseVisualStyleBackColor = True
        '
        'chkSaturday
        '
        Me.chkSaturday.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSaturday.AutoSize = True
        Me.chkSaturday.Checked = True
        Me.chkSaturday.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSaturday.Location = New System.Drawing.Point(861, 208)
        Me.chkSaturday.MinimumSize = New System.Drawing.Size(59, 17)
        Me.chkSaturday.Name = "chkSaturday"
        Me.chkSaturday.Size = New System.Drawing.Size(59, 17)
        Me.chkSaturday.TabIndex = 8
        Me.chkSaturday.Text = "Sat"
        Me.chkSaturday.UseVisualStyleBackColor = True
        '
        'chkFriday
        '
        Me.chkFriday.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkFriday.AutoSize = True
        Me.chkFriday.Checked = True
        Me.chkFriday.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFriday.Location = New System.Drawing.Point(861, 185)
        Me.chkFriday.MinimumSize = New System.Drawing.Size(59, 17)
        Me.chkFriday.Name = "chkFriday"
        Me.chkFriday.Size = New System.Drawing.Size(59, 17)
        Me.chkFriday.TabIndex = 7
        Me.chkFriday.Text = "Fri"
        Me.chkFriday.UseVisualStyleBackColor = True
        '
        'chkThursday
        '
        Me.chkThursday.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkThursday.AutoSize = True
        Me.chkThursday.Checked = True
        Me.chkThursday.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkThursday.Location = New System.Drawing.Point(861, 162)
        Me.chkThursday.MinimumSize = New System.Drawing.Size(59, 17)
        Me.chkThursday.Name = "chkThursday"
        Me.chkThursday.Size = New System.Drawing.Size(59, 17)
        Me.chkThursday.TabIndex = 6
        Me.chkThursday.Text = "Thur"
        Me.chkThursday.UseVisualStyleBackColor = True
        '
        'chkWednesday
        '
        Me.chkWednesday.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkWednesday.AutoSize = True
        Me.chkWednesday.Checked = True
        Me.chkWednesday.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkWednesday.Location = New System.Drawing.Point(861, 139)
        Me.chkWednesday.MinimumSize = New System.Drawing.Size(59, 17)
        Me.chkWednesday.Name = "chkWednesday"
        Me.chkWednesday.Size = New System.Drawing.Size(59, 17)
        Me.chkWednesday.TabIndex = 5
        Me.chkWednesday.Text = "Wed"
        Me.chkWednesday.UseVisualStyleBackColor = True
        '
        'chkTuesday
        '
        Me.chkTuesday.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTuesday.AutoSize = True
        Me.chkTuesday.Checked = True
        Me.chkTuesday.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTuesday.Location = New System.Drawing.Point(861, 116)
        Me.chkTuesday.MinimumSize = New System.Drawing.Size(59, 17)
        Me.chkTuesday.Name = "chkTuesday"
        Me.chkTuesday.Size = New System.Drawing.Size(59, 17)
        Me.chkTuesday.TabIndex = 4
        Me.chkTuesday.Text = "Tues"
        Me.chkTuesday.UseVisualStyleBackColor = True
        '
        'chkMonday
        '
        Me.chkMonday.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMonday.AutoSize = True
        Me.chkMonday.Checked = True
        Me.chkMonday.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMonday.Location = New System.Drawing.Point(861, 93)
        Me.chkMonday.MinimumSize = New System.Drawing.Size(59, 17)
        Me.chkMonday.Name = "chkMonday"
        Me.chkMonday.Size = New System.Drawing.Size(59, 17)
        Me.chkMonday.TabIndex = 3
        Me.chkMonday.Text = "Mon"
        Me.chkMonday.UseVisualStyleBackColor = True
        '
        'optRecurring
        '
        Me.optRecurring.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optRecurring.AutoSize = True
        Me.optRecurring.Location = New System.Drawing.Point(855, 70)
        Me.optRecurring.MinimumSize = New System.Drawing.Size(71, 0)
        Me.optRecurring.Name = "optRecurring"
        Me.optRecurring.Size = New System.Drawing.Size(71, 17)
        Me.optRecurring.TabIndex = 2
        Me.optRecurring.Text = "Recurring"
        Me.optRecurring.UseVisualStyleBackColor = True
        '
        'optDaily
        '
        Me.optDaily.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optDaily.AutoSize = True
        Me.optDaily.Location = New System.Drawing.Point(851, 47)
        Me.optDaily.MinimumSize = New System.Drawing.Size(71, 0)
        Me.optDaily.Name = "optDaily"
        Me.optDaily.Size = New System.Drawing.Size(71, 17)
        Me.optDaily.TabIndex = 1
        Me.optDaily.Text = "Daily"
        Me.optDaily.UseVisualStyleBackColor = True
        '
        'cbStart
        '
        Me.cbStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbStart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStart.Location = New System.Drawing.Point(849, 371)
        Me.cbStart.Name = "cbStart"
        Me.cbStart.Size = New System.Drawing.Size(79, 24)
        Me.cbStart.TabIndex = 18
        Me.cbStart.Text = "Start"
        Me.cbStart.UseVisualStyleBackColor = True
        '
        'cbStop
        '
        Me.cbStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbStop.Enabled = False
        Me.cbStop.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStop.Location = New System.Drawing.Point(849, 493)
        Me.cbStop.Name = "cbStop"
        Me.cbStop.Size = New System.Drawing.Size(79, 24)
        Me.cbStop.TabIndex = 17
        Me.cbStop.Text = "Stop"
        Me.cbStop.UseVisualStyleBackColor = True
        '
        'EmailContextMenuStrip
        '
        Me.EmailContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EmailStandardToolStripMenuItem, Me.EmailOtherToolStripMenuItem})
        Me.EmailContextMenuStrip.Name = "EmailContextMenuStrip"
        Me.EmailContextMenuStrip.ShowImageMargin = False
        Me.EmailContextMenuStrip.Size = New System.Drawing.Size(139, 48)
        '
        'EmailStandardToolStripMenuItem
        '
        Me.EmailStandardToolStripMenuItem.Name = "EmailStandardToolStripMenuItem"
        Me.EmailStandardToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.EmailStandardToolStripMenuItem.Text = "Support Provider"
        '
        'EmailOtherToolStripMenuItem
        '
        Me.EmailOtherToolStripMenuItem.Name = "EmailOtherToolStripMenuItem"
        Me.EmailOtherToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.EmailOtherToolStripMenuItem.Text = "Email Other"
        '
        'cbSaveSettings
        '
        Me.cbSaveSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbSaveSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbSaveSettings.Location = New System.Drawing.Point(111, 493)
        Me.cbSaveSettings.Name = "cbSaveSettings"
        Me.cbSaveSettings.Size = New System.Drawing.Size(99, 24)
        Me.cbSaveSettings.TabIndex = 21
        Me.cbSaveSettings.Text = "Save Settings"
        Me.cbSaveSettings.UseVisualStyleBackColor = True
        '
        'cbAdvancedSettings
        '
        Me.cbAdvancedSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbAdvancedSettings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAdvancedSettings.Location = New System.Drawing.Point(6, 493)
        Me.cbAdvancedSettings.Name = "cbAdvancedSettings"
        Me.cbAdvancedSettings.Size = New System.Drawing.Size(99, 24)
        Me.cbAdvancedSettings.TabIndex = 23
        Me.cbAdvancedSettings.Text = "Advanced"
        Me.cbAdvancedSettings.UseVisualStyleBackColor = True
        '
        'lblMessageCount
        '
        Me.lblMessageCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMessageCount.AutoSize = True
        Me.lblMessageCount.Location = New System.Drawing.Point(391, 499)
        Me.lblMessageCount.Name = "lblMessageCount"
        Me.lblMessageCount.Size = New System.Drawing.Size(72, 13)
        Me.lblMessageCount.TabIndex = 30
        Me.lblMessageCount.TabStop = True
        Me.lblMessageCount.Text = "No Messages"
        '
        'cmbShowData
        '
        Me.cmbShowData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbShowData.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbShowData.FormattingEnabled = True
        Me.cmbShowData.Items.AddRange(New Object() {"Show Full Progress", "Show Simple Progress Only"})
        Me.cmbShowData.Location = New System.Drawing.Point(216, 494)
        Me.cmbShowData.Name = "cmbShowData"
        Me.cmbShowData.Size = New System.Drawing.Size(169, 21)
        Me.cmbShowData.TabIndex = 31
        '
        'pnlMail
        '
        Me.pnlMail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlMail.Location = New System.Drawing.Point(6, 20)
        Me.pnlMail.Name = "pnlMail"
        Me.pnlMail.Size = New System.Drawing.Size(601, 456)
        Me.pnlMail.TabIndex = 33
        '
        'grpMain
        '
        Me.grpMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpMain.Controls.Add(Me.lvMain)
        Me.grpMain.Controls.Add(Me.chkOnlyShowSelected)
        Me.grpMain.Controls.Add(Me.llSelectNone)
        Me.grpMain.Controls.Add(Me.llInvertSelection)
        Me.grpMain.Controls.Add(Me.llSelectAll)
        Me.grpMain.Location = New System.Drawing.Point(6, 5)
        Me.grpMain.Name = "grpMain"
        Me.grpMain.Size = New System.Drawing.Size(218, 482)
        Me.grpMain.TabIndex = 34
        Me.grpMain.TabStop = False
        Me.grpMain.Text = "Automation Items"
        '
        'lvMain
        '
        Me.lvMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvMain.CheckBoxes = True
        Me.lvMain.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName})
        Me.lvMain.FullRowSelect = True
        Me.lvMain.HideSelection = False
        Me.lvMain.LargeImageList = Me.ImageList1
        Me.lvMain.Location = New System.Drawing.Point(6, 19)
        Me.lvMain.MultiSelect = False
        Me.lvMain.Name = "lvMain"
        Me.lvMain.Size = New System.Drawing.Size(206, 381)
        Me.lvMain.SmallImageList = Me.ImageList1
        Me.lvMain.TabIndex = 41
        Me.lvMain.UseCompatibleStateImageBehavior = False
        Me.lvMain.View = System.Windows.Forms.View.Details
        '
        'colName
        '
        Me.colName.Text = "Batch Item"
        Me.colName.Width = 200
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "prospect.ico")
        Me.ImageList1.Images.SetKeyName(1, "contact_32_32.ico")
        Me.ImageList1.Images.SetKeyName(2, "division_32_32.ico")
        Me.ImageList1.Images.SetKeyName(3, "import_general_16_16.png")
        Me.ImageList1.Images.SetKeyName(4, "pledger_32_32.ico")
        Me.ImageList1.Images.SetKeyName(5, "proditem_32_32.ico")
        Me.ImageList1.Images.SetKeyName(6, "product_32_32.ico")
        Me.ImageList1.Images.SetKeyName(7, "quote_32_32.ico")
        Me.ImageList1.Images.SetKeyName(8, "sledger_32_32.ico")
        '
        'chkOnlyShowSelected
        '
        Me.chkOnlyShowSelected.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkOnlyShowSelected.AutoSize = True
        Me.chkOnlyShowSelected.Location = New System.Drawing.Point(9, 459)
        Me.chkOnlyShowSelected.Name = "chkOnlyShowSelected"
        Me.chkOnlyShowSelected.Size = New System.Drawing.Size(141, 17)
        Me.chkOnlyShowSelected.TabIndex = 40
        Me.chkOnlyShowSelected.Text = "Only show selected tabs"
        Me.chkOnlyShowSelected.UseVisualStyleBackColor = True
        '
        'llSelectNone
        '
        Me.llSelectNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.llSelectNone.AutoSize = True
        Me.llSelectNone.Location = New System.Drawing.Point(6, 420)
        Me.llSelectNone.Name = "llSelectNone"
        Me.llSelectNone.Size = New System.Drawing.Size(66, 13)
        Me.llSelectNone.TabIndex = 39
        Me.llSelectNone.TabStop = True
        Me.llSelectNone.Text = "Select None"
        '
        'llInvertSelection
        '
        Me.llInvertSelection.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.llInvertSelection.AutoSize = True
        Me.llInvertSelection.Location = New System.Drawing.Point(6, 437)
        Me.llInvertSelection.Name = "llInvertSelection"
        Me.llInvertSelection.Size = New System.Drawing.Size(81, 13)
        Me.llInvertSelection.TabIndex = 38
        Me.llInvertSelection.TabStop = True
        Me.llInvertSelection.Text = "Invert Selection"
        '
        'llSelectAll
        '
        Me.llSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.llSelectAll.AutoSize = True
        Me.llSelectAll.Location = New System.Drawing.Point(6, 403)
        Me.llSelectAll.Name = "llSelectAll"
        Me.llSelectAll.Size = New System.Drawing.Size(51, 13)
        Me.llSelectAll.TabIndex = 37
        Me.llSelectAll.TabStop = True
        Me.llSelectAll.Text = "Select All"
        '
        'grpItemDetail
        '
        Me.grpItemDetail.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpItemDetail.Controls.Add(Me.pnlMail)
        Me.grpItemDetail.Location = New System.Drawing.Point(230, 5)
        Me.grpItemDetail.Name = "grpItemDetail"
        Me.grpItemDetail.Size = New System.Drawing.Size(613, 482)
        Me.grpItemDetail.TabIndex = 35
        Me.grpItemDetail.TabStop = False
        Me.grpItemDetail.Text = "Item Details"
        '
        'cbRunOnce
        '
        Me.cbRunOnce.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbRunOnce.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRunOnce.Location = New System.Drawing.Point(849, 463)
        Me.cbRunOnce.Name = "cbRunOnce"
        Me.cbRunOnce.Size = New System.Drawing.Size(79, 24)
        Me.cbRunOnce.TabIndex = 36
        Me.cbRunOnce.Text = "Run Once"
        Me.cbRunOnce.UseVisualStyleBackColor = True
        '
        'optDisabled
        '
        Me.optDisabled.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optDisabled.AutoSize = True
        Me.optDisabled.Checked = True
        Me.optDisabled.Location = New System.Drawing.Point(851, 24)
        Me.optDisabled.MinimumSize = New System.Drawing.Size(71, 0)
        Me.optDisabled.Name = "optDisabled"
        Me.optDisabled.Size = New System.Drawing.Size(71, 17)
        Me.optDisabled.TabIndex = 37
        Me.optDisabled.TabStop = True
        Me.optDisabled.Text = "Disabled"
        Me.optDisabled.UseVisualStyleBackColor = True
        '
        'IntegrationScheduleControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.optDisabled)
        Me.Controls.Add(Me.cbRunOnce)
        Me.Controls.Add(Me.grpItemDetail)
        Me.Controls.Add(Me.grpMain)
        Me.Controls.Add(Me.cmbShowData)
        Me.Controls.Add(Me.lblMessageCount)
        Me.Controls.Add(Me.dtpEvery)
        Me.Controls.Add(Me.cbStart)
        Me.Controls.Add(Me.dtpTo)
        Me.Controls.Add(Me.cbStop)
        Me.Controls.Add(Me.dtpFrom)
        Me.Controls.Add(Me.lblEvery)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.lblAt)
        Me.Controls.Add(Me.chkSunday)
        Me.Controls.Add(Me.chkSaturday)
        Me.Controls.Add(Me.chkFriday)
        Me.Controls.Add(Me.chkThursday)
        Me.Controls.Add(Me.chkWednesday)
        Me.Controls.Add(Me.cbSaveSettings)
        Me.Controls.Add(Me.chkTuesday)
        Me.Controls.Add(Me.cbAdvancedSettings)
        Me.Controls.Add(Me.chkMonday)
        Me.Controls.Add(Me.optRecurring)
        Me.Controls.Add(Me.optDaily)
        Me.Name = "IntegrationScheduleControl"
        Me.Size = New System.Drawing.Size(931, 523)
        CType(Me.dtpEvery, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EmailContextMenuStrip.ResumeLayout(False)
        Me.grpMain.ResumeLayout(False)
        Me.grpMain.PerformLayout()
        Me.grpItemDetail.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EmailContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EmailStandardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EmailOtherToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents cbSaveSettings As System.Windows.Forms.Button
    Public WithEvents cbAdvancedSettings As System.Windows.Forms.Button
    Public WithEvents dtpEvery As System.Windows.Forms.NumericUpDown
    Public WithEvents dtpTo As System.Windows.Forms.DateTimePicker
    Public WithEvents dtpFrom As System.Windows.Forms.DateTimePicker
    Public WithEvents lblEvery As System.Windows.Forms.Label
    Public WithEvents lblTo As System.Windows.Forms.Label
    Public WithEvents lblAt As System.Windows.Forms.Label
    Public WithEvents chkSunday As System.Windows.Forms.CheckBox
    Public WithEvents chkSaturday As System.Windows.Forms.CheckBox
    Public WithEvents chkFriday As System.Windows.Forms.CheckBox
    Public WithEvents chkThursday As System.Windows.Forms.CheckBox
    Public WithEvents chkWednesday As System.Windows.Forms.CheckBox
    Public WithEvents chkTuesday As System.Windows.Forms.CheckBox
    Public WithEvents chkMonday As System.Windows.Forms.CheckBox
    Public WithEvents optRecurring As System.Windows.Forms.RadioButton
    Public WithEvents optDaily As System.Windows.Forms.RadioButton
    Public WithEvents cbStart As System.Windows.Forms.Button
    Public WithEvents cbStop As System.Windows.Forms.Button
    Friend WithEvents lblMessageCount As System.Windows.Forms.LinkLabel
    Friend WithEvents cmbShowData As System.Windows.Forms.ComboBox
    Friend WithEvents pnlMail As System.Windows.Forms.Panel
    Friend WithEvents grpMain As System.Windows.Forms.GroupBox
    Friend WithEvents llSelectNone As System.Windows.Forms.LinkLabel
    Friend WithEvents llInvertSelection As System.Windows.Forms.LinkLabel
    Friend WithEvents llSelectAll As System.Windows.Forms.LinkLabel
    Friend WithEvents chkOnlyShowSelected As System.Windows.Forms.CheckBox
    Friend WithEvents grpItemDetail As System.Windows.Forms.GroupBox
    Friend WithEvents lvMain As System.Windows.Forms.ListView
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Public WithEvents cbRunOnce As System.Windows.Forms.Button
    Public WithEvents optDisabled As System.Windows.Forms.RadioButton

End Class
