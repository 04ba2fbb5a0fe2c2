' Lets the user pick a telephony line device and edit logging, caller ID, dialling, recently
' dialled, notification and missed call options, all kept with GetSetting and SaveSetting under
' the application name in gs_fullRegAppName. The caller must hand over the line object through the
' etLine property before the form loads, because the Load handler calls LoadSettings, which walks
' that object's devices and fills the controls from stored values. The Save button runs
' SaveSettings, which validates before writing any key, and closes the form only when that
' succeeds. The shared flag gb_configFormOpen is True from load until the form closes.
Imports WeldaVan.Core
Imports WeldaVan.CoreUI
Friend Class frmConfig
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Maps each listed device name to its line device index; the first index seen for a name is
    ''' kept, so a later device with the same name is not listed.
    ''' </summary>
    Private mo_devices As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Line object given through etLine; its DeviceID picks which device the Device properties
    ''' describe.
    ''' </summary>
    Private mo_line As etTT37.etLine
    ''' <summary>
    ''' ConfigComplete as read at load; saving does not update it, so cmdSave_Click sees the value
    ''' from before this save.
    ''' </summary>
    Private ml_configComplete As Integer
    Private Sub LoadSettings()

        AppObject.GetLogger.WriteLine("About to load settings", "crmtapi")

        Dim ls_temp As String
        ' A missing key falls back to the default constant; any non-numeric value becomes 0 below.
        ls_temp = GetSetting(gs_fullRegAppName, "AppConfigured", "ConfigComplete", CONST_REG_KEY_CONFIGCOMPLETE_DEFAULT)
        AppObject.GetLogger.WriteLine("Got Config Complete: " & ls_temp, "crmtapi")
        If IsNumeric(ls_temp) Then
            ml_configComplete = CInt(ls_temp)
        Else
            ml_configComplete = 0
        End If

        'Load the devices from the line object
        mo_devices = New Dictionary(Of String, Integer)

        For ll_index As Integer = 0 To mo_line.DeviceCount - 1
            AppObject.GetLogger.WriteLine("Device: " & ll_index, "crmtapi")
            ' Setting DeviceID switches which device the capability and name properties below
            ' describe. After the loop it is set back to the selected device.
            mo_line.DeviceID = ll_index
            ' Only devices with the voice bearer bit and either interactive or automated voice
            ' media are listed, e.g. a device lacking the voice bearer bit is skipped whatever its
            ' media modes.
            If (mo_line.DeviceCapabilitiesBearerModes And etTT37.etLineBearerModes.etBearerVoice) <> 0 And ((mo_line.DeviceMediaModesAvailable And etTT37.etLineMediaModes.etMediaModeInteractiveVoice) <> 0 Or (mo_line.DeviceMediaModesAvailable And etTT37.etLineMediaModes.etMediaModeAutomatedVoice) <> 0) Then
                AppObject.GetLogger.WriteLine("Adding Device: " & mo_line.DeviceName & " - " & ll_index, "crmtapi")
                If Not mo_devices.ContainsKey(mo_line.DeviceName) Then
                    mo_devices.Add(mo_line.DeviceName, ll_index)
                    Me.lstDevices.Items.Add(mo_line.DeviceName)
                    ' The stored choice is restored by matching the device name, not the index.
                    If GetSetting(gs_fullRegAppName, "DeviceConfig", "DeviceName") = mo_line.DeviceName Then
                        Me.lstDevices.Text = mo_line.DeviceName
                    End If
                End If
            End If
        Next ll_index

        ' If no listed name matches the control text, DeviceID stays at the last index the loop
        ' set, DeviceCount - 1, when there was at least one device.
        If mo_devices.ContainsKey(Me.lstDevices.Text) Then
            mo_line.DeviceID = mo_devices.Item(Me.lstDevices.Text)
        End If

        AppObject.GetLogger.WriteLine("Got Device Info", "crmtapi")

        Me.txtLogFile.Text = GetSetting(gs_fullRegAppName, "Logging", "LogFile")
        Dim ls_setting As String = GetSetting(gs_fullRegAppName, "Logging", "Log")
        ' Any value other than 1 or 0, such as a missing key, leaves the check box and log file
        ' controls in their designer state.
        If ls_setting = "1" Then
            Me.chkLogEvents.CheckState = System.Windows.Forms.CheckState.Checked
            Me.txtLogFile.Enabled = True
            Me.cmbSelectLogFile.Enabled = True
        ElseIf ls_setting = "0" Then
            Me.chkLogEvents.CheckState = System.Windows.Forms.CheckState.Unchecked
            Me.txtLogFile.Enabled = False
            Me.cmbSelectLogFile.Enabled = False
        End If

        AppObject.GetLogger.WriteLine("Got Logging Config Info", "crmtapi")

        ' Stored flags count as on only when the text is exactly 1; anything else unchecks the
        ' box.
        If GetSetting(gs_fullRegAppName, "Advanced", "CallerIDEvents", CONST_REG_KEY_CALLERID_DEFAULT) = "1" Then
            Me.chkCallerID.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            Me.chkCallerID.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        If GetSetting(gs_fullRegAppName, "AppSettings", "Enabled", CONST_REG_KEY_ENABLED_DEFAULT) = "1" Then
            Me.chkEnabled.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            Me.chkEnabled.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        Me.txtDialingPrefix.Text = GetSetting(gs_fullRegAppName, "Dialling", "ExternalPrefix")
        Me.txtInternalLength.Text = GetSetting(gs_fullRegAppName, "Dialling", "InternalNumberLength", CONST_REG_KEY_INTERNALNUMBERLENGTH_DEFAULT)
        Dim ls_strip As String = GetSetting(gs_fullRegAppName, "Dialling", "StripPrefixOnIncoming", CONST_REG_KEY_STRIPPREFIXONINCOMING_DEFAULT)

        AppObject.GetLogger.WriteLine("stripPrefix: " & ls_strip, "crmtapi")

        If ls_strip = "1" Then
            Me.chkStripPrefixOnIncoming.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            Me.chkStripPrefixOnIncoming.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        Me.txtRecentlyDialiedLength.Text = GetSetting(gs_fullRegAppName, "RecentlyDialled", "MenuSize", CONST_REG_KEY_MAXRECENTSIZE_DEFAULT)
        ' A non-numeric stored size shows as 0; SaveSettings writes this text back without a
        ' numeric check of its own.
        If Not IsNumeric(Me.txtRecentlyDialiedLength.Text) Then
            Me.txtRecentlyDialiedLength.Text = "0"
        End If

        AppObject.GetLogger.WriteLine("Got Recently Dialled Length: " & Me.txtRecentlyDialiedLength.Text, "crmtapi")

        ' The two option buttons are exclusive, so every value except 1 selects the show-tab
        ' option.
        If GetSetting(gs_fullRegAppName, "AppSettings", "NotifyAction", CONST_REG_KEY_NOTIFYACTION_DEFAULT) = "1" Then
            Me.optClickNotifyAnswerCall.Checked = True
        Else
            Me.optClickNotifyShowTab.Checked = True
        End If

        AppObject.GetLogger.WriteLine("Got Click Notify Answer Call Setting: " & Me.optClickNotifyAnswerCall.Checked, "crmtapi")

        If GetSetting(gs_fullRegAppName, "CallHistory", "LogMissedCalls", CONST_REG_KEY_LOGMISSEDCALLS_DEFAULT) = "1" Then
            Me.chkLogMissedCalls.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            Me.chkLogMissedCalls.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        AppObject.GetLogger.WriteLine("Got Log Missed Calls Setting: " & Me.chkLogMissedCalls.CheckState, "crmtapi")

    End Sub

    ''' <summary>
    ''' Shows a message and returns False when a check fails; all three checks run before the first
    ''' SaveSetting, so a refused save writes nothing. On success every key, then ConfigComplete =
    ''' 1, is written and True is returned.
    ''' </summary>
    Private Function SaveSettings() As Boolean

        ' Example: enabled checked and no device chosen gives Len = 0, so the save is refused;
        ' with enabled unchecked an empty device is allowed and stored as an empty name and ID 0.
        If (Len(lstDevices.Text) = 0 And Me.chkEnabled.CheckState = System.Windows.Forms.CheckState.Checked) Then
            MsgBox("You must select a device if you wish to enable TAPI Telephony Integration." & vbNewLine & vbNewLine & "Please select a device or uncheck the '" & Me.chkEnabled.Text & "' check box.", MsgBoxStyle.Information, "Validation Error")
            Return False
        End If

        If chkLogEvents.CheckState = System.Windows.Forms.CheckState.Checked And Me.txtLogFile.Text = "" Then
            MsgBox("Please select a log file", MsgBoxStyle.Information, "Validation Error")
            Return False
        End If

        If Not IsNumeric(Me.txtInternalLength.Text) Then
            MsgBox("Please enter a number for the internal number length", MsgBoxStyle.Information, "Validation Error")
            Return False
        End If

        ' Save Select Device
        If chkEnabled.CheckState = System.Windows.Forms.CheckState.Checked Then
            SaveSetting(gs_fullRegAppName, "DeviceConfig", "DeviceName", lstDevices.Text)
            ' The stored ID is the loop index LoadSettings recorded for the chosen name.
            SaveSetting(gs_fullRegAppName, "DeviceConfig", "DeviceID", mo_devices.Item(lstDevices.Text))
        Else
            SaveSetting(gs_fullRegAppName, "DeviceConfig", "DeviceName", "")
            SaveSetting(gs_fullRegAppName, "DeviceConfig", "DeviceID", 0)
        End If

        If chkEnabled.CheckState = System.Windows.Forms.CheckState.Checked Then
            SaveSetting(gs_fullRegAppName, "AppSettings", "Enabled", 1)
        Else
            SaveSetting(gs_fullRegAppName, "AppSettings", "Enabled", 0)
        End If

        ' Save Logging
        If chkLogEvents.CheckState = System.Windows.Forms.CheckState.Checked Then
            SaveSetting(gs_fullRegAppName, "Logging", "Log", 1)
            SaveSetting(gs_fullRegAppName, "Logging", "LogFile", Me.txtLogFile.Text)
        Else
            ' LogFile is not written when logging is off, so the earlier path reappears the next
            ' time the form loads.
            SaveSetting(gs_fullRegAppName, "Logging", "Log", 0)
        End If

        'Save Advanced
        SaveSetting(gs_fullRegAppName, "Advanced", "CallerIDEvents", Me.chkCallerID.CheckState)

        'Save Dialling
        SaveSetting(gs_fullRegAppName, "Dialling", "ExternalPrefix", Me.txtDialingPrefix.Text)

        Dim ls_strip As String
        If Me.chkStripPrefixOnIncoming.CheckState = System.Windows.Forms.CheckState.Checked Then
            ls_strip = "1"
        Else
            ls_strip = "0"
        End If

        SaveSetting(gs_fullRegAppName, "Dialling", "StripPrefixOnIncoming", ls_strip)
        ' The text was checked above before any key was written, so CInt does not throw here.
        SaveSetting(gs_fullRegAppName, "Dialling", "InternalNumberLength", CInt(Me.txtInternalLength.Text))

        'Save RecentlyDialled
        SaveSetting(gs_fullRegAppName, "RecentlyDialled", "MenuSize", Me.txtRecentlyDialiedLength.Text)

        Dim ls_notifyAction As String
        If (Me.optClickNotifyAnswerCall.Checked) Then
            ls_notifyAction = "1"
        Else
            ls_notifyAction = "0"
        End If
        SaveSetting(gs_fullRegAppName, "AppSettings", "NotifyAction", ls_notifyAction)

        If Me.chkLogMissedCalls.CheckState = System.Windows.Forms.CheckState.Checked Then
            SaveSetting(gs_fullRegAppName, "CallHistory", "LogMissedCalls", 1)
        Else
            SaveSetting(gs_fullRegAppName, "CallHistory", "LogMissedCalls", 0)
        End If

        ' Marks configuration as done; later loads read this into ml_configComplete.
        SaveSetting(gs_fullRegAppName, "AppConfigured", "ConfigComplete", 1)
        Return True

    End Function

    Private Sub chkLogEvents_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkLogEvents.CheckedChanged
        ' CheckState converts to Boolean: Unchecked (0) gives False, Checked or Indeterminate
        ' gives True.
        Me.txtLogFile.Enabled = chkLogEvents.CheckState
        Me.cmbSelectLogFile.Enabled = chkLogEvents.CheckState
    End Sub

    Private Sub cmbDeviceConfigure_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDeviceConfigure.Click
        ' Runs with DeviceID as last set by LoadSettings or by the list selection handler.
        mo_line.DeviceConfigure()
    End Sub

    Private Sub cmbSelectLogFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbSelectLogFile.Click
        With cmnDlgSave
            .Title = "Select Log File"
            .Filter = "Log File (*.log) | *.log"
            If Me.txtLogFile.Text = "" Then
                .FileName = "tapi.log"
            Else
                .FileName = Me.txtLogFile.Text
            End If
            ' The dialog result is not checked, so after Cancel the text box receives the preset
            ' name, such as tapi.log when the box was empty.
            .ShowDialog()
        End With
        Me.txtLogFile.Text = cmnDlgSave.FileName
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        AppObject.GetLogger.WriteLine("frmConfig: cmdCancel_Click()", "crmtapi")
        Me.Close()
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        AppObject.GetLogger.WriteLine("frmConfig: cmdSave_Click()", "crmtapi")
        If SaveSettings() Then
            ' The restart notice shows only when configuration had already been completed before
            ' this form opened; a first-time save closes without a message.
            If ml_configComplete = 1 Then
                MsgBox("Settings saved successfully." & vbNewLine & "Please restart for all changes to take effect.", MsgBoxStyle.Information, "Settings Saved")
            End If
            ' Unload the config form
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Per-form App instance, used in this form only to reach the logger.
    ''' </summary>
    Public AppObject As New WeldaVan.App

    Private Sub frmConfig_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Brings the form to the front on each activation, passing its handle as a 32-bit integer.
        Call etGlobalConstants.SetForegroundWindow(Me.Handle.ToInt32)
    End Sub

    Private Sub frmConfig_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        AppObject.GetLogger.WriteLine("frmConfig: Form Loading", "crmtapi")
        ' Set before LoadSettings, so the flag is already True while the device list is built.
        gb_configFormOpen = True
        AppObject.GetLogger.WriteLine("frmConfig: gb_configFormOpen: " & gb_configFormOpen, "crmtapi")
        LoadSettings()
        AppObject.GetLogger.WriteLine("frmConfig: Settings Loaded", "crmtapi")
    End Sub

    Private Sub frmConfig_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        AppObject.GetLogger.WriteLine("frmConfig: Form Unload", "crmtapi")
        ' Cleared on every close, whether it follows Save or Cancel.
        gb_configFormOpen = False
        AppObject.GetLogger.WriteLine("frmConfig: gb_configFormOpen: " & gb_configFormOpen, "crmtapi")
    End Sub

    Private Sub lstDevices_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDevices.SelectedIndexChanged
        AppObject.GetLogger.WriteLine("frmConfig: lstDevices_Click()", "crmtapi")
        ' Keeps the line's DeviceID on the chosen device, so the device configure button works
        ' with the device shown in the list.
        mo_line.DeviceID = mo_devices.Item(lstDevices.Text)
        AppObject.GetLogger.WriteLine("frmConfig: Device Selected: " & mo_line.DeviceID, "crmtapi")
    End Sub

    ''' <summary>
    ''' Write-only hand-off of the line object; it must be set before the form loads, since
    ''' LoadSettings reads its device count and properties.
    ''' </summary>
    Public WriteOnly Property etLine() As etTT37.etLine
        Set(value As etTT37.etLine)
            mo_line = value
        End Set
    End Property


End Class
