<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RunTestsPage
    Inherits WeldaVan.UI.Forms.InteriorWizardPage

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
        Dim ListViewGroup1 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Something", System.Windows.Forms.HorizontalAlignment.Left)
        Dim ListViewGroup2 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Test 2", System.Windows.Forms.HorizontalAlignment.Left)
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 1", 2)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 2", 1)
        Dim ListViewItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("This is test number 3", 0)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RunTestsPage))
        Me.lvMain = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.m_headerPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'm_headerPanel
        '
        Me.m_headerPanel.Size = New System.Drawing.Size(769, 58)
        '
        'm_subtitleLabel
        '
        Me.m_subtitleLabel.Size = New System.Drawing.Size(661, 26)
        Me.m_subtitleLabel.Text = "This section will validate the settings for the Automation Manager, Automation Se" & _
    "rvice and any loaded Automation Extensions."
        '
        'm_titleLabel
        '
        Me.m_titleLabel.Size = New System.Drawing.Size(682, 13)
        Me.m_titleLabel.Text = "Perform Validate"
        '
        'lvMain
        '
        Me.lvMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvMain.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        ListViewGroup1.Header = "Something"
        ListViewGroup1.Name = "Test"
        ListViewGroup2.Header = "Test 2"
        ListViewGroup2.Name = "Test12"
        Me.lvMain.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {ListViewGroup1, ListViewGroup2})
        ListViewItem1.Group = ListViewGroup1
        ListViewItem2.Group = ListViewGroup2
        ListViewItem3.Group = ListViewGroup2
        Me.lvMain.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2, ListViewItem3})
        Me.lvMain.LargeImageList = Me.ImageList1
        Me.lvMain.Location = New System.Drawing.Point(15, 64)
        Me.lvMain.Name = "lvMain"
        Me.lvMain.Size = New System.Drawing.Size(741, 472)
        Me.lvMain.SmallImageList = Me.ImageList1
        Me.lvMain.TabIndex = 2
        Me.lvMain.UseCompatibleStateImageBehavior = False
        Me.lvMain.View = System.Windows.Forms.View.Details
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "notepad_clock_32.png")
        Me.ImageList1.Images.SetKeyName(1, "ok_32.png")
        Me.ImageList1.Images.SetKeyName(2, "close_a_32.png")
        Me.ImageList1.Images.SetKeyName(3, "help_32.png")
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Validation test"
        Me.ColumnHeader1.Width = 542
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Result"
        Me.ColumnHeader2.Width = 180
        '
        'RunTestsPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvMain)
        Me.Name = "RunTestsPage"
        Me.Size = New System.Drawing.Size(769, 548)
        Me.Controls.SetChildIndex(Me.lvMain, 0)
        Me.Controls.SetChildIndex(Me.m_headerPanel, 0)
        Me.m_headerPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvMain As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader

End Class
