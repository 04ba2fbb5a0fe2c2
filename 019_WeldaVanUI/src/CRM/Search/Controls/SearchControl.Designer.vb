Namespace CRM.Search.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchControl
    Inherits WeldaVan.UI.CRM.Controls.ContainerWithTitleBarControl

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then components.Dispose()
                If Not _customSearchFactory Is Nothing Then
                    _customSearchFactory.Dispose()
                    _customSearchFactory = Nothing
                End If

                If Not _search Is Nothing Then
                    _search.Dispose()
                    _search = Nothing
                End If

                If Not _selectedSearchType Is Nothing Then
                    _selectedSearchType.Dispose()
                    _selectedSearchType = Nothing
                End If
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchControl))
        Me.cmbSearches = New WeldaVan.UI.Forms.ComboBox()
        Me.txtSearch = New WeldaVan.UI.Forms.TextBox()
        Me.cmbOpCode = New WeldaVan.UI.Forms.ComboBox()
        Me.pbSearch = New System.Windows.Forms.PictureBox()
        Me.pnlSearchBorder = New System.Windows.Forms.Panel()
        CType(Me.pbSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlMain
        '
        Me.pnlMain.Size = New System.Drawing.Size(807, 426)
        '
        'cmbSearches
        '
        Me.cmbSearches.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSearches.BackColor = System.Drawing.Color.White
        Me.cmbSearches.CompatibilityName = Nothing
        Me.cmbSearches.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSearches.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSearches.FormattingEnabled = True
        Me.cmbSearches.FullName = "cmbSearches"
        Me.cmbSearches.Location = New System.Drawing.Point(529, 12)
        Me.cmbSearches.Name = "cmbSearches"
        Me.cmbSearches.Size = New System.Drawing.Size(233, 23)
        Me.cmbSearches.TabIndex = 2
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtSearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtSearch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSearch.CompatibilityName = Nothing
        Me.txtSearch.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearch.FullName = "txtSearch"
        Me.txtSearch.Location = New System.Drawing.Point(529, 12)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(197, 23)
        Me.txtSearch.TabIndex = 3
        Me.txtSearch.WordWrap = False
        '
        'cmbOpCode
        '
        Me.cmbOpCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOpCode.CompatibilityName = Nothing
        Me.cmbOpCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOpCode.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbOpCode.FormattingEnabled = True
        Me.cmbOpCode.FullName = "cmbOpCode"
        Me.cmbOpCode.Location = New System.Drawing.Point(349, 12)
        Me.cmbOpCode.Name = "cmbOpCode"
        Me.cmbOpCode.Size = New System.Drawing.Size(174, 23)
        Me.cmbOpCode.TabIndex = 4
        '
        'pbSearch
        '
        Me.pbSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbSearch.BackColor = System.Drawing.Color.Transparent
        Me.pbSearch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbSearch.Image = CType(resources.GetObject("pbSearch.Image"), System.Drawing.Image)
        Me.pbSearch.Location = New System.Drawing.Point(725, 13)
        Me.pbSearch.Name = "pbSearch"
        Me.pbSearch.Size = New System.Drawing.Size(21, 21)
        Me.pbSearch.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbSearch.TabIndex = 5
        Me.pbSearch.TabStop = False
        '
        'pnlSearchBorder
        '
        Me.pnlSearchBorder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSearchBorder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSearchBorder.Location = New System.Drawing.Point(529, 12)
        Me.pnlSearchBorder.Name = "pnlSearchBorder"
        Me.pnlSearchBorder.Size = New System.Drawing.Size(233, 23)
        Me.pnlSearchBorder.TabIndex = 6
        '
        'SearchControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pbSearch)
        Me.Controls.Add(Me.cmbOpCode)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.cmbSearches)
        Me.Controls.Add(Me.pnlSearchBorder)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "SearchControl"
        Me.Size = New System.Drawing.Size(807, 484)
        Me.Controls.SetChildIndex(Me.pnlMain, 0)
        Me.Controls.SetChildIndex(Me.pnlSearchBorder, 0)
        Me.Controls.SetChildIndex(Me.cmbSearches, 0)
        Me.Controls.SetChildIndex(Me.txtSearch, 0)
        Me.Controls.SetChildIndex(Me.cmbOpCode, 0)
        Me.Controls.SetChildIndex(Me.pbSearch, 0)
        CType(Me.pbSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbSearches As WeldaVan.UI.Forms.ComboBox
    Friend WithEvents txtSearch As WeldaVan.UI.Forms.TextBox
    Friend WithEvents cmbOpCode As WeldaVan.UI.Forms.ComboBox
    Friend WithEvents pbSearch As System.Windows.Forms.PictureBox
    Friend WithEvents pnlSearchBorder As System.Windows.Forms.Panel
End Class
End Namespace
