''' <summary>
''' Shared settings kept under one HKLM key; each getter writes its default back on first read, so a
''' read can also write to HKLM.
''' </summary>
Public Class AutomationSettings

#Region " Public Properties "

    ''' <summary>
    ''' Gets or sets the path to the location of the automation log files.
    ''' </summary>
    Public Shared Property LogFileLocation() As String
        Get
            ' A missing value yields the "" default and a missing key yields Nothing; in VB both
            ' compare equal to "", so either takes the default branch.
            Dim fileLocation As String = CType( _
                   Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "LogFileLocation", ""), String)

            'Set the default value
            If fileLocation = "" Then
                ' With drive "D:" this gives "D:\WeldaVan\Automation\Logs".
                fileLocation = ServerInstallationDrive & "\WeldaVan\Automation\Logs"
                ' Assigning through the setter creates the folder and stores the path, so later
                ' reads come straight from the registry.
                AutomationSettings.LogFileLocation = fileLocation
            End If

            Return fileLocation
        End Get
        Set(ByVal value As String)
            ' The folder is created before the path is stored, so a stored log path existed when
            ' it was written.
            If Not System.IO.Directory.Exists(value) Then System.IO.Directory.CreateDirectory(value)
            Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "LogFileLocation", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the path to the InstallUtil.exe file for command line installation
    ''' </summary>
    Public Shared Property InstallUtilLocation() As String
        Get
            Dim fileLocation As String = CType( _
                   Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "InstallUtilLocation", ""), String)

            'Set the default value
            If fileLocation = "" Then
                fileLocation = Environment.GetEnvironmentVariable("windir") + "\Microsoft.NET\Framework\v2.0.50727\InstallUtil.exe"
                ' Stored as built; the file's existence is not checked.
                AutomationSettings.InstallUtilLocation = fileLocation
            End If

            Return fileLocation
        End Get
        Set(ByVal value As String)
            Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "InstallUtilLocation", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the path to the Automation Service installation folder.
    ''' </summary>
    Public Shared Property ServiceLocation() As String
        Get
            Dim fileLocation As String = CType( _
                   Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "ServiceLocation", ""), String)

            ' Falls back to the default value of the service's App Paths entry.
            If fileLocation = "" Then
                Dim key As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\zalbeza.exe"
                fileLocation = CType(Microsoft.Win32.Registry.GetValue(key, "", ""), String)
                ' Only a found path is stored, so an empty result is looked up again on every read
                ' and returned as "".
                If fileLocation <> "" Then AutomationSettings.ServiceLocation = fileLocation
            End If

            Return fileLocation
        End Get
        Set(ByVal value As String)
            Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration", "ServiceLocation", value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the drive where the Server folder is installed.
    ''' </summary>
    Public Shared Property ServerInstallationDrive() As String
        Get
            Dim driveLetter As String = Environment.ExpandEnvironmentVariables("%PSCRMDRIVE%")

            'If the PSCRMDRIVE environment is not set, lets try to auto detect the server installation drive
            If Trim(driveLetter) = "" Or driveLetter = "%PSCRMDRIVE%" Then
                ' Cleared so the literal variable name is never returned as a drive.
                driveLetter = ""
                ' Fixed drives are checked in GetDrives order; the first one holding
                ' WeldaVan\Server wins.
                For Each drv As IO.DriveInfo In IO.DriveInfo.GetDrives()
                    'Drive Check
                    If drv.DriveType = IO.DriveType.Fixed Then
                        'Folder Check
                        If System.IO.Directory.Exists(drv.Name & "WeldaVan\Server") Then
                            'We'er going to return the first (and only) found Server data path
                            driveLetter = drv.Name.Substring(0, 2)
                            Exit For
                        End If
                    End If
                Next
                'If Still no drive letter was found, use the default mapping
                If driveLetter = "" Then driveLetter = "C:"
            End If

            ' Always in "X:" form with no trailing backslash, e.g. "D:" from "D:\"; "C:" when
            ' nothing is found.
            Return driveLetter
        End Get
        Set(ByVal value As String)
        End Set
    End Property

#End Region

End Class
