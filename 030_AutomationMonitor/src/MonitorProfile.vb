' Represents one monitored database profile: its ODBC credentials, its email settings and a lazily
' opened connection, used to build and send a periodic run report. SendEmailReport loops for ever.
' GenerateRunReport queries the database through Connection, and its result goes to SendEmail,
' which adds machine, memory, component-version and threshold sections, sends to each recipient
' through a web service client and always disconnects afterwards; the next Connection access
' reopens. Every profile shares the web client, while the auth key and opco descriptions are
' cached per instance.
Option Explicit On 

Imports System.Data
Imports System.Data.Odbc
Imports WeldaVan
Imports System.Threading
Imports System.Xml.Linq

Public Class MonitorProfile
    Private Shared _webClient As BraberexWeb.ProfilesClient
    Private Shared ReadOnly Property WebClient As BraberexWeb.ProfilesClient
        Get
            ' Created on first use; the development or live endpoint configuration is chosen once
            ' from the installation and then kept for every profile in the process.
            If _webClient Is Nothing Then
                If App.SharedInstance.GetInstallation.IsDevelopmentEnvironment Then
                    _webClient = New BraberexWeb.ProfilesClient("Dev_IProfiles")
                Else
                    _webClient = New BraberexWeb.ProfilesClient("Live_IProfiles")
                End If
            End If

            Return _webClient
        End Get
    End Property

    Private _authKey As String = Nothing
    Private _opcoLookup As New Dictionary(Of String, String)

    Public Property Config As MonitorConfig
    Public Property ProfileId As String
    Public Property EmailInterval As TimeSpan
    Public Property Publisher As String
    Public Property Username As String
    Public Property Password As String
    Public Property SendEmails As Boolean
    Public Property EmailAddresses As IEnumerable(Of String)
    Public Property LastEmailSent As DateTime

    Public ReadOnly Property HasEmailRecipients
        Get
            Return SendEmails AndAlso EmailAddresses IsNot Nothing AndAlso EmailAddresses.Count > 0
        End Get
    End Property
    Public ReadOnly Property ConnectionString As String
        Get
            Return Database.Utility.GetConnectionString(ProfileId, Publisher, Username, Password, "odbc")
        End Get
    End Property

    Private _connection As OdbcConnection
    Public ReadOnly Property Connection As OdbcConnection
        Get
            ' Reopens when there is no connection yet or its state is anything but Open, as after
            ' Disconnect, building a fresh connection string from the current properties.
            If _connection Is Nothing OrElse _connection.State <> ConnectionState.Open Then
                Logger.LogOutput("Connecting to " & ToString(), "automationmonitor_verbose")
                _connection = New OdbcConnection(ConnectionString)
                _connection.Open()
            End If

            Return _connection
        End Get
    End Property

    Public Sub New(as_profileId As String, ao_config As MonitorConfig)
        ProfileId = as_profileId
        Config = ao_config
    End Sub

    Private Sub ComputeAuthKey()
        Using cmd As New OdbcCommand(My.Resources.GetAuthInfoSQL, Connection)
            ' The key is the profile id, an underscore and the query's scalar result, e.g.
            ' "P1_abc"; it is computed once per instance and then reused by SendEmail.
            _authKey = ProfileId & "_" & cmd.ExecuteScalar
        End Using
    End Sub

    Public Sub Disconnect()
        Logger.LogOutput("Disconnecting from " & ToString(), "automationmonitor_verbose")

        ' Because this goes through the Connection property, a connection that is not open is
        ' first opened and then disposed.
        Connection.Dispose()
        _connection = Nothing
    End Sub

    Public Function GetSetting(as_settingName As String, as_defaultValue As String) As String
        ' The value name joins the setting name and ToString, e.g. "AutomationMonitorLastEmail
        ' {Profile='P1';Publisher='X'}", so each profile and publisher pair keeps separate values;
        ' the default is returned when the value is absent.
        Return Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", as_settingName & " " & ToString(), as_defaultValue)
    End Function

    Public Sub SetSetting(as_settingName As String, as_value As String)
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", as_settingName & " " & ToString(), as_value)
    End Sub

    Public Sub SendEmailReport()
        While True
            Try
                Dim ls_subject As String = EmailBuilder.GetSubject("Automation Monitor Run Report", Config)
                Logger.LogEvent("Sending email report for " + ToString(), EventLogEntryType.Information, 1, "automationmonitor")

                SendEmail(GenerateRunReport(), ls_subject)

                ' Reached only when SendEmail did not throw, and SendEmail throws if any single
                ' recipient failed, so a partial send leaves LastEmailSent and the registry
                ' unchanged.
                LastEmailSent = DateTime.Now
                SetSetting("AutomationMonitorLastEmail", LastEmailSent.ToString())

                Logger.LogEvent("Sent email report for " & ToString() & " - Next email scheduled for " & LastEmailSent.Add(EmailInterval).ToString() & ".", EventLogEntryType.Information, 1, "automationmonitor")
            Catch ex As System.Exception
                Logger.LogEvent("Sending email report for " & ToString() & " failed: " & ex.ToString, EventLogEntryType.Error, 1, "automationmonitor")
            End Try

            ' Sleeps a full interval after each attempt, successful or not; the interval must stay
            ' below about 24.8 days, the largest millisecond count CInt can hold.
            Threading.Thread.Sleep(CInt(EmailInterval.TotalMilliseconds))
        End While
    End Sub

    Public Sub SendEmail(as_message As String, as_subject As String)
        Try
            If _authKey Is Nothing Then
                ComputeAuthKey()
                Logger.LogOutput("Computed auth key (" & ToString() & "): " & _authKey, "automationmonitor_verbose")
            End If

            '***** COMPOSE THE MESSAGE *****
            Dim ls_mem As String = EmailBuilder.GetRamUsage()
            Dim ls_comp As String = EmailBuilder.GetComponentVersions(Connection)
            Dim ls_thres As String = EmailBuilder.GetMemoryThresholds(Config)

            Dim lx_header = New XElement(XName.Get("div", ""))
            lx_header.Add(New XElement(XName.Get("span", ""), "Machine: ", Environment.ExpandEnvironmentVariables("%USERDOMAIN%\%USERNAME%")))

            Dim ls_content As String = lx_header.ToString()
            ' When ServiceRobustness reports critical or warning, the memory usage goes before the
            ' message; otherwise it follows the component versions.
            If ServiceRobustness.IsCritical OrElse ServiceRobustness.IsWarning Then ls_content &= ls_mem
            ls_content &= as_message
            ls_content &= ls_comp

            If Not ServiceRobustness.IsCritical AndAlso Not ServiceRobustness.IsWarning Then ls_content &= ls_mem
            ls_content &= ls_thres

            Logger.LogOutput("Sending email: Subject=" & as_subject & "; Content=" & vbCrLf & ls_content, "automationmonitor_verbose")

            '***** SEND THE MESSSAGE *****
            Dim ls_errorMessage As String = ""

            ' Each recipient is tried on its own, so one failure does not stop the rest; the
            ' errors are gathered and thrown together afterwards.
            For Each ls_recipient In EmailAddresses
                Try
                    Logger.LogOutput("Sending email to " & ls_recipient, "automationmonitor")
                    WebClient.SendEmail(_authKey, as_subject, ls_content, ls_recipient, "Automation Monitor", Nothing)
                Catch ex As Exception
                    Logger.LogOutput("Send Email to " & ls_recipient & " failed: " & ex.ToString, "automationmonitor")
                    ls_errorMessage &= "Send Email to " & ls_recipient & " failed: " & ex.ToString & vbCrLf
                End Try
            Next

            If ls_errorMessage <> "" Then Throw New ApplicationException(ls_errorMessage)
        Finally
            ' Runs on success and failure alike, closing the connection that GenerateRunReport and
            ' the builders used.
            Disconnect()
        End Try
    End Sub

    Private Function GenerateRunReport() As String
        '***** COMPOSE THE MESSAGE *****
        Dim lb_encounteredError As Boolean = False
        Return EmailBuilder.GetRunSummary(Connection, Me, lb_encounteredError) & vbCrLf & EmailBuilder.GetRunsTable(Connection, lb_encounteredError)
    End Function

    Public Function GetOpcoDescription(as_opco As String)
        ' Results are cached per instance, including "Unknown" for codes with no row, so each code
        ' is queried only once.
        If _opcoLookup.ContainsKey(as_opco) Then Return _opcoLookup(as_opco)

        Dim ls_description = "Unknown"

        ' ODBC binds ? placeholders by position, so the parameter name is ignored; only the first
        ' returned row is used.
        Using cmd As New OdbcCommand("select opco_desc from dba.homecurrency where opco_code = ?", Connection)
            cmd.Parameters.AddWithValue("@opco_code", as_opco)
            Using reader = cmd.ExecuteReader()
                If reader.HasRows Then
                    While reader.Read()
                        ls_description = reader("opco_desc").ToString()
                        Exit While
                    End While
                End If
            End Using
        End Using

        _opcoLookup.Add(as_opco, ls_description)

        Return ls_description
    End Function

    ''' <summary>
    ''' This string also forms the registry value names, so changing its format orphans previously
    ''' stored settings.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "{Profile='" & ProfileId & "';Publisher='" & Publisher & "'}"
    End Function
End Class
