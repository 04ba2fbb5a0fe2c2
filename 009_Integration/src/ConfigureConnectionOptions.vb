' Lets a user pick an operating company whose accounting-system connection can be configured, then
' edit that connection's settings. OnLoad fetches database connections over OData, each with its
' first module connection and operating company, and binds them to cmbOpco. Changing the selection
' stores the entry in conn, shows the matching settings panel and fills it from system options,
' connection parameters and the registry. Save writes back to the database for "exchequer" or to
' the registry for "sage50", and both paths restart the application. The Load and Save methods all
' rely on conn having been set by the selection handler first.
Imports WeldaVan
Imports WeldaVan.Models
Imports WeldaVan.UI
Imports Microsoft.Win32

Public Class ConfigureConnectionOptions

    'Operating Companies that have connections
    Public Class DatabaseConnection
        Public Property System As String
        Public Property ModuleConnections As ModuleConnection()

        ''' <summary>
        ''' Returns Nothing when there are no module connections, which makes OnLoad drop the entry.
        ''' Only the first module connection is used: with description "North Depot", code "NTH" and
        ''' System "exchequer", the text is "North Depot [NTH - exchequer]".
        ''' </summary>
        Public ReadOnly Property DisplayText As String
            Get
                If ModuleConnections Is Nothing Then Return Nothing
                Dim conn = ModuleConnections.FirstOrDefault()
                If conn Is Nothing Then Return Nothing
                Return conn.OperatingCompany.Description & " [" & conn.OperatingCompany.OperatingCompanyCode & " - " & System & "]"
            End Get
        End Property
    End Class
    ''' <summary>
    ''' The members match the fields named in OnLoad's OData $select and $expand options.
    ''' </summary>
    Public Class OperatingCompany
        Public Property OperatingCompanyCode As String
        Public Property Description As String
    End Class
    Public Class ModuleConnection
        Public Property ConnectionName As String
        Public Property OperatingCompany As OperatingCompany
    End Class


    ''' <summary>
    ''' The entry selected in cmbOpco. It is set only by cmbOpco_SelectedIndexChanged and read by
    ''' every Load and Save method; while it is Nothing, btnSave_Click throws and its Catch reports
    ''' the error.
    ''' </summary>
    Private conn As DatabaseConnection
    Public Property App As WeldaVan.App
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Collapsed starting height, with every system panel hidden until a selection picks one.
        Height = 250
        For Each panel As Panel In pnlSystems.Controls
            panel.Visible = False
        Next

        Try
            'Load Operating Companies having available system connections that can be configured
            cmbOpco.SelectedIndex = 0
            cmbOpco.Items.Clear()
            cmbOpco.DisplayMember = "DisplayText"
            ' $top=1 asks for at most one module connection per database connection, and that one
            ' is all DisplayText and the Load and Save methods use.
            Dim conns = App.ODataHelper.GetRequest(Of DatabaseConnection)(
                "DatabaseConnections?$select=System" _
                & "&$expand=ModuleConnections($top=1;$select=ConnectionName;$expand=OperatingCompany($select=OperatingCompanyCode,Description))")
            ' Entries without a module connection are removed, so First in the sort key cannot
            ' fail. The rest are ordered by operating company code.
            Dim tab = conns.Value.Where(Function(i) i.DisplayText IsNot Nothing).OrderBy(Function(c) c.ModuleConnections.First.OperatingCompany.OperatingCompanyCode).ToArray
            cmbOpco.DataSource = tab
            cmbOpco.Enabled = True
            ' Going to -1 and back to 0 raises SelectedIndexChanged even if binding left the index
            ' at 0, so the first entry's panel loads now that the combo is enabled. With no
            ' entries, setting 0 throws and the Catch closes the form.
            cmbOpco.SelectedIndex = -1
            cmbOpco.SelectedIndex = 0

            ' With a single operating company there is nothing to choose, so the selector panel is
            ' hidden and the only entry stays selected.
            If tab.Count = 1 Then pnlOpco.Visible = False
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
            Me.Close()
        End Try
    End Sub

    Private Sub cmbOpco_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbOpco.SelectedIndexChanged
        Try
            ' Selection changes raised while the combo is disabled are ignored, such as those
            ' during binding before OnLoad enables it.
            If cmbOpco.Enabled = False Then Exit Sub
            If cmbOpco.SelectedItem Is Nothing Then Exit Sub
            conn = cmbOpco.SelectedItem

            Dim pnlConn As Panel
            For Each panel As Panel In pnlSystems.Controls
                panel.Visible = False
            Next

            ' Matching is case-insensitive. Any other system shows pnlNone and loads nothing, and
            ' btnSave_Click then saves nothing and just closes.
            Select Case LCase(conn.System)
                Case "exchequer"
                    pnlConn = pnlExchequer
                    LoadExchequerOptions()
                Case "sage50"
                    pnlConn = pnlSage
                    LoadSageOptions()
                Case Else
                    pnlConn = pnlNone
            End Select
            pnlConn.Visible = True
            ' Form height follows the shown panel: a panel preferring 120 pixels gives a height of
            ' 300.
            Height = 180 + pnlConn.PreferredSize.Height
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub


    Private Sub LoadExchequerOptions()
        Dim connName As ModuleConnection = conn.ModuleConnections.First()
        ' For this system, the stored connection parameters are taken as the data path itself.
        txtExchDataPath.Text = App.GetPsSystem().GetConnectionParameters(connName.ConnectionName)
        ' The per-company option counts as on only when it is "1"; any other value, including
        ' blank, leaves the box unchecked.
        chkExchMapNetworkDrive.Checked = App.GetPsSystem().GetSystemOption("automation service map drive", connName.OperatingCompany.OperatingCompanyCode) = "1"

        If Not String.IsNullOrWhiteSpace(txtExchDataPath.Text) Then
            'Look up the network drive path connected to this Exchequer data path
            Dim driveLetter As String = txtExchDataPath.Text.Substring(0, 1).ToUpper()
            Using appProfile = New AppProfile(App)
                txtExchNetworkDrivePath.Text = appProfile.GetProfileSetting("Network Shares", driveLetter, "")
            End Using
        End If
    End Sub

    Private Sub ShowSageMismatchWarning(field As String, acsValue As String, crmValue As String)
        MessageBox.Show(
            "Warning: Configured AcsSop " & field & " does not match CRM connection " & field & Environment.NewLine & Environment.NewLine &
            "AcsSop:" & Environment.NewLine &
            acsValue & Environment.NewLine & Environment.NewLine &
            "CRM:" & Environment.NewLine &
            crmValue & Environment.NewLine & Environment.NewLine &
            "Save this dialog to use values from the CRM connection", field & " mismatch", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Private Sub LoadSageOptions()
        Dim connName As ModuleConnection = conn.ModuleConnections.First()
        Dim params As String = App.GetPsSystem().GetConnectionParameters(connName.ConnectionName)
        ' The first 15 characters of the parameters are dropped before splitting; a shorter string
        ' throws here.
        params = params.Substring(15)
        ' The remaining text is read as key=value pairs separated by semicolons. For example,
        ' "DataPath=X:\Acc;UID=manager" fills the data path and the user, and other keys are
        ' ignored.
        Dim cparams = params.Split(";"c)
        For Each p In cparams
            Dim kv = p.Split("="c)
            If kv(0).Equals("datapath", StringComparison.OrdinalIgnoreCase) Then
                txtSageDataPath.Text = kv(1)
                Dim acpath As Object = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Adept Computer Support Ltd\AcsSop", "DataPath", "")
                ' Registry.GetValue gives "" for a missing value and Nothing for a missing key,
                ' and both skip the warning. The text box keeps the connection's value, which
                ' SaveSageOptions writes over the registry.
                If Not String.IsNullOrWhiteSpace(acpath) AndAlso acpath <> txtSageDataPath.Text Then ShowSageMismatchWarning("Data Path", acpath, txtSageDataPath.Text)
            ElseIf kv(0).Equals("uid", StringComparison.OrdinalIgnoreCase) Then
                txtSageUser.Text = kv(1)
                Dim acuser As Object = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Adept Computer Support Ltd\AcsSop", "UserName", "")
                If Not String.IsNullOrWhiteSpace(acuser) AndAlso acuser <> txtSageUser.Text Then ShowSageMismatchWarning("User Name", acuser, txtSageUser.Text)
            End If
        Next

        'Load Sage license key
        Dim uiKey As Object = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Adept Computer Support Ltd\GlobalSettings", "ConnectorKY", "")
        ' The per-company system option takes priority. The registry key is used only when that
        ' option is blank; otherwise a registry key that differs raises a warning.
        txtSageKey.Text = App.GetPsSystem().GetSystemOption("sage 50 license key", connName.OperatingCompany.OperatingCompanyCode)
        If String.IsNullOrWhiteSpace(txtSageKey.Text) Then
            txtSageKey.Text = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Adept Computer Support Ltd\GlobalSettings", "ConnectorKY", "")
        ElseIf txtSageKey.Text <> uiKey Then
            ShowSageMismatchWarning("License Key", uiKey, txtSageKey.Text)
        End If

        ' These two fields have no database source, so they are shown straight from the
        ' machine-wide registry key.
        txtSageLicensedTo.Text = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Adept Computer Support Ltd\AcsSop", "LicensedTo", "")
        txtSageSerial.Text = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Adept Computer Support Ltd\AcsSop", "SerialNo", "")
    End Sub
    ''' <summary>
    ''' Each value goes to the current-user, machine-wide and default-user hives. A refused write
    ''' throws, and the exception reaches btnSave_Click's Catch, leaving the later options
    ''' unwritten.
    ''' </summary>
    Private Sub SaveSageOption(key As String, value As String)
        Registry.SetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Adept Computer Support Ltd\AcsSop", key, value)
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Adept Computer Support Ltd\AcsSop", key, value)
        Registry.SetValue("HKEY_USERS\.DEFAULT\Software\VB and VBA Program Settings\Adept Computer Support Ltd\AcsSop", key, value)

        If key = "LicenceKey" Then 'Licence key has to go in multiple places
            Registry.SetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Adept Computer Support Ltd\GlobalSettings", "ConnectorKY", txtSageKey.Text)
            Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Adept Computer Support Ltd\GlobalSettings", "ConnectorKY", txtSageKey.Text)
            Registry.SetValue("HKEY_USERS\.DEFAULT\Software\VB and VBA Program Settings\Adept Computer Support Ltd\GlobalSettings", "ConnectorKY", txtSageKey.Text)
        End If
    End Sub
    Private Sub SaveSageOptions()
        SaveSageOption("DataPath", txtSageDataPath.Text)
        SaveSageOption("UserName", txtSageUser.Text)
        SaveSageOption("LicensedTo", txtSageLicensedTo.Text)
        SaveSageOption("LicenceKey", txtSageKey.Text)
        SaveSageOption("SerialNo", txtSageSerial.Text)

        MessageBox.Show("The application will now restart.")
        ' Application.Restart closes and relaunches the application; btnSave_Click then calls
        ' Me.Close.
        Application.Restart()
    End Sub


    Private Sub SaveExchequerOptions()
        Using appProfile As New AppProfile(App)
            Dim conName As ModuleConnection = conn.ModuleConnections.First()
            If chkExchMapNetworkDrive.Checked Then
                ' Returns before any write and without restarting; btnSave_Click then leaves the
                ' form open so the path can be entered.
                If String.IsNullOrWhiteSpace(txtExchNetworkDrivePath.Text) Then
                    MessageBox.Show("You must specify a network drive path.")
                    Exit Sub
                End If

                'Map network drive to our connection's data path
                Dim driveLetter As String = txtExchDataPath.Text.Substring(0, 1).ToUpper()
                ' Stores the share path as the "Network Shares" setting named by the drive letter,
                ' which LoadExchequerOptions reads back through AppProfile.
                App.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("CALL dba.system_setusersetting(?,?,?,?,?)", New Object() {"%", "%", "Network Shares", driveLetter, txtExchNetworkDrivePath.Text})
            End If

            'Set Exchequer Datapath on chosen Opco
            App.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("update dba.system_dbconnections set parameters = ? where connection_name = ?", New Object() {txtExchDataPath.Text, conName.ConnectionName})

            'Save map network drive option
            App.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("INSERT INTO ""DBA"".""options_homecurrency"" (""Option"",""value"",""opco_code"") ON EXISTING UPDATE VALUES (?,?,?)", New Object() {"automation service map drive", If(chkExchMapNetworkDrive.Checked, "1", "0"), conName.OperatingCompany.OperatingCompanyCode})

            'Clear cached files
            Dim cacheFolderName As String = System.IO.Path.GetDirectoryName(App.GetCacheManager().GetCachedReportFileName("x", ""))
            For Each sFile As String In System.IO.Directory.GetFiles(cacheFolderName, "*.psdwfs")
                System.IO.File.Delete(sFile)
            Next

            'Restart the app to re-establish connections and update datawindows
            MessageBox.Show("The application will now restart.")
            Application.Restart()
        End Using
    End Sub
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            ' If conn is Nothing this throws, and the Catch reports it.
            Select Case LCase(conn.System)
                Case "exchequer"
                    SaveExchequerOptions()
                    ' Repeats the check that made SaveExchequerOptions return early, so the form
                    ' stays open for the missing network path.
                    If chkExchMapNetworkDrive.Checked AndAlso String.IsNullOrWhiteSpace(txtExchNetworkDrivePath.Text) Then Exit Sub
                Case "sage50"
                    SaveSageOptions()
            End Select
            Me.Close()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub chkExchMapNetworkDrive_CheckedChanged(sender As Object, e As EventArgs) Handles chkExchMapNetworkDrive.CheckedChanged
        ' The share path is editable only while mapping is on, and SaveExchequerOptions tests the
        ' same checked state.
        txtExchNetworkDrivePath.Enabled = chkExchMapNetworkDrive.Checked
    End Sub
    Private Sub btnBrowseExchDataPath_Click(sender As Object, e As EventArgs) Handles btnBrowseExchDataPath.Click
        Using browse As New FolderBrowserDialog
            ' The dialog opens at the current text; Cancel leaves the text unchanged.
            browse.SelectedPath = txtExchDataPath.Text
            If browse.ShowDialog() = DialogResult.OK Then
                txtExchDataPath.Text = browse.SelectedPath
            End If
        End Using
    End Sub
    Private Sub btnBrowseExchNetworkDrivePath_Click(sender As Object, e As EventArgs) Handles btnBrowseExchNetworkDrivePath.Click
        Using browse As New FolderBrowserDialog
            browse.SelectedPath = txtExchNetworkDrivePath.Text
            If browse.ShowDialog() = DialogResult.OK Then
                txtExchNetworkDrivePath.Text = browse.SelectedPath
            End If
        End Using
    End Sub
End Class
