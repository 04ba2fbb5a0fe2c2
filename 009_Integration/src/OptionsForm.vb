' Reads, edits and saves three path settings stored as string values under one registry key in
' HKEY_LOCAL_MACHINE: the InstallUtil executable, the integration service executable and a log
' folder. On load the values fill the text boxes, and Save writes all three boxes back to the same
' key and closes with OK, while Cancel closes without writing. The browse buttons open file or
' folder pickers that start in the current path when it exists. Every handler passes exceptions to
' the shared error manager, so a failure leaves the form open.
Imports System.IO
Imports WeldaVan

Public Class OptionsForm
    Inherits WeldaVan.UI.Forms.BaseForm

    Private Sub LoadSettings()

        ' GetValue returns the "" default when the value is missing but Nothing when the key
        ' itself is absent; in VB, Nothing = "" is True, so both cases fall back to the .NET 4
        ' InstallUtil path under windir.
        Dim strResult As String = CType(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "InstallUtilLocation-v4", ""), String)
        If strResult = "" Then
            strResult = Environment.GetEnvironmentVariable("windir") & "\Microsoft.NET\Framework\v4.0.30319\InstallUtil.exe"
        End If
        Me.txtInstallUtilLocation.Text = strResult

        ' No fallback here, so a missing key or value leaves the text box empty.
        strResult = CType(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "ServiceLocation", ""), String)
        Me.txtZalbeZaLocation.Text = strResult

        strResult = CType(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "LogFileLocation", ""), String)
        Me.txtLogFileLocation.Text = strResult

    End Sub
    Private Sub SaveSettings()

        Dim strLocation As String = Me.txtInstallUtilLocation.Text
        ' SetValue creates the key if needed and stores each value as a string; without write
        ' access to this hive it throws, and because the writes run one after another, values
        ' written before the failure stay changed.
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "InstallUtilLocation-v4", strLocation)

        strLocation = Me.txtZalbeZaLocation.Text
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "ServiceLocation", strLocation)

        strLocation = Me.txtLogFileLocation.Text
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "LogFileLocation", strLocation)

    End Sub
    Private Sub cbInstallUtilLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbInstallUtilLocation.Click
        Try
            Dim ofdFile As New OpenFileDialog
            Dim strStartingFolder As String

            ' A starting folder is used only when the text names an existing file; otherwise the
            ' empty string leaves the dialog at its own default folder.
            If Me.txtInstallUtilLocation.Text <> "" Then
                Dim ofi As New System.IO.FileInfo(Me.txtInstallUtilLocation.Text)
                If ofi.Exists Then
                    strStartingFolder = ofi.Directory.FullName
                Else
                    strStartingFolder = ""
                End If
            Else
                strStartingFolder = ""
            End If

            ofdFile.AddExtension = True
            ofdFile.CheckFileExists = True
            ofdFile.Filter = "Executable files (*.exe)|*.exe|All files (*.*)|*.*"
            ofdFile.InitialDirectory = strStartingFolder
            ofdFile.Title = "Microsoft .Net InstallUtil Location"
            ' The dialog result is not checked; a new dialog's FileName stays empty on cancel, so
            ' the test below keeps the text box unchanged.
            ofdFile.ShowDialog(Me)
            If ofdFile.FileName <> "" Then
                Me.txtInstallUtilLocation.Text = ofdFile.FileName
            End If
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub OptionsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadSettings()
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub cbCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub cbSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbSave.Click
        Try
            ' Saving runs first, so if a registry write throws, DialogResult is never set to OK
            ' and the form stays open.
            SaveSettings()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub cbZalbeZaLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbZalbeZaLocation.Click
        Try
            Dim ofdFile As New OpenFileDialog
            Dim strStartingFolder As String

            ' Same seeding rule as the InstallUtil browse: start in the file's folder only if the
            ' file exists.
            If Me.txtZalbeZaLocation.Text <> "" Then
                Dim ofi As New System.IO.FileInfo(Me.txtZalbeZaLocation.Text)
                If ofi.Exists Then
                    strStartingFolder = ofi.Directory.FullName
                Else
                    strStartingFolder = ""
                End If
            Else
                strStartingFolder = ""
            End If

            ofdFile.AddExtension = True
            ofdFile.CheckFileExists = True
            ofdFile.Filter = "Executable files (*.exe)|*.exe|All files (*.*)|*.*"
            ofdFile.InitialDirectory = strStartingFolder
            ofdFile.Title = "WeldaVan Integration Service EXE Location"
            ofdFile.ShowDialog(Me)
            If ofdFile.FileName <> "" Then
                Me.txtZalbeZaLocation.Text = ofdFile.FileName
            End If
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub cbLogFileLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbLogFileLocation.Click
        Try
            Dim frmDialog As New FolderBrowserDialog
            Dim strStartingLocation As String

            ' Only an existing directory seeds the picker; its FullName is used, so a relative
            ' path is expanded.
            If Me.txtLogFileLocation.Text <> "" Then
                Dim di As New DirectoryInfo(Me.txtLogFileLocation.Text)
                If di.Exists Then
                    strStartingLocation = di.FullName
                Else
                    strStartingLocation = ""
                End If
            Else
                strStartingLocation = ""
            End If


            frmDialog.SelectedPath = strStartingLocation
            frmDialog.RootFolder = Environment.SpecialFolder.Desktop
            frmDialog.ShowNewFolderButton = True
            frmDialog.ShowDialog(Me)
            ' On cancel SelectedPath keeps the seeded value, so an existing folder is written back
            ' in its full form and an empty or missing one leaves the box as it was.
            If frmDialog.SelectedPath <> "" Then
                Me.txtLogFileLocation.Text = frmDialog.SelectedPath
            End If
        Catch ex As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub


End Class
