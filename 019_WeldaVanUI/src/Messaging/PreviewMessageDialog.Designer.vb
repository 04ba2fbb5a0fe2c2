Imports System.ComponentModel
Namespace Messaging
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PreviewMessageDialog
    Inherits WeldaVan.UI.Forms.BaseForm

    'Form overrides dispose to clean up the component list.
    <DebuggerNonUserCode()> _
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
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.webBrowser = New System.Windows.Forms.WebBrowser()
        Me.pctMessage = New System.Windows.Forms.PictureBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.pbNext = New WeldaVan.UI.Forms.PictureBox()
        Me.pbLast = New WeldaVan.UI.Forms.PictureBox()
        Me.pbPrev = New WeldaVan.UI.Forms.PictureBox()
        Me.pbFirst = New WeldaVan.UI.Forms.PictureBox()
        CType(Me.pctMessage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbNext, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbLast, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbPrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbFirst, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(737, 596)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 24)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "&Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'webBrowser
        '
        Me.webBrowser.AllowNavigation = False
        Me.webBrowser.AllowWebBrowserDrop = False
        Me.webBrowser.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.webBrowser.IsWebBrowserContextMenuEnabled = False
        Me.webBrowser.Location = New System.Drawing.Point(12, 50)
        Me.webBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webBrowser.Name = "webBrowser"
        Me.webBrowser.ScriptErrorsSuppressed = True
        Me.webBrowser.Size = New System.Drawing.Size(800, 540)
        Me.webBrowser.TabIndex = 4
        Me.webBrowser.WebBrowserShortcutsEnabled = False
        '
        'pctMessage
        '
        Me.pctMessage.Image = Global.WeldaVan.UI.My.Resources.Resources.PreviewMessage32
        Me.pctMessage.Location = New System.Drawing.Point(12, 12)
        Me.pctMessage.Name = "pctMessage"
        Me.pctMessage.Size = New System.Drawing.Size(32, 32)
        Me.pctMessage.TabIndex = 5
        Me.pctMessage.TabStop = False
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.Location = New System.Drawing.Point(50, 12)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(555, 32)
        Me.lblInfo.TabIndex = 6
        Me.lblInfo.Text = "This is a preview of what your message should look like when it is sent. Please b" & _
            "e aware that this is just a preview and some mail clients may display it differen" & _
            "tly."
        '
        'pbNext
        '
        Me.pbNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbNext.CompatibilityName = Nothing
        Me.pbNext.FullName = "PictureBox1"
        Me.pbNext.Location = New System.Drawing.Point(742, 12)
        Me.pbNext.Name = "pbNext"
        Me.pbNext.Size = New System.Drawing.Size(32, 32)
        Me.pbNext.TabIndex = 7
        Me.pbNext.TabStop = False
        Me.pbNext.Visible = False
        '
        'pbLast
        '
        Me.pbLast.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbLast.CompatibilityName = Nothing
        Me.pbLast.FullName = "PictureBox1"
        Me.pbLast.Location = New System.Drawing.Point(780, 12)
        Me.pbLast.Name = "pbLast"
        Me.pbLast.Size = New System.Drawing.Size(32, 32)
        Me.pbLast.TabIndex = 8
        Me.pbLast.TabStop = False
        Me.pbLast.Visible = False
        '
        'pbPrev
        '
        Me.pbPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbPrev.CompatibilityName = Nothing
        Me.pbPrev.FullName = "PictureBox1"
        Me.pbPrev.Location = New System.Drawing.Point(704, 12)
        Me.pbPrev.Name = "pbPrev"
        Me.pbPrev.Size = New System.Drawing.Size(32, 32)
        Me.pbPrev.TabIndex = 9
        Me.pbPrev.TabStop = False
        Me.pbPrev.Visible = False
        '
        'pbFirst
        '
        Me.pbFirst.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbFirst.CompatibilityName = Nothing
        Me.pbFirst.FullName = "PictureBox1"
        Me.pbFirst.Location = New System.Drawing.Point(666, 12)
        Me.pbFirst.Name = "pbFirst"
        Me.pbFirst.Size = New System.Drawing.Size(32, 32)
        Me.pbFirst.TabIndex = 10
        Me.pbFirst.TabStop = False
        Me.pbFirst.Visible = False
        '
        'PreviewMessageDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(824, 632)
        Me.Controls.Add(Me.pbFirst)
        Me.Controls.Add(Me.pbPrev)
        Me.Controls.Add(Me.pbLast)
        Me.Controls.Add(Me.pbNext)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.pctMessage)
        Me.Controls.Add(Me.webBrowser)
        Me.Controls.Add(Me.btnClose)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinimumSize = New System.Drawing.Size(530, 349)
        Me.Name = "PreviewMessageDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Message Preview"
        CType(Me.pctMessage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbNext, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbLast, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbPrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbFirst, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents webBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents pctMessage As System.Windows.Forms.PictureBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents pbNext As WeldaVan.UI.Forms.PictureBox
    Friend WithEvents pbLast As WeldaVan.UI.Forms.PictureBox
    Friend WithEvents pbPrev As WeldaVan.UI.Forms.PictureBox
    Friend WithEvents pbFirst As WeldaVan.UI.Forms.PictureBox
End Class
End Namespace
