''' <summary>
''' Edits a sectioned configuration of global memory thresholds plus per-profile settings and email
''' lists, one panel at a time, chosen from the lbSections list. Each section change first writes
''' the previously shown panel's controls back into _config, using _lastIndex and _selectedProfile,
''' then loads the new panel. Profile sections live under lowercased keys ending in "-settings" or
''' "-emails", shown in the list as "&lt;name&gt; Settings" and "&lt;name&gt; Emails", with item 0
''' always the global panel. SaveConfig repeats the write-back for the current panel and then
''' persists the file.
''' </summary>
Public Class MonitorConfigManagerForm

    ''' <summary>
    ''' The current panel's edits exist only in its controls until one of these calls copies them,
    ''' so they must run before the save.
    ''' </summary>
    Public Sub SaveConfig()
        UpdateProfile()
        UpdateGeneral()
        UpdateEmails()

        _config.Save()
    End Sub

    Private Const SETTINGS_SUFFIX As String = "Settings"
    Private Const EMAILS_SUFFIX As String = "Emails"

    Private _config As ConfigHelper
    ''' <summary>
    ''' Section key of the loaded profile, set by LoadProfile or LoadEmails and read by the email
    ''' write-back and the password focus handler.
    ''' </summary>
    Private _selectedProfile As String = Nothing
    ''' <summary>
    ''' True when the password box holds text the user typed or a login to store, rather than the
    ''' "********" mask or a blank.
    ''' </summary>
    Private _passwordChanged As Boolean = False
    ''' <summary>
    ''' Suppresses write-back on the first selection, made in the constructor before any panel has
    ''' been loaded.
    ''' </summary>
    Private _first As Boolean = True
    ''' <summary>
    ''' Index of the panel currently shown; each Update method checks it to decide whether its panel
    ''' owns the controls.
    ''' </summary>
    Private _lastIndex As Object = -1

    ''' <summary>
    ''' Runs on every list selection. It stores the panel being left, picks the panel from item 0 or
    ''' from the item's suffix, loads it, and then records the new index.
    ''' </summary>
    Private Sub lbSections_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbSections.SelectedIndexChanged
        If Not _first Then
            UpdateProfile()
            UpdateGeneral()
            UpdateEmails()
        Else
            _first = False
        End If
        SetAddProfileEnabled()

        If lbSections.SelectedIndex = 0 Then
            pnlGlobal.Visible = True
            pnlProfile.Visible = False
            pnlEmails.Visible = False
            llblRemoveProfile.Enabled = False
            LoadGlobal()
        ElseIf lbSections.SelectedItem IsNot Nothing Then
            ' The space is part of the match, so "North Settings" matches but a name merely ending
            ' in "Settings" does not.
            If lbSections.SelectedItem.ToString().EndsWith(" " + SETTINGS_SUFFIX) Then
                pnlGlobal.Visible = False
                pnlProfile.Visible = True
                pnlEmails.Visible = False
                llblRemoveProfile.Enabled = True
                LoadProfile()
            ElseIf lbSections.SelectedItem.ToString().EndsWith(EMAILS_SUFFIX) Then 'Use EndWith() because of Profiles
                pnlGlobal.Visible = False
                pnlProfile.Visible = False
                pnlEmails.Visible = True
                llblRemoveProfile.Enabled = True
                LoadEmails()
            End If
        End If
        ' Recorded last so the next selection change writes back the panel loaded here.
        _lastIndex = lbSections.SelectedIndex
    End Sub

    ''' <summary>
    ''' Rebuilds the email section from the text box, one entry per line. Example: "a@x", a blank
    ''' line and "b@y" become keys "0" and "1", because keys come from the running count and blank
    ''' lines are skipped.
    ''' </summary>
    Private Sub UpdateEmails()
        If _lastIndex > 0 AndAlso lbSections.Items(_lastIndex).ToString().EndsWith(EMAILS_SUFFIX) Then
            Dim section = _config.Sections(_selectedProfile)
            section.Clear()

            For Each email In txtEmails.Text.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
                If String.IsNullOrEmpty(Trim(email)) Then Continue For
                section.Add(section.Count.ToString, email)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stores each threshold as the number followed by the unit text, e.g. 85 with "%" gives "85%".
    ''' </summary>
    Private Sub UpdateGeneral()
        If _lastIndex = 0 Then
            Dim section = _config.Sections("settings")
            AddOrUpdateDictionary(section, "memwarning", nudRamWarning.Value & cmbRamWarning.SelectedItem.ToString)
            AddOrUpdateDictionary(section, "memcritical", nudRamCritical.Value & cmbRamCritical.SelectedItem.ToString)
        End If
    End Sub

    Private Sub UpdateProfile()
        ' The password is written, encrypted, only when flagged, so the mask is never stored and
        ' an untouched password keeps its stored value.
        If _lastIndex > 0 AndAlso lbSections.Items(_lastIndex).ToString().EndsWith(SETTINGS_SUFFIX) Then
            Dim section = _config.Sections(_selectedProfile)
            AddOrUpdateDictionary(section, "username", txtUser.Text)
            If _passwordChanged Then AddOrUpdateDictionary(section, "passwordsec", Encryption.Encrypt(txtPassword.Text))
            AddOrUpdateDictionary(section, "sendemails", If(chkEnableEmails.Checked, "1", "0"))
            AddOrUpdateDictionary(section, "emailinterval", CStr(nudInterval.Value))
            AddOrUpdateDictionary(section, "publisher", txtPublisher.Text)
            _selectedProfile = Nothing
        End If
    End Sub

    Private Sub AddOrUpdateDictionary(Of TKey, TValue)(ByVal ao_dictionary As Dictionary(Of TKey, TValue), ByVal ao_key As TKey, ByVal ao_value As TValue)
        If ao_dictionary.ContainsKey(ao_key) Then
            ao_dictionary(ao_key) = ao_value
        Else
            ao_dictionary.Add(ao_key, ao_value)
        End If
    End Sub

    ''' <summary>
    ''' Strips the suffix and its space from the item, e.g. "North Emails" gives "North", and
    ''' derives the key "north-emails".
    ''' </summary>
    Private Sub LoadEmails()
        Dim profile As String = lbSections.SelectedItem.ToString()
        profile = profile.Substring(0, profile.Length - EMAILS_SUFFIX.Length - 1)
        Dim key As String = profile.ToLower() & "-emails"

        Dim lv_values As String()
        If Not _config.Sections.ContainsKey(key) Then
            lv_values = Nothing
        Else
            lv_values = _config.Sections(key).Select(Function(kvp) kvp.Value).ToArray()
        End If
        If lv_values IsNot Nothing Then
            txtEmails.Text = String.Join(Environment.NewLine, lv_values)
        End If

        _selectedProfile = key
    End Sub

    ''' <summary>
    ''' Loading a profile sets the password box, which fires TextChanged and sets the flag, so each
    ''' branch sets the flag again after setting the text.
    ''' </summary>
    Private Sub LoadProfile()
        _passwordChanged = False
        Dim profile As String = lbSections.SelectedItem.ToString()
        profile = profile.Substring(0, profile.Length - SETTINGS_SUFFIX.Length - 1)
        Dim key As String = profile.ToLower() & "-settings"

        lblProfile.Text = profile

        txtUser.Text = _config.GetValue(key, "username", "")
        If txtUser.Text = "" Then
            ' With no stored username, the app's own login is shown. The flag is set (the text may
            ' not change), so these values are written to the profile on the next write-back.
            txtUser.Text = WeldaVan.App.SharedInstance.GetUserID()
            txtPassword.Text = WeldaVan.App.SharedInstance.GetPassword()
            _passwordChanged = True
        Else
            If _config.GetValue(key, "passwordsec", "").Length > 0 Then
                txtPassword.Text = "********"
                _passwordChanged = False
            Else
                txtPassword.Text = ""
                _passwordChanged = False
            End If
        End If

        txtPublisher.Text = _config.GetValue(key, "publisher", "Consolidated")

        ' A missing value counts as "1", so email sending shows enabled for a new profile.
        chkEnableEmails.Checked = "1".Equals(_config.GetValue(key, "sendemails", "1"))
        Dim emailInterval As Double = _config.GetValue(key, "emailinterval", 6)
        ' A stored interval below the control's minimum is raised to that minimum, because
        ' assigning it directly would be rejected by the NumericUpDown.
        nudInterval.Value = If(emailInterval < nudInterval.Minimum, nudInterval.Minimum, emailInterval)

        _selectedProfile = key
    End Sub

    Private Sub LoadGlobal()
        Dim ramWarn As New Threshold(_config.GetValue("settings", "memwarning", "80%"))
        Dim ramCrit As New Threshold(_config.GetValue("settings", "memcritical", "80%"))

        HandleThreshold(ramWarn, nudRamWarning, cmbRamWarning)
        HandleThreshold(ramCrit, nudRamCritical, cmbRamCritical)
    End Sub

    ''' <summary>
    ''' A percentage shows as a whole number with unit item 0; any other type is taken as bytes and
    ''' shown in GB to one decimal with item 1.
    ''' </summary>
    Private Sub HandleThreshold(ByVal ao_threshold As Threshold, ByVal ao_nud As NumericUpDown, ByVal ao_cmb As ComboBox)
        If ao_threshold.Type = Threshold.ThresholdType.Percentage Then
            ao_nud.DecimalPlaces = 0
            ao_cmb.SelectedIndex = 0
            ao_nud.Value = CDec(ao_threshold.Value)
        Else
            ao_nud.DecimalPlaces = 1
            ao_cmb.SelectedIndex = 1
            ao_nud.Value = Threshold.BytesToGBs(CLng(ao_threshold.Value))
        End If
    End Sub

    Public Sub New()
        InitializeComponent()

        _config = New ConfigHelper(ConfigHelper.GetConfigPath())
        _config.Read()

        ' Setting index 0 fires the selection handler once with _first set, which shows the global
        ' panel without any write-back.
        lbSections.SelectedIndex = 0

        ' Known names supply display casing; other profiles show with the lowercased text from
        ' their key.
        Dim knownProfiles() As String = {GlobalSettings.GlobalAppObject.GetProfile()}

        For Each lv_key As String In _config.Sections.Keys
            Dim suffix As String = ""
            Dim suffixLength As Integer = -1
            If lv_key.EndsWith("-settings") Then
                suffix = SETTINGS_SUFFIX
                ' 9 and 7 are the lengths of "-settings" and "-emails"; e.g. "north-emails" gives
                ' "north" and the item "north Emails".
                suffixLength = 9
            ElseIf lv_key.EndsWith("-emails") Then
                suffix = EMAILS_SUFFIX
                suffixLength = 7
            End If

            If suffixLength > -1 Then
                Dim profile As String = lv_key.Substring(0, lv_key.Length - suffixLength)

                Dim lv_value As String = knownProfiles.FirstOrDefault(Function(p) p.Equals(profile, StringComparison.InvariantCultureIgnoreCase))
                lbSections.Items.Add((If(lv_value, profile)) & " " & suffix)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears the mask so typing starts fresh. Clearing fires TextChanged, which sets the flag, so
    ''' the flag is reset afterwards.
    ''' </summary>
    Private Sub txtPassword_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.GotFocus
        If Not _passwordChanged Then
            txtPassword.Text = ""
            _passwordChanged = False
        End If
    End Sub

    ''' <summary>
    ''' If the user left without typing and a password is stored, the mask is restored and the flag
    ''' reset, undoing TextChanged.
    ''' </summary>
    Private Sub txtPassword_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.LostFocus
        If Not _passwordChanged Then
            If _config.GetValue(_selectedProfile, "passwordsec", "").Length > 0 Then
                txtPassword.Text = "********"
                _passwordChanged = False
            End If

        End If
    End Sub

    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        _passwordChanged = True
    End Sub

    ''' <summary>
    ''' Reads a machine-wide registry value; anything other than "1", including a missing key or
    ''' value, leaves this False.
    ''' </summary>
    Private ReadOnly Property UseMultipleProfiles() As Boolean
        Get
            Return "1".Equals(CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "Use Profile Prefix", "0")))
        End Get
    End Property

    ''' <summary>
    ''' Existing profile names are passed to the dialog. Both sections are added through
    ''' Dictionary.Add, which throws on a duplicate key.
    ''' </summary>
    Private Sub llblAddProfile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblAddProfile.LinkClicked
        Dim lv_profiles() As String = _config.Sections.Where(Function(p) p.Key.EndsWith("-settings")).Select(Function(p) p.Key.Substring(0, p.Key.Length - 9)).ToArray()
        Dim lo_dialog As New ProfileSelectionForm(Nothing, lv_profiles)
        If lo_dialog.ShowDialog() = DialogResult.OK Then
            _config.Sections.Add(lo_dialog.ProfileName.ToLower() & "-settings", New Dictionary(Of String, String))
            _config.Sections.Add(lo_dialog.ProfileName.ToLower() & "-emails", New Dictionary(Of String, String))

            lbSections.Items.Add(lo_dialog.ProfileName & " " & SETTINGS_SUFFIX)
            ' The Settings item is selected before the Emails item is added, so the new profile's
            ' settings panel is loaded straight away.
            lbSections.SelectedIndex = lbSections.Items.Count - 1
            lbSections.Items.Add(lo_dialog.ProfileName & " " & EMAILS_SUFFIX)
        End If
    End Sub

    ''' <summary>
    ''' Unless multiple profiles are enabled, adding is allowed only while no profile section
    ''' exists.
    ''' </summary>
    Private Sub SetAddProfileEnabled()
        If Me.UseMultipleProfiles Then
            llblAddProfile.Enabled = True
        Else
            If _config.Sections.Any(Function(p) p.Key.EndsWith("-settings") OrElse p.Key.EndsWith("-emails")) Then
                llblAddProfile.Enabled = False
            Else
                llblAddProfile.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub txtEmails_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmails.GotFocus
        ' Without an accept button, Enter in the email box stays in the text instead of pressing
        ' OK; LostFocus restores it.
        AcceptButton = Nothing
    End Sub

    Private Sub txtEmails_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEmails.LostFocus
        AcceptButton = btnOK
    End Sub

    Private Sub cmbRamWarning_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRamWarning.SelectedIndexChanged
        If cmbRamWarning.SelectedItem.ToString() = "%" Then
            nudRamWarning.DecimalPlaces = 0
        Else
            nudRamWarning.DecimalPlaces = 1
        End If
    End Sub

    Private Sub cmbRamCritical_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRamCritical.SelectedIndexChanged
        If cmbRamCritical.SelectedItem.ToString() = "%" Then
            nudRamCritical.DecimalPlaces = 0
        Else
            nudRamCritical.DecimalPlaces = 1
        End If
    End Sub

    ''' <summary>
    ''' The name is the item text before its last space, e.g. "North Settings" gives "North".
    ''' Selecting item 0 first writes back the current panel and moves selection off the items about
    ''' to be removed.
    ''' </summary>
    Private Sub llblRemoveProfile_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblRemoveProfile.LinkClicked
        Dim profile As String = lbSections.SelectedItem.ToString()
        Dim i As Integer = profile.LastIndexOf(" ")
        profile = profile.Substring(0, i)
        lbSections.SelectedIndex = 0

        i = 0
        ' The index advances only when nothing was removed, because a removal shifts the next key
        ' into the current position.
        Do While i < _config.Sections.Keys.Count
            If _config.Sections.Keys(i).Equals(profile & "-settings", StringComparison.InvariantCultureIgnoreCase) OrElse _config.Sections.Keys(i).Equals(profile & "-emails", StringComparison.InvariantCultureIgnoreCase) Then
                _config.Sections.Remove(_config.Sections.Keys(i))
            Else
                i += 1
            End If
        Loop

        Dim lastIndex As Integer = lbSections.Items.Count - 1
        i = 0
        ' The list uses the same advance-only-on-keep rule, and lastIndex shrinks with each
        ' removal.
        Do While i <= lastIndex
            If lbSections.Items(i).ToString().Equals(profile & " " & SETTINGS_SUFFIX, System.StringComparison.InvariantCultureIgnoreCase) OrElse lbSections.Items(i).ToString().Equals(profile & " " & EMAILS_SUFFIX, System.StringComparison.InvariantCultureIgnoreCase) Then
                lbSections.Items.RemoveAt(i)
                lastIndex -= 1
            Else
                i += 1
            End If
        Loop
        SetAddProfileEnabled()
    End Sub

End Class
