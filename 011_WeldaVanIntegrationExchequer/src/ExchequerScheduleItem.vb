' Prepares the machine so that a scheduled Windows service can reach the accounting files before
' the base schedule runs. It reads the operating company's MERLIN connection parameters as a
' folder path and maps that path's drive letter to the network share stored for it in the profile.
' If the Enterprise04 toolkit object cannot be created, it runs ENTTOOLK.EXE /register from the
' same folder. All of this happens only when running as a Windows service, the "automation service
' map drive" system option is "1", and the user is not SYSTEM. Start does the mapping before
' calling the base Start, and batch items come from a new integration extension on each call.
Imports WeldaVan.Database
Imports WeldaVan.Integration

Public Class ExchequerScheduleItem
  Inherits ScheduleItem
  ''' <summary>
  ''' Section name passed with every log line from this class so its output can be filtered
  ''' together.
  ''' </summary>
  Friend Const LOG_SECTION As String = "exchequerscheduleitem"

  Public Sub New(ByVal appObject As WeldaVan.App)
    MyBase.New(appObject)
    appObject.GetLogger.WriteLine("ExchequerScheduleItem: Constructor", LOG_SECTION)
  End Sub

  ''' <summary>
  ''' A new extension is built on the shared app object for each call, so nothing is cached between
  ''' calls.
  ''' </summary>
  Public Overrides Function GetAvailableBatchItems() As List(Of WeldaVan.Integration.BatchIntegrationItem)
    Return New WeldaVan.Integration.Exchequer.ExchequerIntegrationExtension(MyBase.AppObject).GetAvailableBatchItems()
  End Function

  ''' <summary>
  ''' The same extension name is returned whatever module is passed in.
  ''' </summary>
  Public Overrides Function GetRequiredExtensionName(ByVal ao_module As WeldaVan.Database.ConnectionModule) As String
    Return "WeldaVan.Integration.Exchequer"
  End Function

  Public Overrides Sub Start()
    Dim path As String
    ' The MERLIN connection parameters are used as a file path: a value such as "F:\Data" later
    ' yields drive F and the toolkit folder F:\Data.
    path = MyBase.AppObject.GetPsSystem.GetConnectionParameters(MyBase.AppObject.GetPsSystem.GetConnectionName(MyBase.OperatingCompany, ConnectionModule.MERLIN))
    MyBase.AppObject.GetLogger.WriteLine("ExchequerScheduleItem: Start path='" & path & "'", LOG_SECTION)
    Me.MapNetworkDrive(MyBase.AppObject.GetPsSystem.GetConnectionParameters(MyBase.AppObject.GetPsSystem.GetConnectionName(MyBase.OperatingCompany, ConnectionModule.MERLIN)))
    ' The base Start runs only after mapping, so the scheduled work runs with the drive and
    ' toolkit already in place.
    MyBase.Start()
  End Sub

  ''' <summary>
  ''' as_path supplies the drive letter and the toolkit folder, while the locally recomputed path is
  ''' only logged.
  ''' </summary>
  Public Sub MapNetworkDrive(ByVal as_path As String)
    Dim path As String
    path = MyBase.AppObject.GetPsSystem.GetConnectionParameters(MyBase.AppObject.GetPsSystem.GetConnectionName(MyBase.OperatingCompany, ConnectionModule.MERLIN))

    MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: opco='" & MyBase.OperatingCompany & "'", LOG_SECTION)
    MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: connName='" & MyBase.AppObject.GetPsSystem.GetConnectionName(MyBase.OperatingCompany, ConnectionModule.MERLIN) & "'", LOG_SECTION)
    MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: path='" & path & "'", LOG_SECTION)

    ' These diagnostics are written before the guard, so each run records why mapping did or did
    ' not happen.
    MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: ScheduleItemNull='" & If(Me Is Nothing, "1", "0") & "'", LOG_SECTION)
    MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Running in Windows Service ='" & If(Me IsNot Nothing AndAlso MyBase.RunningInWindowsService, "1", "0") & "'", LOG_SECTION)
    MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Map drives system option='" & MyBase.AppObject.GetPsSystem.GetSystemOption("automation service map drive", MyBase.OperatingCompany) & "'", LOG_SECTION)
    MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: User='" & System.Environment.UserName & "'", LOG_SECTION)

    ' The option is compared as the string "1", so any other value, including empty, skips the
    ' whole method.
    If (MyBase.RunningInWindowsService AndAlso MyBase.AppObject.GetPsSystem.GetSystemOption("automation service map drive", MyBase.OperatingCompany) = "1") Then
      ' ToUpper makes the SYSTEM check case-insensitive.
      If System.Environment.UserName.ToUpper = "SYSTEM" Then
        MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Not mapping drive due to running as SYSTEM user", LOG_SECTION)
        Exit Sub
      End If
      Dim as_drive As String
      Dim as_location As String
      Dim pi_Drive As System.Diagnostics.Process = Nothing
      Dim ls_EXE As String

      Dim psiToolkit As System.Diagnostics.ProcessStartInfo
      Dim srToolkit As System.IO.StreamReader

      'Map required drives and start Exchequer Toolkit
      'used to ensure that the user to launch the scheduled WIndows service can find the exchequer files
      MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Path='" & as_path & "'", LOG_SECTION)
      ' Only the first character is taken; an empty path gives an empty drive, which the length
      ' check below rejects.
      as_drive = Microsoft.VisualBasic.Left(as_path, 1).ToUpper

      Using o_app As New WeldaVan.AppProfile(MyBase.AppObject)
        ' The share is looked up under "Network Shares" keyed by drive letter, with "" when
        ' absent, and the profile object is disposed right after the read.
        as_location = o_app.GetProfileSetting("Network Shares", as_drive, "")
      End Using

      MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Drive='" & as_drive & "'", LOG_SECTION)
      MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Network Location='" & as_location & "'", LOG_SECTION)

      'mapping of network drives
      If Microsoft.VisualBasic.Trim(as_drive).Length = 1 AndAlso Not IO.Directory.Exists(as_drive & ":\") Then
        MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Drive doesn't exist", LOG_SECTION)
        Dim pi_MapDrive As New System.Diagnostics.Process()
        ' Quotes are stripped from the share so the whole location stays one quoted argument, and
        ' a Nothing location becomes "".
        psiToolkit = New System.Diagnostics.ProcessStartInfo("net.exe", "use " & as_drive & ": """ & If(as_location, "").Replace("""", "") & """")
        psiToolkit.UseShellExecute = False
        psiToolkit.RedirectStandardError = True
        pi_MapDrive.StartInfo = psiToolkit
        pi_MapDrive.Start()

        ' The wait is capped at 10 seconds and the process is not killed afterwards. When it
        ' exits in time, only the first line of standard error is logged.
        If pi_MapDrive.WaitForExit(10000) Then
          srToolkit = pi_MapDrive.StandardError
          MyBase.AppObject.GetLogger.WriteLine(srToolkit.ReadLine(), LOG_SECTION)
        End If
        pi_MapDrive.Close()
      Else
        MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Drive already exists", LOG_SECTION)
      End If

      MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Location='" & as_path & "'", LOG_SECTION)
      ' The location counts as present only if the root exists and has at least one subfolder; the
      ' outcome is only logged and does not stop the method.
      If IO.Directory.Exists(as_drive & ":\") AndAlso IO.Directory.GetDirectories(as_drive & ":\").Count > 0 Then
        MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Location exists", LOG_SECTION)
      Else
        MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Location doesn't exist", LOG_SECTION)
      End If  'directory exists

      Try
        ' Creating the toolkit object is a probe: if it succeeds nothing more happens, and the
        ' object is discarded.
        Dim oToolkit As New Enterprise04.Toolkit
      Catch ex As Exception
        ' ENTTOOLK.EXE is expected directly inside the as_path folder.
        ls_EXE = IO.Path.Combine(as_path, "ENTTOOLK.EXE")
        If IO.File.Exists(ls_EXE) Then
          MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Toolkit does exist in path: " & as_path & "'", LOG_SECTION)

          Dim pi_Register As New System.Diagnostics.Process()
          ' Registration uses the same 10-second wait and first-line stderr logging as the drive
          ' mapping.
          psiToolkit = New System.Diagnostics.ProcessStartInfo(ls_EXE, "/register")
          psiToolkit.UseShellExecute = False
          psiToolkit.RedirectStandardError = True
          pi_Register.StartInfo = psiToolkit
          pi_Register.Start()

          If pi_Register.WaitForExit(10000) Then
            srToolkit = pi_Register.StandardError
            MyBase.AppObject.GetLogger.WriteLine(srToolkit.ReadLine(), LOG_SECTION)
          End If
          pi_Register.Close()
        Else
          MyBase.AppObject.GetLogger.WriteLine("MapNetworkDrive: Toolkit does not exist in path: " & as_path & "'", LOG_SECTION)
        End If  'application exists
      End Try

      If pi_Drive IsNot Nothing Then
        pi_Drive.Dispose()
        pi_Drive = Nothing
      End If
    End If  'Running in Windows Service and map drive system option
  End Sub  'MapNetworkDrive
End Class
