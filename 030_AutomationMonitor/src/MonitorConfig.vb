' Builds the monitor's configuration from an INI-style file read by ConfigReader, whose path comes
' from the registry or, failing that, from the executable's folder. Load must run before Profiles
' or HasEmailProfiles is used, because Profiles stays Nothing until then. Each section named
' "<id>-settings", together with an optional "<id>-emails" section, becomes one MonitorProfile
' through ProcessProfile, and the two GetSectionValue overloads decide whether a missing option
' throws or takes a default. Any bad or missing required option throws, which aborts the whole
' load.
Imports WeldaVan.Core.IO
Imports Microsoft.Win32
Imports System.IO

Public Class MonitorConfig
    Public MemoryWarning As Threshold
    Public MemoryCritical As Threshold
    Public LogEnabled As Boolean
    Public Profiles As List(Of MonitorProfile)

    Public ReadOnly Property HasEmailProfiles As Boolean
        Get
            ' True as soon as one profile has recipients; Any throws ArgumentNullException if Load
            ' has not yet filled Profiles.
            Return Profiles.Any(Function(p) p.HasEmailRecipients)
        End Get
    End Property

    Public Shared Function GetConfigPath() As String
        ' A non-empty registry value wins outright and is returned without checking that the file
        ' exists; only the fallback path is checked.
        Dim configPath As String = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "AutomationMonitorConfigLocation", ""), String)

        If String.IsNullOrEmpty(configPath) Then
            ' Get the executing directory. This is different than assembly Location when loaded from a different location to execute.
            Dim executingPath = CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\AutomationMonitor.exe", "", ""), String)
            Dim pathInvalid As Boolean = False

            ' When the App Paths key is missing, GetValue returns Nothing and the assembly
            ' location is used instead. Quotes are stripped, so a quoted
            ' "C:\Apps\AutomationMonitor.exe" yields C:\Apps\monitorconfig.ini.
            executingPath = If(executingPath, System.Reflection.Assembly.GetExecutingAssembly().Location).Replace("""", "")

            ' An App Paths value that exists but is empty stays "" here rather than falling back,
            ' and so ends in FileNotFoundException.
            If Not String.IsNullOrEmpty(executingPath) Then
                configPath = Path.GetDirectoryName(executingPath) & "\monitorconfig.ini"

                If Not File.Exists(configPath) Then
                    pathInvalid = True
                End If
            Else
                pathInvalid = True
            End If

            If pathInvalid Then
                Throw New System.IO.FileNotFoundException("Automation Monitor config path not set")
            End If
        End If

        Return configPath
    End Function

    Private ReadOnly Property UseMultipleProfiles As Boolean
        Get
            ' Only the exact string "1" enables this; "0", "true" or a missing value all give
            ' False.
            Return "1".Equals(CType(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "Use Profile Prefix", "0"), String))
        End Get
    End Property

    Public Sub Load()
        ' Profiles is replaced with a fresh list, so calling Load again does not duplicate
        ' profiles.
        Profiles = New List(Of MonitorProfile)()
        Dim configPath As String = GetConfigPath()

        Logger.LogOutput("Loading config file: " & configPath, "automationmonitor")

        Dim config As New ConfigReader(configPath)
        config.Read()

        ' This is the new way preferred - a monitor profile section is specified by [GUID-settings]
        If config.Sections.Any(Function(p) p.Key.EndsWith("-settings")) Then
            ' Sections without the "-settings" suffix, including the global "settings" section,
            ' are skipped here.
            For Each section In config.Sections.Keys()
                Dim profileId As String

                If section.EndsWith("-settings") Then
                    ' For example, "abc-settings" gives the id "abc", whose addresses are then
                    ' taken from "abc-emails".
                    profileId = section.Substring(0, section.Length - "-settings".Length)
                    Dim emails As Dictionary(Of String, String) = Nothing

                    ' With no matching emails section, emails stays Nothing and the profile ends
                    ' up with no addresses.
                    If config.Sections.ContainsKey(profileId & "-emails") Then
                        emails = config.Sections(profileId & "-emails")
                    End If

                    ProcessProfile(profileId, config.Sections(section), emails)
                End If
            Next
        Else
        End If

        ' Load global warning/critical properties.
        MemoryWarning = New Threshold(config.GetValue("settings", "memwarning", "80%"))
        ' Both thresholds are read from the global "settings" section whichever profile layout was
        ' found, with defaults of 80% and 95%.
        MemoryCritical = New Threshold(config.GetValue("settings", "memcritical", "95%"))
    End Sub

    Private Sub ProcessProfile(ByVal id As String, settings As Dictionary(Of String, String), emails As Dictionary(Of String, String))
        Dim profile As New MonitorProfile(id, Me)

        ' The sectionName argument "settings" is used only in error text; the lookup itself goes
        ' to this profile's own dictionary.
        profile.Publisher = GetSectionValue(settings, "settings", "publisher", id, "")

        If profile.Publisher = "" Then Throw New Exception("Error processing profile " & id & ": Invalid/missing Profile ID specified in settings section")

        ' Only the values of the emails section are used as addresses; its keys are ignored.
        profile.EmailAddresses = If(emails Is Nothing, Nothing, emails.Select(Function(kvp) kvp.Value))

        ' The interval is given in hours (default 6), and CDbl throws on text that is not a
        ' number. A value of 0.05 hours is 3 minutes, which is raised to the 5-minute floor on the
        ' next line.
        profile.EmailInterval = TimeSpan.FromHours(CDbl(GetSectionValue(settings, "settings", "emailinterval", id, "6")))
        If profile.EmailInterval.TotalMinutes < 5 Then profile.EmailInterval = TimeSpan.FromMinutes(5)

        profile.Password = GetSectionValue(settings, "settings", "password", id, Nothing)

        ' Check for encrypted password if not set above.
        If profile.Password Is Nothing Then
            ' With no plain password, "passwordsec" becomes required: the four-argument overload
            ' throws if it is absent.
            profile.Password = Encryption.Decrypt(GetSectionValue(settings, "settings", "passwordsec", id))
        End If

        ' CBool accepts "True"/"False" or numeric text, so "1" gives True and "0" gives False.
        profile.SendEmails = CBool(GetSectionValue(settings, "settings", "sendemails", id, "1"))

        profile.Username = GetSectionValue(settings, "settings", "username", id)

        ' Set the last email sent date if app key found
        Dim lastEmailSentDate As String = profile.GetSetting("AutomationMonitorLastEmail", "")

        ' With no stored date, the last send is treated as exactly one interval ago.
        If String.IsNullOrEmpty(lastEmailSentDate) Then
            profile.LastEmailSent = DateTime.Now.Subtract(profile.EmailInterval)
        Else
            ' Parsed with the current culture; text that will not parse throws and aborts Load.
            profile.LastEmailSent = DateTime.Parse(lastEmailSentDate)
        End If

        Logger.LogOutput("Added profile: " & profile.ToString(), "automationmonitor")
        Logger.LogOutput(String.Format("Publisher={0};User={1};Password={2};Emails={3};EmailInterval={4};SendEmails={5}",
                                       profile.Publisher, profile.Username, "********", If(profile.EmailAddresses IsNot Nothing,
                                                                                                 String.Join(",", profile.EmailAddresses.ToArray()),
                                                                                                 ""), profile.EmailInterval.TotalHours & "H",
                                       If(profile.SendEmails, "True", "False")), "automationmonitor_verbose")

        Profiles.Add(profile)
    End Sub


    Private Function GetSectionValue(section As Dictionary(Of String, String), sectionName As String, optionName As String, profileName As String) As String
        Try
            ' A missing key throws KeyNotFoundException, which is rethrown as an
            ' ApplicationException naming the option, the section and, when it is non-empty, the
            ' profile.
            Return section.Item(optionName)

        Catch ex As Exception
            Throw New ApplicationException("Option " & optionName & " not found in config file section " & sectionName & If(profileName <> "", " for " & profileName, ""))
        End Try
    End Function

    Private Function GetSectionValue(section As Dictionary(Of String, String), sectionName As String, optionName As String, profileName As String, defaultValue As String) As String
        Dim value As String

        Try
            ' Any failure of the lookup, not only a missing key, falls back to defaultValue, which
            ' may itself be Nothing.
            value = section.Item(optionName)
        Catch ex As Exception
            value = defaultValue
        End Try

        Return value
    End Function

End Class
