<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DivisionSearch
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DivisionSearch))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboAccMgr = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.cboOpCo = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RdoNewCompany = New System.Windows.Forms.RadioButton()
        Me.RdoExistingCompany = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboCompType = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDivname = New System.Windows.Forms.TextBox()
        Me.scMain = New WeldaVan.UI.CRM.Search.Controls.SearchControl()
        Me.GroupBox1.SuspendLayout
        Me.SuspendLayout
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left),System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cboAccMgr)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.btnCreate)
        Me.GroupBox1.Controls.Add(Me.cboOpCo)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.RdoNewCompany)
        Me.GroupBox1.Controls.Add(Me.RdoExistingCompany)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.cboCompType)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtDivname)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 475)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(735, 92)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = false
        Me.GroupBox1.Text = "New Record"
        '
        'cboAccMgr
        '
        Me.cboAccMgr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAccMgr.FormattingEnabled = true
        Me.cboAccMgr.Location = New System.Drawing.Point(364, 66)
        Me.cboAccMgr.Name = "cboAccMgr"
        Me.cboAccMgr.Size = New System.Drawing.Size(121, 21)
        Me.cboAccMgr.TabIndex = 17
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Location = New System.Drawing.Point(263, 69)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(95, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Account Manager:"
        '
        'btnCreate
        '
        Me.btnCreate.Location = New System.Drawing.Point(504, 41)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(75, 23)
        Me.btnCreate.TabIndex = 15
        Me.btnCreate.Text = "Create"
        Me.btnCreate.UseVisualStyleBackColor = true
        '
        'cboOpCo
        '
        Me.cboOpCo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOpCo.FormattingEnabled = true
        Me.cboOpCo.Location = New System.Drawing.Point(364, 43)
        Me.cboOpCo.Name = "cboOpCo"
        Me.cboOpCo.Size = New System.Drawing.Size(121, 21)
        Me.cboOpCo.TabIndex = 14
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(255, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Operating Company:"
        '
        'RdoNewCompany
        '
        Me.RdoNewCompany.AutoSize = true
        Me.RdoNewCompany.Checked = true
        Me.RdoNewCompany.Location = New System.Drawing.Point(11, 20)
        Me.RdoNewCompany.Name = "RdoNewCompany"
        Me.RdoNewCompany.Size = New System.Drawing.Size(134, 17)
        Me.RdoNewCompany.TabIndex = 12
        Me.RdoNewCompany.TabStop = true
        Me.RdoNewCompany.Text = "Create a new company"
        Me.RdoNewCompany.UseVisualStyleBackColor = true
        '
        'RdoExistingCompany
        '
        Me.RdoExistingCompany.AutoSize = true
        Me.RdoExistingCompany.Location = New System.Drawing.Point(11, 69)
        Me.RdoExistingCompany.Name = "RdoExistingCompany"
        Me.RdoExistingCompany.Size = New System.Drawing.Size(143, 17)
        Me.RdoExistingCompany.TabIndex = 11
        Me.RdoExistingCompany.Text = "Use an existing company"
        Me.RdoExistingCompany.UseVisualStyleBackColor = true
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(8, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Company Type:"
        '
        'cboCompType
        '
        Me.cboCompType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCompType.FormattingEnabled = true
        Me.cboCompType.Location = New System.Drawing.Point(95, 43)
        Me.cboCompType.Name = "cboCompType"
        Me.cboCompType.Size = New System.Drawing.Size(121, 21)
        Me.cboCompType.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(280, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Division Name:"
        '
        'txtDivname
        '
        Me.txtDivname.Location = New System.Drawing.Point(364, 19)
        Me.txtDivname.Name = "txtDivname"
        Me.txtDivname.Size = New System.Drawing.Size(215, 20)
        Me.txtDivname.TabIndex = 7
        '
        'scMain
        '
        Me.scMain.BackColor = System.Drawing.Color.White
        Me.scMain.CompatibilityName = Nothing
        Me.scMain.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.scMain.FullName = "SearchControl"
        Me.scMain.IsBaseControl = true
        Me.scMain.Location = New System.Drawing.Point(-2, 0)
        Me.scMain.MultiSelect = false
        Me.scMain.Name = "scMain"
        Me.scMain.ParentHandle = 0
        Me.scMain.Size = New System.Drawing.Size(762, 469)
        Me.scMain.TabIndex = 8
        '
        'DivisionSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(759, 570)
        Me.Controls.Add(Me.scMain)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.Name = "DivisionSearch"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Please choose a CRM division to link to this record:"
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox1.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cboOpCo As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RdoNewCompany As System.Windows.Forms.RadioButton
    Friend WithEvents RdoExistingCompany As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboCompType As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDivname As System.Windows.Forms.TextBox
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboAccMgr As System.Windows.Forms.ComboBox
    Friend WithEvents scMain As WeldaVan.UI.CRM.Search.Controls.SearchControl
End Class
