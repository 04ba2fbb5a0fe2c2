' A list row that shows one plugin's name, description and version change, with a checkbox for
' choosing whether to install it. Assigning Plugin fills the labels and sets the checkbox, and
' every checkbox change is re-raised as this control's CheckedChanged with the row as sender. The
' row docks to the top of its parent and resizes itself whenever its width or the description's
' text or visibility changes.
Imports WeldaVan.UI.Resources
Imports WeldaVan.CrmCore.Application

Public Class PluginListItem

    Public Event CheckedChanged As EventHandler
    Public ReadOnly Property Checked As Boolean
        Get
            Return chkInstall.Checked
        End Get
    End Property

    Private _plugin As PluginManager.Plugin
    Public Property Plugin As PluginManager.Plugin
        Get
            Return _plugin
        End Get
        Set(value As PluginManager.Plugin)

            _plugin = value
            lblPluginName.Text = Plugin.Name

            If String.IsNullOrWhiteSpace(Plugin.Description) Then
                lblDescription.Text = "No description available for this plugin."
            Else
                lblDescription.Text = Plugin.Description
            End If

            If Plugin.IsRequired Then
                ' Required plugins get no checkbox or "new" marker, and the name panel gets a
                ' one-pixel left padding instead.
                chkInstall.Visible = Not Plugin.IsRequired
                If Plugin.IsRequired Then
                    lblNew.Visible = False
                    pnlPluginName.Padding = New Padding(1, 0, 0, 0)
                End If
            Else
                ' This assignment can raise CheckedChanged while the property is being set.
                chkInstall.Checked = Plugin.IsNew OrElse Plugin.RunOptional
                lblNew.Visible = Plugin.IsNew
            End If

            If Plugin.IsValid Then
                lblVersion.Text = "(Already Installed)"
                Return
            Else
                ' A current version of "-1" means not installed, so "-1" and target "2.0" show
                ' "(Not installed → 2.0)".
                Dim version As String = If(Plugin.CurrentVersion = "-1", "Not installed", Plugin.CurrentVersion)
                lblVersion.Text = String.Format("({0} → {1})", version, Plugin.TargetVersion)
            End If

        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Me.Dock = DockStyle.Top

    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        MyBase.OnParentChanged(e)
        ' Each newly parented row moves to the front of the z-order, which places it below the
        ' rows already docked to the top.
        If Me.Parent IsNot Nothing Then BringToFront()
    End Sub

    Private Sub lblDescription_TextChanged(sender As Object, e As EventArgs) Handles lblDescription.TextChanged
        SizeElements()
    End Sub

    Private Sub PluginListItem_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        SizeElements()
    End Sub

    Private Sub pbToggle_Click(sender As Object, e As EventArgs) Handles pbToggle.Click

        If lblDescription.Visible Then
            lblDescription.Visible = False
            pbToggle.Image = PSCRM10.icons_dialog_down_10_down_png
        Else
            lblDescription.Visible = True
            pbToggle.Image = PSCRM10.icons_dialog_up_10_up_png
        End If

        SizeElements()

    End Sub

    Private Sub SizeElements()

        ' Limiting the description to the row width makes it wrap, and a height of 0 leaves its
        ' height unlimited.
        lblDescription.MaximumSize = New Size(Me.Width, 0)

        If lblDescription.Visible Then
            ' The 5 pixels are a margin below the row's visible content.
            Me.Height = lblDescription.Height + pnlPluginName.Height + 5
        Else
            Me.Height = pnlPluginName.Height + 5
        End If

    End Sub

    Private Sub lbl_Click(sender As Object, e As EventArgs) Handles lblPluginName.Click, lblVersion.Click
        chkInstall.Checked = Not chkInstall.Checked
    End Sub

    Private Sub chkInstall_CheckedChanged(sender As Object, e As EventArgs) Handles chkInstall.CheckedChanged
        RaiseEvent CheckedChanged(Me, e)
    End Sub

End Class
