' Writes timestamped lines to one shared log file and messages to the Windows event log, filtered
' by section names held in a registry value. SetLogFile must run before any file write, because
' the path is only kept in the shared field; until then writes fail and fall back to the event
' log. File writes happen under so_lock, so concurrent callers never open the file at the same
' time.
Imports System.IO

Public Class Logger

    Private Shared ss_filePath As String
    Private Shared sb_logEnabled As Boolean = False
    Private Shared so_lock As New Object

    Public Shared Function SetLogFile(ByVal as_filePath As String) As Long
        Dim ll_rc As Long

        ss_filePath = as_filePath

        'Make sure the log file exists
        Dim directoryName As String
        directoryName = My.Computer.FileSystem.GetFileInfo(as_filePath).DirectoryName

        ' Creates any missing folders and then an empty file, closing the handle at once so that
        ' later StreamWriter opens are not blocked.
        Directory.CreateDirectory(directoryName)

        If Not System.IO.File.Exists(ss_filePath) Then System.IO.File.Create(ss_filePath).Close()

        Return ll_rc
    End Function

    Public Shared Property LogEnabled() As Boolean
        Get
            Return sb_logEnabled
        End Get
        Set(ByVal Value As Boolean)
            sb_logEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the registry on every call, so changes to the sections apply without a restart. A
    ''' missing key or value gives Nothing or the empty default, and either means no section is
    ''' enabled. Each comma-separated entry is tested for containing the section, ignoring case:
    ''' section "monitor" matches the entry "automationmonitor", and an empty section matches any
    ''' entry.
    ''' </summary>
    Private Shared Function IsSectionEnabled(as_section As String) As Boolean
        Dim allowedSections As String = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\WeldaVanFramework", "SystemEnabledLogSections", "")

        If String.IsNullOrEmpty(allowedSections) Then Return False

        Return allowedSections.Split(","c).Any(Function(s As String) s.IndexOf(as_section, 0, StringComparison.InvariantCultureIgnoreCase) > -1)
    End Function

    Public Shared Sub LogOutput(ByVal as_text As String, as_section As String)
        LogOutput(as_text, True, as_section)
    End Sub

    Public Shared Sub LogOutput(ByVal as_text As String, ByVal ab_append As Boolean, as_section As String)
        Try
            SyncLock so_lock
                ' Unlike LogError, this also requires LogEnabled, which starts False.
                If sb_logEnabled AndAlso IsSectionEnabled(as_section) Then
                    ' When ab_append is False the file is truncated before writing.
                    Using foutput As StreamWriter = New StreamWriter(ss_filePath, ab_append)
                        foutput.WriteLine(Format(Now(), "yyyy-MM-dd HH:mm:ss.fff") & " :-   " & as_text)
                        foutput.Flush()
                    End Using
                End If
            End SyncLock
        Catch ex As Exception
            ' Any failure, including an unset path, is written to the event log together with the
            ' text.
            EventLog.WriteEntry("WeldaVan Automation Monitor", as_text & Environment.NewLine & "Error Logging: " & ex.ToString(), EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The event log entry is always written. The file copy goes through LogOutput, so it depends
    ''' on LogEnabled and on the section, which defaults to automationmonitor.
    ''' </summary>
    Public Shared Sub LogEvent(ByVal as_message As String, ByVal ao_type As EventLogEntryType, ByVal ai_id As Integer, Optional ByVal as_section As String = "automationmonitor")
        EventLog.WriteEntry("WeldaVan Automation Monitor", as_message, ao_type, ai_id)
        LogOutput(as_message, as_section)
    End Sub

    Public Shared Sub LogError(ByVal as_text As String, as_section As String)
        LogError(as_text, True, as_section)
    End Sub

    ''' <summary>
    ''' Writes the text with no timestamp and ignores LogEnabled. The section check runs before the
    ''' lock is taken.
    ''' </summary>
    Public Shared Sub LogError(ByVal as_text As String, ByVal ab_append As Boolean, as_section As String)
        Try
            If IsSectionEnabled(as_section) Then
                SyncLock so_lock
                    Using foutput As StreamWriter = New StreamWriter(ss_filePath, ab_append)
                        foutput.WriteLine(as_text)
                    End Using
                End SyncLock
            End If
        Catch ex As Exception
            EventLog.WriteEntry("WeldaVan Automation Monitor", as_text & Environment.NewLine & "Error Logging: " & ex.ToString(), EventLogEntryType.Error)
        End Try
    End Sub

End Class
