<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddQuickDial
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
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddQuickDial))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cbCancel = New System.Windows.Forms.Button()
        Me.cbOK = New System.Windows.Forms.Button()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.Picture1 = New System.Windows.Forms.Panel()
        Me.optEnterNumber = New System.Windows.Forms.RadioButton()
        Me.optSearchRecord = New System.Windows.Forms.RadioButton()
        Me.txtCriteria = New System.Windows.Forms.TextBox()
        Me.lstResults = New System.Windows.Forms.ListBox()
        Me.txtNumber = New System.Windows.Forms.TextBox()
        Me.cbSearch = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Frame1.SuspendLayout()
        Me.Picture1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbCancel
        '
        Me.cbCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cbCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbCancel.Location = New System.Drawing.Point(368, 352)
        Me.cbCancel.Name = "cbCancel"
        Me.cbCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbCancel.Size = New System.Drawing.Size(81, 25)
        Me.cbCancel.TabIndex = 8
        Me.cbCancel.Text = "Cancel"
        Me.cbCancel.UseVisualStyleBackColor = False
        '
        'cbOK
        '
        Me.cbOK.BackColor = System.Drawing.SystemColors.Control
        Me.cbOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbOK.Location = New System.Drawing.Point(280, 352)
        Me.cbOK.Name = "cbOK"
        Me.cbOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbOK.Size = New System.Drawing.Size(81, 25)
        Me.cbOK.TabIndex = 7
        Me.cbOK.Text = "OK"
        Me.cbOK.UseVisualStyleBackColor = False
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me.Picture1)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.ForeColor = System.Drawing.Color.Blue
        Me.Frame1.Location = New System.Drawing.Point(8, 8)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(0)
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(441, 337)
        Me.Frame1.TabIndex = 1
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Phone Number Details"
        '
        'Picture1
        '
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.Controls.Add(Me.optEnterNumber)
        Me.Picture1.Controls.Add(Me.optSearchRecord)
        Me.Picture1.Controls.Add(Me.txtCriteria)
        Me.Picture1.Controls.Add(Me.lstResults)
        Me.Picture1.Controls.Add(Me.txtNumber)
        Me.Picture1.Controls.Add(Me.cbSearch)
        Me.Picture1.Controls.Add(Me.Label1)
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Location = New System.Drawing.Point(16, 56)
        Me.Picture1.Name = "Picture1"
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Size = New System.Drawing.Size(417, 273)
        Me.Picture1.TabIndex = 10
        '
        'optEnterNumber
        '
        Me.optEnterNumber.BackColor = System.Drawing.SystemColors.Control
        Me.optEnterNumber.Cursor = System.Windows.Forms.Cursors.Default
        Me.optEnterNumber.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optEnterNumber.Location = New System.Drawing.Point(8, 224)
        Me.optEnterNumber.Name = "optEnterNumber"
        Me.optEnterNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optEnterNumber.Size = New System.Drawing.Size(177, 17)
        Me.optEnterNumber.TabIndex = 5
        Me.optEnterNumber.TabStop = True
        Me.optEnterNumber.Text = "Enter a phone number"
        Me.optEnterNumber.UseVisualStyleBackColor = False
        '
        'optSearchRecord
        '
        Me.optSearchRecord.BackColor = System.Drawing.SystemColors.Control
        Me.optSearchRecord.Cursor = System.Windows.Forms.Cursors.Default
        Me.optSearchRecord.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optSearchRecord.Location = New System.Drawing.Point(8, 8)
        Me.optSearchRecord.Name = "optSearchRecord"
        Me.optSearchRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optSearchRecord.Size = New System.Drawing.Size(321, 17)
        Me.optSearchRecord.TabIndex = 2
        Me.optSearchRecord.TabStop = True
        Me.optSearchRecord.Text = "Search for a division or contact record from WeldaVan CRM"
        Me.optSearchRecord.UseVisualStyleBackColor = False
        '
        'txtCriteria
        '
        Me.txtCriteria.AcceptsReturn = True
        Me.txtCriteria.BackColor = System.Drawing.SystemColors.Window
        Me.txtCriteria.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtCriteria.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtCriteria.Location = New System.Drawing.Point(32, 48)
        Me.txtCriteria.MaxLength = 0
        Me.txtCriteria.Name = "txtCriteria"
        Me.txtCriteria.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtCriteria.Size = New System.Drawing.Size(305, 19)
        Me.txtCriteria.TabIndex = 3
        Me.txtCriteria.Text = "<Enter contact or division name>"
        '
        'lstResults
        '
        Me.lstResults.BackColor = System.Drawing.SystemColors.Window
        Me.lstResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstResults.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstResults.Location = New System.Drawing.Point(32, 80)
        Me.lstResults.Name = "lstResults"
        Me.lstResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstResults.Size = New System.Drawing.Size(305, 121)
        Me.lstResults.TabIndex = 4
        '
        'txtNumber
        '
        Me.txtNumber.AcceptsReturn = True
        Me.txtNumber.BackColor = System.Drawing.SystemColors.Window
        Me.txtNumber.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtNumber.Enabled = False
        Me.txtNumber.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtNumber.Location = New System.Drawing.Point(32, 248)
        Me.txtNumber.MaxLength = 0
        Me.txtNumber.Name = "txtNumber"
        Me.txtNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtNumber.Size = New System.Drawing.Size(305, 19)
        Me.txtNumber.TabIndex = 6
        Me.txtNumber.Text = "<Enter phone number>"
        '
        'cbSearch
        '
        Me.cbSearch.BackColor = System.Drawing.SystemColors.Control
        Me.cbSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.cbSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbSearch.Location = New System.Drawing.Point(344, 48)
        Me.cbSearch.Name = "cbSearch"
        Me.cbSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cbSearch.Size = New System.Drawing.Size(73, 19)
        Me.cbSearch.TabIndex = 0
        Me.cbSearch.TabStop = False
        Me.cbSearch.Text = "&Search"
        Me.cbSearch.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(32, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(185, 17)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Contact or Division name:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(16, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(409, 33)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "You can search for a number from WeldaVan CRM or manually enter a phone numbe" & _
    "r below."
        '
        'frmAddQuickDial
        '
        Me.AcceptButton = Me.cbOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(459, 386)
        Me.Controls.Add(Me.cbCancel)
        Me.Controls.Add(Me.cbOK)
        Me.Controls.Add(Me.Frame1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddQuickDial"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Add New Quick Dial"
        Me.Frame1.ResumeLayout(False)
        Me.Picture1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cbCancel As System.Windows.Forms.Button
    Public WithEvents cbOK As System.Windows.Forms.Button
    Public WithEvents optEnterNumber As System.Windows.Forms.RadioButton
    Public WithEvents optSearchRecord As System.Windows.Forms.RadioButton
    Public WithEvents txtCriteria As System.Windows.Forms.TextBox
    Public WithEvents lstResults As System.Windows.Forms.ListBox
    Public WithEvents txtNumber As System.Windows.Forms.TextBox
    Public WithEvents cbSearch As System.Windows.Forms.Button
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents Picture1 As System.Windows.Forms.Panel
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
#End Region 
End Class
