' Edits file-logging settings: a log folder, a duration in hours and a comma-separated schedule
' list. On load it shows the stored values and whether logging is on. Save persists them through
' AutomationSettings, FileLogger and the registry, then switches the shared App logger on until
' now plus the duration. Stop switches it off, and both buttons close the form.
Imports Microsoft.Win32
Imports WeldaVan
Imports WeldaVan.Configuration

Public Class LogOptionsForm

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        txtLogPath.Text = AutomationSettings.LogFileLocation

        ' Load log schedules config
        txtLogForSchedules.Text = FileLogger.GetLogForSchedules()
        ' True when the duration control's enabled state equals the stored enabled flag; only then
        ' is the status label below set.
        Dim loggerRunning = nudDuration.Enabled = FileLogger.IsLogFileEnabled()
        Dim logger = App.SharedInstance.GetLogger()
        logger.WriteLine("Log configuration opened.")

        If loggerRunning Then
            Dim expiry = FileLogger.GetLoggingExpiry()
            ' A missing or past expiry reports logging as off, even though the enabled flag may
            ' still be set.
            If FileLogger.HasLoggingExpired() OrElse Not expiry.HasValue Then
                lblLogEnabled.Text = "Logging is currently off"
            Else
                UpdateStatus()
                lblLogEnabled.Text = "Logging is currently on until " + expiry.Value.ToString("r")
            End If
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        AutomationSettings.LogFileLocation = txtLogPath.Text
        Dim logger = App.SharedInstance.GetLogger()
        FileLogger.SetLogFileEnabledKey(True)
        ' Expiry is counted from the moment of saving, e.g. a duration of 2 saved at 10:00 stores
        ' 12:00.
        FileLogger.SetLoggingExpiryKey(DateTime.Now.AddHours(Convert.ToDouble(nudDuration.Value)))
        FileLogger.SetLogForSchedules(GetLogForSchedulesText())
        ' The registry keeps the folder plus automation.log, a different file name from the one
        ' the logger writes below.
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "LogFileLocation", txtLogPath.Text + "\automation.log")
        logger.SetLogFile(AutomationSettings.LogFileLocation + "\Automation Manager.Log")
        logger.RefreshExpiry()
        logger.SetLogEnabled(True)
        Me.Close()
    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        FileLogger.SetLogFileEnabledKey(False)
        App.SharedInstance.GetLogger().SetLogEnabled(False)
        nudDuration.Enabled = True

        Me.Close()
    End Sub

    Private Sub btnLogPath_Click(sender As Object, e As EventArgs) Handles btnLogPath.Click
        Using dialog = New FolderBrowserDialog
            dialog.SelectedPath = txtLogPath.Text
            If dialog.ShowDialog() = DialogResult.OK Then
                txtLogPath.Text = dialog.SelectedPath
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Drops empty entries, so "a,,b," becomes "a,b"; spaces around names are kept.
    ''' </summary>
    Private Function GetLogForSchedulesText() As String
        Dim txt = txtLogForSchedules.Text
        Dim list = txt.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
        Return String.Join(",", list)
    End Function

    Private Sub UpdateStatus()
        If nudDuration.Enabled Then
            ' Preview only; Save recomputes the expiry from its own current time.
            lblStatus.Text = "Logging will be enabled until: " + Environment.NewLine + Date.Now.Add(TimeSpan.FromHours(Convert.ToDouble(nudDuration.Value))).ToString("r")
        Else
            lblStatus.Text = ""
        End If
    End Sub

    Private Sub nudDuration_ValueChanged(sender As Object, e As EventArgs) Handles nudDuration.ValueChanged
        UpdateStatus()
    End Sub
End Class
