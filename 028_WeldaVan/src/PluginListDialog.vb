Imports WeldaVan.CrmCore.Application.PluginManager
Imports WeldaVan.Database
Imports WeldaVan.UI.ErrorHandler

''' <summary>
''' A form for showing a list of plugins and allowing the user to check ones
''' they want to install
''' </summary>
Friend Class PluginListDialog
    Inherits UI.Forms.BaseForm

    ''' <summary>
    ''' Gets the collection of plugins which the user wants to install
    ''' </summary>
    ''' <value>An enumerable list of plugins</value>
    ''' <returns>A list of plugins</returns>
    Public ReadOnly Property PluginsToInstall() As IEnumerable(Of Plugin)
        Get
            Dim toRet As New List(Of Plugin)
            ' Required plugins are always included, whatever their checked state.
            toRet.AddRange(From c As PluginListItem In pnlRequired.Controls.OfType(Of PluginListItem)() Select c.Plugin)
            toRet.AddRange(From c As PluginListItem In pnlOptional.Controls.OfType(Of PluginListItem)() Where c.Checked Select c.Plugin)
            Return toRet
        End Get
    End Property

    Public Property Skip As Boolean = False

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler MouseEnter, Sub() scrollContainer.Focus()
    End Sub

    Public Sub New(ByVal isAdmin As Boolean)
        Me.New()
        ' The skip link is shown only to administrators.
        llblSkip.Visible = isAdmin
    End Sub

    ''' <summary>
    ''' Initializes the list of plugins, sorting by required/optional and
    ''' placing them in the apporpiate panels.
    ''' </summary>
    ''' <param name="toInstall">The plugins which should be displayed</param>
    Public Sub SetPlugins(ByVal toInstall As IEnumerable(Of Plugin))
        For Each item In toInstall
            Dim newItem As PluginListItem = New PluginListItem()
            AddHandler newItem.CheckedChanged, AddressOf PluginListItem_CheckedChanged
            newItem.Plugin = item

            If item.IsRequired Then
                pnlRequired.Controls.Add(newItem)
            Else
                pnlOptional.Controls.Add(newItem)
            End If
        Next

        ' Each section panel already holds its header panel, so a count below 2 means no plugin of
        ' that kind was added and the empty section is hidden.
        If pnlRequired.Controls.Count() < 2 Then pnlRequired.Visible = False
        If pnlOptional.Controls.Count() < 2 Then pnlOptional.Visible = False

        ' Run once so the button text matches the initial state before any box is toggled.
        PluginListItem_CheckedChanged(Me, EventArgs.Empty)
    End Sub

#Region "Helper Methods"

    ''' <summary>
    ''' When a plugin is checked, change the install button according to whether
    ''' we can install right now or not
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub PluginListItem_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim plugsToInstall As IEnumerable(Of Plugin) = PluginsToInstall
        ' With nothing to install, or only valid plugins, there is nothing to install, so the
        ' button just continues.
        If Not plugsToInstall.Any() OrElse plugsToInstall.All(Function(p As Plugin) p.IsValid) Then
            btnInstall.Text = "Continue"
        Else
            btnInstall.Text = "Install"
        End If
    End Sub

    Private Sub btnInstall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnInstall.Click
        Try
            ' Persist user's optional plugin decisions
            Dim userId As String = App.SharedInstance.GetUserID()

            ' Every optional plugin is saved for this user, unchecked ones as "0", so a later run
            ' overwrites the earlier choice.
            For Each pluginItem As PluginListItem In pnlOptional.Controls.OfType(Of PluginListItem)()
                App.SharedInstance.GetConnectionFactory.GetConnectionManager().ExecuteNonQuery(
                "INSERT INTO dba.system_crmpluginchoice(pluginid, userid, run) " &
                "ON EXISTING UPDATE VALUES (?, ?, ?)",
                pluginItem.Plugin.PluginId,
                userId,
                If(pluginItem.Checked, "1", "0"))
            Next
            Dim plugsToInstall As IEnumerable(Of Plugin) = PluginsToInstall
            ' Only this path closes with OK; after InstallPlugins or an error the result falls
            ' through to Abort.
            If Not plugsToInstall.Any() OrElse plugsToInstall.All(Function(p As Plugin) p.IsValid) Then
                DialogResult = Windows.Forms.DialogResult.OK
                Exit Sub
            Else
                Utility.CreateProfileClient().InstallPlugins()
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
        DialogResult = Windows.Forms.DialogResult.Abort
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
         DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub llblSkip_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles llblSkip.LinkClicked
        Skip = True
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub PluginListDialog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim visibleRequired = From c As Control In pnlRequired.Controls.Cast(Of Object)() Where c.Visible
        Dim visibleOptional = From c As Control In pnlOptional.Controls.Cast(Of Object)() Where c.Visible
        ' Height starts at 110 and adds each visible child, headers included; hidden sections add
        ' nothing. Two 54-pixel headers give 218, which is raised to the 325 minimum.
        Dim sumRequired As Integer = 110
        For Each c As Control In visibleRequired
            sumRequired += c.Height
        Next
        For Each c As Control In visibleOptional
            sumRequired += c.Height
        Next
        If sumRequired > Me.MinimumSize.Height Then
            ' Capped at 510; the scroll container handles any overflow.
            If sumRequired > 510 Then sumRequired = 510
        Else
            sumRequired = Me.MinimumSize.Height
        End If

        Height = sumRequired
    End Sub

#End Region

End Class
