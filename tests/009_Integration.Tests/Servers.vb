Imports System.IO
Imports WeldaVan.ODataApi

''' <summary>
''' The hosted servers the manager talks to, for the test run: the OData API stand-in (in this process, on the address
''' the installation setting ODataApiAddress gives) and the management service stand-in (its program, on 8734), both
''' knowing the test profile's sign-in token.
''' </summary>
Public Module Servers
    Public Const Token As String = "automation-009-token"
    Public ReadOnly ProfilesFile As String = Path.Combine(Path.GetTempPath(), "weldavan-009-profiles.json")
    Private _odata As ODataApiServer
    Private _management As Process

    Public Sub EnsureStarted()
        SyncLock ProfilesFile
            If _odata IsNot Nothing Then Return
            File.WriteAllText(ProfilesFile, "{""Address"":""http://127.0.0.1:8734/BraberexManagementService.Controller.svc"",""Contacts"":[{""ContNo"":1,""CompNo"":""1"",""Name"":""Test Contact"",""Profiles"":[{""Id"":1,""Name"":""Automation"",""Token"":""" & Token & """,""AccountsImportLogin"":{""username"":""dba"",""password"":""sql""},""Databases"":[{""Publisher"":""consolidated"",""Type"":""C"",""Connections"":{""odbc"":""DSN=WeldaVanCRM;{CREDENTIALS}""}}]}]}]}")
            _odata = New ODataApiServer(CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ODataApiAddress", "")), ProfileService.ConnectionString) With {.ProfilesFile = ProfilesFile}
            _odata.Start()
            Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not Directory.Exists(Path.Combine(dir.FullName, "stubs"))
                dir = dir.Parent
            End While
            Dim info As New ProcessStartInfo("mono", """" & Path.Combine(dir.FullName, "stubs", "BraberexManagementService", "bin", "Debug", "BraberexManagementService.exe") & """ """ & ProfilesFile & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
            _management = Process.Start(info)
            ' Its output is read off (a full pipe would stop it answering).
            _management.BeginOutputReadLine()
            _management.BeginErrorReadLine()
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub()
                                                                 _odata.Dispose()
                                                                 If Not _management.HasExited Then _management.Kill()
                                                             End Sub
            Dim until = Date.Now.AddSeconds(30)
            Do
                Try
                    Using c As New Net.Sockets.TcpClient("127.0.0.1", 8734)
                        Exit Do
                    End Using
                Catch ex As Net.Sockets.SocketException When Date.Now < until
                    Threading.Thread.Sleep(200)
                End Try
            Loop
            ' Listening is not yet answering: wait for its first answer.
            Do
                Dim client As New Global.Integration.ProfilesSR.ProfilesClient("BasicHttpBinding_IProfiles")
                client.InnerChannel.OperationTimeout = TimeSpan.FromSeconds(5)
                Try
                    client.GetInsiderFeatures()
                    Exit Do
                Catch ex As Exception When Date.Now < until.AddSeconds(30)
                    client.Abort()
                End Try
            Loop
        End SyncLock
    End Sub
End Module
