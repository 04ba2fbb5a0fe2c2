' Checks that the accounts data and the COM toolkit can be reached as local paths on this machine,
' which the messages give as the condition for running the import as a service. Start reads each
' accounts connection's stored path. GetLocalDataPath and ExtractPathFromNetworkShare map a
' mapped-drive path back to the local folder of a share hosted on this computer, and Start reports
' any path that differs. Start then reads the toolkit's COM registration from the registry and
' reports a fatal error if it is missing or not on a fixed drive. SwitchToLocalPath and RunEntReg
' are the solution actions. SwitchToLocalPath repeats the path lookup instead of reusing Start's
' results.
Imports Enterprise04
Imports WeldaVan.Integration.Validation
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports WeldaVan.Configuration
Imports WeldaVan.DataWindow
Imports System.IO

Public Class LocalDataValidationItem : Inherits ValidationItem

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Local Data Path"
        End Get
    End Property

    ''' <summary>
    ''' Builds a map from connection name to stored path, covering connections that are linked in
    ''' system_moduleconnections and whose dbsystem is 'exchequer'. The distinct in the query keeps
    ''' names unique, which Dictionary.Add needs because it throws on a repeated key.
    ''' </summary>
    Private Function GetConnectionParameters() As Dictionary(Of String, String)
        Dim dic_params As New Dictionary(Of String, String)

        Dim sql As String = "select distinct dbc.connection_name as connection_name from dba.system_dbconnections dbc, dba.system_moduleconnections mc where dbc.connection_name = mc.connection_name and dbsystem = 'exchequer'"

        Dim as_connection As String, as_permDir As String

        Using oFac As New DataStoreFactory(AppObject)
            Using ds As DataStore = oFac.GenerateDataStoreBySql(sql)
                ds.Retrieve()
                For li_row As Integer = 1 To ds.RowCount
                    as_connection = ds.GetItem(li_row, "system_dbconnections_connection_name")
                    as_permDir = AppObject.GetPsSystem.GetConnectionParameters(as_connection)
                    dic_params.Add(as_connection, as_permDir)
                Next li_row
            End Using
        End Using

        Return dic_params
    End Function

    Protected Overrides Sub Start()
        Dim ls_error As ValidationErrorItem
        Dim solutionItem As SolutionItem
        Dim dic_params As Dictionary(Of String, String) = GetConnectionParameters()
        Dim as_path As String, as_path2 As String, as_regCls As String, as_classId As String
        For Each ls_param In dic_params.ToList
            as_path = ls_param.Value
            ' A path on a fixed drive comes back unchanged and is skipped. A path on any other
            ' drive comes back as a local path, or as an empty string when no local equivalent is
            ' found.
            as_path2 = GetLocalDataPath(as_path)

            ' Only a problem if they're different
            If as_path2 <> as_path Then
                ' There are three outcomes. If no local equivalent exists, a warning is raised. If
                ' the local equivalent exists and the stored path is reachable, an error is raised
                ' with the switch solution. If the local path exists but the stored path does not,
                ' only a warning is raised.
                If Trim(as_path2) = "" OrElse Not Directory.Exists(as_path2) Then
                    ls_error = New ValidationErrorItem("Connection parameters do not point files on the local server", "The location of the Exchequer data must be on the local server for the Automation Service to run. If you wish to run the accounts import as a service it will need to run on the server where the Exchequer data is stored.")
                    ls_error.Severity = ErrorSeverity.Warning
                    ErrorList.Add(ls_error)
                ElseIf Directory.Exists(as_path) Then
                    ls_error = New ValidationErrorItem("Connection parameters do not point to a local address", "The location of the Exchequer data must be a network path in the connection parameters table however it should be overridden in the profile settings to a local path to run as a service.")
                    solutionItem = New SolutionItem(AppObject, "Switch to use local path", "Change the profile settings to override the connection parameters so that Exchequer will be referenced using a local path (Recommended).", AddressOf SwitchToLocalPath)
                    ' SwitchToLocalPath writes an override only when the same conditions as this
                    ' branch hold, so it touches only connections that raised this error.
                    solutionItem.AutoApplyPriority = 1
                    ls_error.AvailableSolutions.Add(solutionItem)
                    ErrorList.Add(ls_error)
                Else
                    ls_error = New ValidationErrorItem("Unable to validate the connection parameters", "We have been unable to validate the connection parameters.")
                    ls_error.Severity = ErrorSeverity.Warning
                    ErrorList.Add(ls_error)
                End If
            End If

        Next ls_param

        ' Check Toolkit registration
        as_classId = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\Enterprise04.Toolkit\Clsid", "", ""))

        ' The ProgID key's default value gives the CLSID, and that CLSID's LocalServer32 default
        ' value gives the registered server path. CStr turns a missing key's Nothing into an empty
        ' string, so a gap at either step ends in the not-registered error.
        as_regCls = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Classes\CLSID\" + as_classId + "\LocalServer32", "", ""))
        If Trim(as_regCls) = "" Then
            ls_error = New ValidationErrorItem("The COM toolkit is not registered", "The COM object Enterprice04.Toolkit cannot be found.")
            solutionItem = New SolutionItem(AppObject, "Run EntReg to register the toolkit", "This will open up the Exchequer EntReg utility. From here you will need to select COM toolkit and click start.", AddressOf RunEntReg)
            ls_error.AvailableSolutions.Add(solutionItem)
            ls_error.Severity = ErrorSeverity.Fatal
            ErrorList.Add(ls_error)
            ' Returns early because the drive check below needs a registered server path.
            Return
        End If

        Dim as_drive As String
        ' The first character of the server path is taken as its drive letter. A server on
        ' anything but a fixed drive is fatal.
        as_drive = Left(Trim(as_regCls), 1)
        Dim drive As New IO.DriveInfo(as_drive)
        If drive.DriveType <> DriveType.Fixed Then
            ls_error = New ValidationErrorItem("The COM toolkit is registered to a network path", "The COM object Enterprice04.Toolkit needs to be registered on a local fixed drive.")
            solutionItem = New SolutionItem(AppObject, "Run EntReg to register the toolkit", "This will open up the Exchequer EntReg utility. From here you will need to select COM toolkit and click start.", AddressOf RunEntReg)
            ls_error.AvailableSolutions.Add(solutionItem)
            ls_error.Severity = ErrorSeverity.Fatal
            ErrorList.Add(ls_error)
        End If


    End Sub

    ''' <summary>
    ''' Maps a path on a mapped drive to the same folder on this computer when the drive's share is
    ''' hosted here. Example: Z:\Data, with HKCU\Network\Z RemotePath \\HOST\Accts where HOST is
    ''' this computer's name, and share Accts registered with Path=D:\Accts, gives D:\Accts\Data. A
    ''' fixed drive returns the input unchanged. A RemotePath of two characters or fewer, or a share
    ''' on another machine, returns an empty string.
    ''' </summary>
    Private Function GetLocalDataPath(ByVal as_networkPath As String) As String
        Dim remoteMachine As String

        Dim as_drive As String
        as_drive = Left(as_networkPath, 1)
        Dim nRet As String = ""

        Dim drive As New IO.DriveInfo(as_drive)
        If Not drive Is Nothing Then
            If drive.DriveType = DriveType.Fixed Then
                Return as_networkPath
            End If

            Dim as_networkPath2 As String = CStr(Registry.GetValue("HKEY_CURRENT_USER\Network\" + as_drive.ToUpper, "RemotePath", ""))
            If as_networkPath2.Length > 2 Then
                ' The machine name is the text between the leading \\ and the next backslash, e.g.
                ' HOST from \\HOST\Accts. The comparison below ignores case.
                remoteMachine = as_networkPath2.Substring(2, as_networkPath2.IndexOf("\", 2) - 2)
                Dim uri As New Uri(as_networkPath2)
                Dim localMachine As String = My.Computer.Name

                If localMachine.ToLower() = remoteMachine.ToLower() Then
                    ' Extract out share name path
                    Dim as_shareName As String = uri.Segments(1)
                    nRet = ExtractPathFromNetworkShare(as_shareName)
                    ' Substring(3) drops the drive letter, colon and backslash, so the rest of the
                    ' path is appended under the share's local folder.
                    nRet = nRet + "\" + as_networkPath.Substring(3)
                End If


            End If
        End If

        Return nRet

    End Function

    ''' <summary>
    ''' Writes each qualifying connection's local path as a profile override under 'Connection
    ''' Parameters', keyed by connection name. A connection qualifies only when its local path is
    ''' non-empty and differs from the stored path, and both folders exist; all other connections
    ''' are left alone.
    ''' </summary>
    Private Sub SwitchToLocalPath()
        Dim dic_params As Dictionary(Of String, String) = GetConnectionParameters()
        Dim as_path As String, as_path2 As String
        For Each ls_param In dic_params
            as_path = ls_param.Value
            as_path2 = GetLocalDataPath(as_path)

            ' Only a problem if they're different
            If as_path2 <> as_path AndAlso Trim(as_path2) <> "" AndAlso Directory.Exists(as_path) AndAlso Directory.Exists(as_path2) Then
                Using ls_profile As New AppProfile(AppObject)
                    ls_profile.SetProfileSetting("Connection Parameters", ls_param.Key, as_path2)
                End Using
            End If

        Next ls_param

    End Sub


    ''' <summary>
    ''' Launches entreg.exe from the system folder recorded in the current user's registry. With no
    ''' folder recorded, it raises SolutionFailedException instead.
    ''' </summary>
    Private Sub RunEntReg()
        Dim sys_dir As String
        sys_dir = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\Exchequer\Enterprise", "SystemDir", ""))
        If Trim(sys_dir) = "" Then
            Throw New SolutionFailedException("Unable to locate the root Exchequer folder.  Check Exchequer is installed on this PC.")
        Else
            Process.Start(sys_dir + "\entreg.exe")
            Return
        End If
    End Sub

    ''' <summary>
    ''' Reads the share's definition, a multi-string registry value, and returns the text after
    ''' 'Path=' from the first entry that starts with it. It returns an empty string when no entry
    ''' matches or the value name is absent.
    ''' </summary>
    Private Function ExtractPathFromNetworkShare(ByVal shareName As String) As String
        Dim szPath As String
        szPath = ""

        Dim regKeyValues() As String = Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\lanmanserver\Shares", shareName, New String() {})

        For Each key As String In regKeyValues
            If Left(key, 5) = "Path=" Then
                szPath = key.Substring(5)
                Exit For
            End If
        Next key

        Return szPath

    End Function


End Class
