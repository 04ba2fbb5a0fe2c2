' Provides a backstage-style menu panel for the CRM host, built on Telerik page views and Sybase
' DataWindow export types. It shows the signed-in user's licences, connection and version, and
' lists the operating companies. It also offers export, print, share, accounts-connection and
' plugin actions for the CRM window that is currently selected. Assigning ClientInfo fills the
' profile and preference widgets through Init. The constructor styles the page strip and fills the
' export lists, and OnVisibleChanged refreshes the record-dependent labels and the company rows
' each time the panel is shown. Most actions hide the panel, then delegate to CRM.SelectedWindow,
' CRM.ProcessAction or Process.Start with URLs built from the installation's 365 domain.
Imports System.ComponentModel
Imports WeldaVan.BusinessObjects.Core
Imports WeldaVan.Configuration
Imports WeldaVan.CrmCore.Application
Imports WeldaVan.STS
Imports WeldaVan.UI
Imports WeldaVan.UI.Resources.PSCRM32
Imports Sybase.DataWindow

Namespace CrmCore.UI
Friend Class BackstageViewMenu

#Region " Properties "
    Dim _clientInfo As ClientInfo
    ''' <summary>
    ''' Only a non-Nothing value runs Init, so assigning Nothing clears the field but leaves the
    ''' labels showing the previous user.
    ''' </summary>
    Public Property ClientInfo() As ClientInfo
        Get
            Return _clientInfo
        End Get
        Set(ByVal value As ClientInfo)
            _clientInfo = value

            If value IsNot Nothing Then Init()
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the profile section from ClientInfo. Any exception goes to ExceptionManager instead
    ''' of reaching the code that set the property.
    ''' </summary>
    Private Sub Init()
        Try
            _loaded = True
            ' Cleared first because each licence appends its code with a trailing space; for
            ' example, CRM and EPM licences give "CRM EPM ".
            Me.lblLicensedProducts.Text = ""

            If Me.ClientInfo.Licences.CRMUser Then Me.lblLicensedProducts.Text &= "CRM "
            If Me.ClientInfo.Licences.CMSUser Then Me.lblLicensedProducts.Text &= "CMS "
            If Me.ClientInfo.Licences.ProductManager Then Me.lblLicensedProducts.Text &= "EPM "
            Me.lblConnectedTo.Text = "Connected to " & _clientInfo.Database.DataProfileDesc
            Me.lblPublisher.Text = _clientInfo.Database.Publisher
            Me.lblVersion.Text = FormatVersionNumber(CRM.CrmVersion)

            Me.lblUsername.Text = _clientInfo.Name
            Me.lblEmail.Text = _clientInfo.Email
            ' The avatar is loaded from the profile-picture handler on the my. subdomain of the
            ' installation's 365 domain, keyed by the user's contact number and sized 32 by 32.
            Me.pbAvatar.ImageLocation = "https://my." & App.SharedInstance.GetInstallation().Get365Domain & "/ProfilePicture.ashx?width=32&height=32&contno=" & _
                _clientInfo.Contno

            Using p As New AppProfile(App.SharedInstance)
                ' Settings are stored as "1"/"0" strings, so anything other than exactly "1",
                ' including the "0" default for a missing entry, reads as off.
                Me.tglSpellCheck.Value = "1".Equals(p.GetProfileSetting("Preferences", "AutoSpellCheckEnabled", "0"))
                ' Unlike spell check, which is a profile setting, this preference is a database
                ' setting keyed by the current publisher.
                Me.tglStartAccountsConnected.Value = "1".Equals(p.GetDatabaseSetting(App.SharedInstance.GetPublisher(), "Preferences", "StartAccountsConnected", "0"))

                ' The accounts status area starts out matching the saved preference.
                ' SetAccountsConnected is Friend, so other code in the assembly can update it
                ' later.
                Me.SetAccountsConnected(Me.tglStartAccountsConnected.Value)
            End Using
            _loaded = True

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

#Region "Constructor"
    Sub New()
        InitializeComponent()

        ' DesignMode is not yet reliable inside a constructor, so LicenseManager.UsageMode is
        ' checked as well before touching runtime-only objects such as CrmHostForm.Instance.
        If Not Me.DesignMode AndAlso LicenseManager.UsageMode <> LicenseUsageMode.Designtime Then
            Dim rpvBackstage = DirectCast(Me.rpvPages.ViewElement, Telerik.WinControls.UI.RadPageViewBackstageElement)
            ' Attached before the separator is inserted below, so that insertion and any later
            ' ones are styled by InitPageItem through PageView_ChildrenChanged.
            AddHandler rpvBackstage.ItemContainer.ItemLayout.ChildrenChanged, AddressOf PageView_ChildrenChanged

            DirectCast(Me.rpvPages.GetChildAt(0).GetChildAt(0), Telerik.WinControls.UI.StripViewItemContainer).BackColor = CrmHostForm.Instance.CurrentTheme.HighlightBackgroundColour

            ' A disabled item capped at 100 by 1 pixels acts as a thin separator line among the
            ' page tabs.
            Dim c As Telerik.WinControls.UI.RadPageViewStripItem = New Telerik.WinControls.UI.RadPageViewStripItem()
            c.MaxSize = New Size(100, 1)
            c.BackColor = Color.AliceBlue
            c.Enabled = False
            c.FillPadding = New Padding(22, 0, 22, 0)
            c.Margin = New Padding(0, 10, 0, 10)

            ' Items that already exist get styled directly, because ChildrenChanged reports only
            ' later insertions.
            For Each child As Telerik.WinControls.UI.RadPageViewStripItem In rpvBackstage.ItemContainer.ItemLayout.Children
                InitPageItem(child)
            Next

            ' Placed before the last three items; for example, with eight items it goes in at
            ' index 5. At least three items must exist.
            rpvBackstage.ItemContainer.ItemLayout.Children.Insert(rpvBackstage.ItemContainer.ItemLayout.Children.Count - 3, c)

            PopulateSendTo()
            PopulateSaveAs()

            ' Lists must already be populated. Index 0 is the Save As path, both in
            ' lstExportMethod_SelectedIndexChanged and in btnExport_Click.
            Me.lstExportMethod.SelectedIndex = 0
            Me.lstSaveAs.SelectedIndex = 0
            Me.lstSendTo.SelectedIndex = 0
        End If

        ' Applied outside the designer guard, so it also takes effect at design time.
        rpvPages.BackColor = WeldaVan.UI.Config.ActiveTheme.BackgroundColour
    End Sub

    Dim _loaded As Boolean

    ''' <summary>
    ''' One font instance is reused by every operating-company code label, so rebuilding the rows on
    ''' each show creates no new fonts.
    ''' </summary>
    Private ReadOnly _opcoCodeFont As Font = New Font("Segoe UI Semibold", 9.75F, System.Drawing.FontStyle.Bold)

    ''' <summary>
    ''' In design mode this returns before the base call, so VisibleChanged is not raised there.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As System.EventArgs)
        If Me.DesignMode Then Return
        If LicenseManager.UsageMode = LicenseUsageMode.Designtime Then Return

        MyBase.OnVisibleChanged(e)

        Try
            If Me.Visible Then
                If CRM.SelectedWindow IsNot Nothing Then
                    Me.lblExportRecord.Text = CRM.SelectedWindow.Text
                    Me.lblPrintRecord.Text = CRM.SelectedWindow.Text
                    Me.lblShareRecord.Text = CRM.SelectedWindow.Text
                    If CRM.SelectedWindow.IsDetail Then
                        ' Item 0 of lstShare is permanent. "Get a Link" at index 1 exists only
                        ' while the selected window is a detail, because its handler reads
                        ' Detail.DataSourceName and ObjectId.
                        If Me.lstShare.Items.Count = 1 Then
                            Me.lstShare.Items.Add("Get a Link")
                        End If
                    Else
                        If Me.lstShare.Items.Count <> 1 Then
                            Me.lstShare.Items.RemoveAt(1)
                        End If
                    End If
                Else
                    If Me.lstShare.Items.Count <> 1 Then
                        Me.lstShare.Items.RemoveAt(1)
                    End If
                End If

                ' Disposing a child control removes it from its parent's collection, so always
                ' taking index 0 drains pnlOpcos.
                Do While Me.pnlOpcos.Controls.Count > 0
                    Me.pnlOpcos.Controls(0).Dispose()
                Loop
                Me.pnlOpcos.Controls.Clear()

                ' Each company becomes a 35-pixel row docked to the top, with its code in a fixed
                ' 31-pixel left label and its description filling the rest.
                For Each opco As OperatingCompany In App.SharedInstance.GetPsSystem().GetOperatingCompanies()
                    Dim pnl As Panel = New Panel()
                    pnl.Height = 35
                    pnl.Dock = DockStyle.Top
                    Dim codeLabel As Label = New Label()
                    codeLabel.AutoSize = False
                    codeLabel.TextAlign = ContentAlignment.MiddleLeft
                    codeLabel.Padding = New Padding(5, 0, 0, 0)
                    codeLabel.Dock = DockStyle.Left
                    codeLabel.Width = 31
                    codeLabel.Text = opco.Code
                    codeLabel.Font = _opcoCodeFont

                    Dim descriptionLabel As Label = New Label()
                    descriptionLabel.Dock = DockStyle.Fill
                    descriptionLabel.AutoSize = False
                    descriptionLabel.TextAlign = ContentAlignment.MiddleLeft
                    descriptionLabel.Text = opco.Description

                    ' The Fill label is added before the Left label so that the code docks first
                    ' and the description takes the remaining width.
                    pnl.Controls.Add(descriptionLabel)
                    pnl.Controls.Add(codeLabel)
                    pnlOpcos.Controls.Add(pnl)
                    ' With top docking, sending each new row to the back places it below the
                    ' earlier rows, keeping the order of GetOperatingCompanies from top to bottom.
                    pnl.SendToBack()
                Next
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The hover handlers read the current theme when the mouse moves, so a theme change shows up
    ''' on the next enter or leave.
    ''' </summary>
    Private Sub InitPageItem(ByVal child As Telerik.WinControls.UI.RadPageViewStripItem)

        child.ForeColor = CrmHostForm.Instance.CurrentTheme.HighlightForegroundColour
        child.Font = New Font(Me.Font.FontFamily, 9)
        Dim defaultLeftPadding = 20
        Dim defaultTopBottomPadding = 12
        child.Padding = New Padding(defaultLeftPadding, defaultTopBottomPadding, 0, defaultTopBottomPadding)

        AddHandler child.MouseEnter, Sub() child.ForeColor = CrmHostForm.Instance.CurrentTheme.HighlightHoverForegroundColour
        AddHandler child.MouseLeave, Sub() child.ForeColor = CrmHostForm.Instance.CurrentTheme.HighlightForegroundColour
    End Sub

    Private Sub PageView_ChildrenChanged(ByVal sender As Object, ByVal e As Telerik.WinControls.ChildrenChangedEventArgs)

        ' Only insertions are styled. The cast assumes every inserted child is a
        ' RadPageViewStripItem.
        If e.ChangeOperation = Telerik.WinControls.ItemsChangeOperation.Inserted Then
            InitPageItem(CType(e.Child, Telerik.WinControls.UI.RadPageViewStripItem))
        End If
    End Sub
#End Region

    Private Sub pbBackButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbBackButton.MouseEnter
        ' Replaces the image with a greyed copy of itself; MouseLeave restores the original from
        ' resources rather than undoing the copy.
        pbBackButton.Image = System.Windows.Forms.ToolStripRenderer.CreateDisabledImage(pbBackButton.Image)
    End Sub

    Private Sub pbBackButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbBackButton.MouseLeave
        pbBackButton.Image = Global.WeldaVan.CrmCore.Resources.Resources.Backstage_Back
    End Sub

    ''' <summary>
    ''' Index 0 means Save As and any other index means Send To, matching the branch in
    ''' btnExport_Click.
    ''' </summary>
    Private Sub lstExportMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstExportMethod.SelectedIndexChanged
        If lstExportMethod.SelectedIndex = 0 Then
            pnlSaveAs.Visible = True
            pnlSendTo.Visible = False
        Else
            pnlSaveAs.Visible = False
            pnlSendTo.Visible = True
        End If
    End Sub

    Private Sub pbBackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbBackButton.Click
        Me.Visible = False
    End Sub

    Private Sub btnAboutCRM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAboutCRM.Click
        Using d = New AboutDialog
            d.ShowDialog(Me.FindForm())
        End Using
    End Sub

    ''' <summary>
    ''' Both this link and llblAboutMe open the same About page.
    ''' </summary>
    Private Sub llblChangePhoto_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblChangePhoto.LinkClicked
        Process.Start("https://my." & App.SharedInstance.GetInstallation().Get365Domain & "/About.aspx")
    End Sub

    Private Sub llblAboutMe_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAboutMe.LinkClicked
        Process.Start("https://my." & App.SharedInstance.GetInstallation().Get365Domain & "/About.aspx")
    End Sub

    ''' <summary>
    ''' The second argument to the logout action is "false" for sign-out and "true" for switching
    ''' account.
    ''' </summary>
    Private Sub llblSignOut_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblSignOut.LinkClicked
        Me.Visible = False
        CRM.DoAction("logout", "false")
    End Sub

    Private Sub llblSwitchAccount_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblSwitchAccount.LinkClicked
        Me.Visible = False
        CRM.DoAction("logout", "true")
    End Sub

    Private Sub llblLicensedModules_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblLicensedModules.LinkClicked
        ' Opens the d_list_modules DataWindow in a w_popup_dwinfo window, with a title and a
        ' message.
        CRM.OpenWindow("d_list_modules", "Licensed System Modules", "Below are the list of licensed modules for your system:", "w_popup_dwinfo")
    End Sub

    Private Sub llblLoadedPlugins_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles llblLoadedPlugins.LinkClicked
        Try
            Dim dialog As Integration.LoadedPluginsForm = New Integration.LoadedPluginsForm()
            dialog.SetEventManager(CrmHostForm.Instance.GetEventManager())
            dialog.ShowDialog(WeldaVan.UI.Config.ParentForm)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnAboutUpdates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAboutUpdates.Click
        Process.Start("https://help." & App.SharedInstance.GetInstallation().Get365Domain)
    End Sub

    ''' <summary>
    ''' The panel is hidden before exporting, and it stays closed if the export fails; the error
    ''' goes to ExceptionManager.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Me.Visible = False
        Try
            If lstExportMethod.SelectedIndex = 0 Then
                ' The chosen item's Action string is a numeric value, and Enum.Parse accepts
                ' numeric strings, so "24" yields the DwSaveAsType member whose value is 24.
                Dim saveasType As DwSaveAsType = CType([Enum].Parse(GetType(DwSaveAsType), DirectCast(Me.lstSaveAs.SelectedItem, CustomListBox.ListItem).Action), DwSaveAsType)
                CRM.SelectedWindow.Export(saveasType)
            Else
                Dim sendtoType As FileSaveAsType
                Dim selectedAction As String
                selectedAction = DirectCast(Me.lstSendTo.SelectedItem, CustomListBox.ListItem).Action
                ' Unknown actions fall back to the same type as the raw-data entry.
                Select Case selectedAction
                    Case "ue_sendtoexcelasdata"
                        sendtoType = CType(20, FileSaveAsType)
                    Case "ue_sendtoexcelasdisplay"
                        sendtoType = CType(14, FileSaveAsType)
                    Case Else
                        sendtoType = CType(20, FileSaveAsType)
                End Select
                CRM.SelectedWindow.SendTo(sendtoType, Enumerations.SendToApplication.Default)
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Entry order matters, because the constructor selects index 0, which makes the first entry
    ''' the default.
    ''' </summary>
    Private Sub PopulateSaveAs()
        Me.lstSaveAs.AddItem("Excel (.xls)", "18", icons_general_export_32_export_excel_png)
        Me.lstSaveAs.AddItem("Excel (.xlsx)", "24", icons_general_export_32_export_excel_png)
        Me.lstSaveAs.AddItem("CSV with headers", "2", icons_general_export_32_export_csv_png)
        Me.lstSaveAs.AddItem("HTML Table", "13", icons_general_export_32_export_html_png)
        Me.lstSaveAs.AddItem("PDF", "17", icons_general_export_32_export_pdf_xps_png)
        Me.lstSaveAs.AddItem("Text", "1", icons_general_export_32_export_text_png)
        Me.lstSaveAs.AddItem("XML", "15", icons_general_export_32_export_xml_png)
        ' Other... saves as Excel (0), a type no entry above names, through the export's save dialog.
        Me.lstSaveAs.AddItem("Other...", "0", icons_general_export_32_export_png)
    End Sub

    Private Sub PopulateSendTo()
        Me.lstSendTo.AddItem("Excel (as raw data)", "ue_sendtoexcelasdata", icons_general_export_32_export_excel_png)
        Me.lstSendTo.AddItem("Excel (with display formatting)", "ue_sendtoexcelasdisplay", icons_general_export_32_export_excel_png)
    End Sub


    ''' <summary>
    ''' The list acts as a row of buttons. Resetting SelectedItem at the end raises this event again
    ''' with index -1, which this guard ignores.
    ''' </summary>
    Private Sub lstPrint_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPrint.SelectedIndexChanged
        If lstPrint.SelectedIndex = -1 Then Return

        Try
            If lstPrint.SelectedIndex = 0 Then
                CRM.SelectedWindow.Print()
            ElseIf lstPrint.SelectedIndex = 1 Then
                CRM.SelectedWindow.PrintPreview()
            ElseIf lstPrint.SelectedIndex = 2 Then
                CRM.SelectedWindow.PageSetup()
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

        lstPrint.SelectedItem = Nothing
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' As with lstPrint, resetting the selection at the end raises the event again with an index
    ''' that matches neither branch. Index 1 keeps the panel open and reveals the link panel.
    ''' </summary>
    Private Sub lstShare_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstShare.SelectedIndexChanged
        If lstShare.SelectedIndex = 0 Then
            If CRM.SelectedWindow IsNot Nothing Then CRM.SelectedWindow.Share()
            Me.Visible = False
            Me.pnlGetALink.Visible = False
        ElseIf lstShare.SelectedIndex = 1 Then
            Me.pnlGetALink.Visible = True

            ' Both links identify the same record by its data source name and object id, one for
            ' opening it in the desktop client and one for the web.
            Me.txtDesktopCrmLink.Text = App.SharedInstance.GetPsSystem().GetOpenRecordLink(PsSystem.RecordLinkType.Desktop, CRM.SelectedWindow.Detail.DataSourceName, CRM.SelectedWindow.Detail.ObjectId)
            Me.txtWebCrmLink.Text = App.SharedInstance.GetPsSystem().GetOpenRecordLink(PsSystem.RecordLinkType.Web, CRM.SelectedWindow.Detail.DataSourceName, CRM.SelectedWindow.Detail.ObjectId)
        End If

        lstShare.SelectedItem = Nothing
    End Sub

    Private Sub rbtnQuarantinedWiz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnQuarantinedWiz.Click
        Me.Visible = False
        ' ProcessAction takes an action prefix and a target, here opening the named window.
        CRM.ProcessAction("pfc_open:w_popup_wizard_quarantine")
    End Sub

    Private Sub rbtnOrdersWiz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnOrdersWiz.Click
        Me.Visible = False
        CRM.ProcessAction("pfc_open:w_popup_wizard_confirmofflinesop")
    End Sub

    Private Sub llblConnectedUsers_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblConnectedUsers.LinkClicked
        Me.Visible = False
        CRM.ProcessAction("pfc_open:w_response_list_connectioninfo")
    End Sub

    Private Sub llblCopyWebLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblCopyWebLink.LinkClicked
        ' Copies whatever the text box holds, which stays empty until "Get a Link" has been
        ' chosen.
        Clipboard.SetText(Me.txtWebCrmLink.Text)
    End Sub

    Private Sub llblCopyDesktopLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblCopyDesktopLink.LinkClicked
        Clipboard.SetText(Me.txtDesktopCrmLink.Text)
    End Sub

    Private Sub llblViewConnParams_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblViewConnParams.LinkClicked
        Me.Visible = False
        Process.Start("https://admin." & App.SharedInstance.GetInstallation().Get365Domain & "/Integration/Connections/")
    End Sub

    Private Sub llblBackOfficeProfiles_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblBackOfficeProfiles.LinkClicked
        Me.Visible = False
        Process.Start("https://admin." & App.SharedInstance.GetInstallation().Get365Domain & "/Integration/OperatingCompanies/")
    End Sub

    Private Sub btnToggleAccounts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToggleAccounts.Click
        CRM.ProcessAction("system:toggle-accounts")
    End Sub

    ''' <summary>
    ''' Only updates the display. Toggling the actual connection goes through the
    ''' system:toggle-accounts action. Each call logs the value together with a stack trace.
    ''' </summary>
    Friend Sub SetAccountsConnected(ByVal connected As Boolean)
        App.SharedInstance.GetLogger().WriteLine("Setting Connnected: " & connected & vbCrLf & My.Application.Info.StackTrace)
        If connected Then
            Me.btnToggleAccounts.Text = "Disconnect"
            Me.lblConnectedToAccounts.Text = "Connected to Accounts"
            Me.pbAccountsConnected.Image = icons_general_accounts_32_accounts_online_png
        Else
            Me.btnToggleAccounts.Text = "Connect"
            Me.lblConnectedToAccounts.Text = "Disconnected from Accounts"
            Me.pbAccountsConnected.Image = icons_general_accounts_32_accounts_offline_png
        End If
    End Sub

    Private Sub rbAccountsImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAccountsImport.Click
        Me.Visible = False
        CRM.ProcessAction("pfc_open:w_sheet_dataimport_accounts")
    End Sub

    Private Sub llblAutoManStatus_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAutoManStatus.LinkClicked
        MessageBox.Show("This is not currently implemented")
    End Sub

    Private Sub llblClearData_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblClearData.LinkClicked
        Try
            ' Shown without an owner window, unlike the plugin dialogs that pass a parent form.
            Using dialog As ClearDataDialog = New ClearDataDialog()
                dialog.ShowDialog()
            End Using
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes only after Init has set _loaded, so changes to the toggle made before a ClientInfo is
    ''' assigned are not saved.
    ''' </summary>
    Private Sub tglStartAccountsConnected_ValueChanged(sender As Object, e As EventArgs) Handles tglStartAccountsConnected.ValueChanged
        If _loaded = True Then
            Using p As AppProfile = New AppProfile(App.SharedInstance)
                p.SetDatabaseSetting(App.SharedInstance.GetPublisher(), "Preferences", "StartAccountsConnected", If(Me.tglStartAccountsConnected.Value, "1", "0"))
            End Using
        End If
    End Sub

    Private Sub tglSpellCheck_ValueChanged(sender As Object, e As EventArgs) Handles tglSpellCheck.ValueChanged
        ' Not gated by _loaded, so every change, including the one Init makes while loading, sends
        ' the autospellcheck action.
        CRM.ProcessAction("autospellcheck:" & If(Me.tglSpellCheck.Value, "1", "0"))
    End Sub

    Private Sub llblChoosePlugins_Click(sender As Object, e As EventArgs) Handles llblChoosePlugins.Click
        Using d As PluginListDialog = New PluginListDialog()
            ' Only plugins whose loading is optional are offered; required plugins are left out of
            ' the dialog.
            Dim plugins As IEnumerable(Of PluginManager.Plugin) = PluginManager.Plugins.Where(Function(p) p.RequiredType = PluginManager.LoadPluginType.Optional OrElse p.RequiredType = PluginManager.LoadPluginType.OptionalDisplayWarning)
            d.SetPlugins(plugins)
            ' Any dialog result other than Cancel counts as a change and triggers the restart
            ' notice.
            If d.ShowDialog() <> DialogResult.Cancel Then
                MessageBox.Show("You must restart the application for this to take effect.", "Plugin configuration updated", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Using
    End Sub
End Class
End Namespace
