Imports System.IO

''' <summary>
''' The Automation Monitor's monitorconfig.ini as the manager edits it: 030's ConfigReader (the same file, read the
''' same way) plus what the manager does to it, finding it, upgrading it, adding the logged-in profile, saving.
''' </summary>
Public Class ConfigHelper
    Inherits ConfigReader

    Public Sub New(as_filePath As String)
        MyBase.New(as_filePath)
    End Sub

    ''' <summary>
    ''' Where the monitor reads its configuration (030's own lookup).
    ''' </summary>
    Public Shared Function GetConfigPath() As String
        Return MonitorConfig.GetConfigPath()
    End Function

    ''' <summary>
    ''' Gives a file without the global section the one the monitor and the manager's global page read (memwarning,
    ''' memcritical at the monitor's defaults). Returns 1 when the file changed, -1 when it was current.
    ''' </summary>
    Public Function Upgrade() As Integer
        Dim changed As Boolean = False

        If Not Sections.ContainsKey("settings") Then
            Sections.Add("settings", New Dictionary(Of String, String))
            changed = True
        End If

        For Each setting In {New KeyValuePair(Of String, String)("memwarning", "80%"), New KeyValuePair(Of String, String)("memcritical", "95%")}
            If Not Sections("settings").ContainsKey(setting.Key) Then
                Sections("settings").Add(setting.Key, setting.Value)
                changed = True
            End If
        Next

        Return If(changed, 1, -1)
    End Function

    ''' <summary>
    ''' Adds the sections of a profile that has none (publisher consolidated, e-mails off, no recipients) and saves.
    ''' </summary>
    Public Sub DefaultProfileConfig(as_profileId As String)
        Dim key As String = as_profileId.ToLower()

        If Sections.ContainsKey(key & "-settings") Then Return

        Sections.Add(key & "-settings", New Dictionary(Of String, String) From {
            {"publisher", "consolidated"}, {"username", ""}, {"password", ""}, {"sendemails", "0"}, {"emailinterval", "6"}})
        Sections.Add(key & "-emails", New Dictionary(Of String, String))
        Save()
    End Sub

    ''' <summary>
    ''' Writes every section back as "[section]" and "key=value" lines, which Read reads back unchanged.
    ''' </summary>
    Public Sub Save()
        Using writer As New StreamWriter(FilePath, False)
            For Each section In Sections
                writer.WriteLine("[" & section.Key & "]")

                For Each setting In section.Value
                    writer.WriteLine(setting.Key & "=" & setting.Value)
                Next

                writer.WriteLine()
            Next
        End Using
    End Sub
End Class
