' Checks that each Exchequer connection's base data path sits on a network drive mapped on the
' current machine. Start reads the connection names and their parameters from the database, then
' lists the local logical disks through WMI, keyed by device ID, with their share paths. When a
' path's drive letter maps to a share, that share is written to the user setting table under
' 'Network Shares'. Otherwise a warning with a support solution is added to ErrorList. If no
' drives are found at all, one warning replaces the per-connection checks.
Imports System.ComponentModel
Imports WeldaVan.Integration.Validation
Imports WeldaVan.DataWindow

Public Class MappedDrivesValidationItem
  Inherits ValidationItem

  ''' <summary>
  ''' Section name used for every logger write in GetNetworkDrives.
  ''' </summary>
  Private Const LOG_SECTION As String = "validation"

  Public Sub New(appObject As WeldaVan.App)
    MyBase.New(appObject)
  End Sub

  Public Overrides ReadOnly Property Name As String
    Get
      Return "Mapped Drives"
    End Get
  End Property

  ''' <summary>
  ''' Maps each connection name to the parameters the system object returns for it, and Start treats
  ''' each value as a path. The distinct in the query keeps names unique, which Dictionary.Add
  ''' needs. Rows are indexed from 1 to RowCount, so an empty result gives an empty map.
  ''' </summary>
  Private Function GetConnectionParameters() As Dictionary(Of String, String)
    Dim results As New Dictionary(Of String, String)

    Dim sql = "select distinct dbc.connection_name as connection_name " & _
      "from dba.system_dbconnections dbc, dba.system_moduleconnections mc " & _
      "where dbc.connection_name = mc.connection_name " & _
      "and dbsystem = 'exchequer'"

    Using dsFactory As New WeldaVan.DataWindow.DataStoreFactory(AppObject)
      Using ds = dsFactory.GenerateDataStoreBySql(sql)
        ds.Retrieve()

        Dim connectionName As String
        For i As Integer = 1 To ds.RowCount
          connectionName = ds.GetItem(i, "system_dbconnections_connection_name")
          results.Add(connectionName, AppObject.GetPsSystem().GetConnectionParameters(connectionName))
        Next
      End Using
    End Using

    Return results
  End Function

  Protected Overrides Sub Start()

    '  Get the connections from the database and also the network drives currently mapped from the current system
    Dim exchConnections = GetConnectionParameters()
    Dim localNetworkDrives = GetNetworkDrives()

    'loop through all connections and validate each base data path 
    Dim validationError As ValidationErrorItem
    Dim solItems As SolutionItem

    Dim pathValue, drive As String

    drive = ""

    If localNetworkDrives.Count > 0 Then
      ' loop through all connections and validate network path
      For Each c As KeyValuePair(Of String, String) In exchConnections.ToList
        ' if network path is found, make sure that a valid disk drive letter is checked against.
        pathValue = c.Value.ToUpper()

        ' Matches a leading letter, a colon and a slash or backslash on the upper-cased path. For
        ' example, 'h:/data' becomes 'H:/DATA' and matches 'H:/', and stripping the slash gives
        ' 'H:', the same form as a WMI DeviceID key.
        Dim rEx As New System.Text.RegularExpressions.Regex("^([A-Z]):(\\|\/)")
        Dim m As System.Text.RegularExpressions.Match = rEx.Match(pathValue)

        ' evaluate results of search from the regex to check whether it is a valid drive
        If m.Success Then
          drive = m.Value.Replace("\", "").Replace("/", "")
        Else
          drive = ""
        End If

        ' check if any drives were found
        If (Not String.IsNullOrWhiteSpace(drive)) AndAlso (localNetworkDrives.ContainsKey(drive)) AndAlso (Not String.IsNullOrWhiteSpace(localNetworkDrives(drive))) Then
          ' Reached only when the drive letter is a key in the drive map with a non-blank share
          ' path. The upsert stores the setting for every user and publisher ('%'). The colon is
          ' dropped for the setting name, so 'H:' becomes 'H'. The share path is prefixed with a
          ' backslash and has its single quotes doubled for the SQL literal.
          AppObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("insert into " & _
                                                                            "dba.system_usersetting(usercode, ""publisher"", sectionname, settingname, settingvalue) " & _
                                                                            "on existing update values ('%', '%', 'Network Shares', '" & drive.Replace(":", "") & "', '\" & localNetworkDrives(drive).Replace("'", "''") & "')")
        Else
          ' The detail text separates a path with no drive letter from a letter that has no share
          ' mapped.
          validationError = New ValidationErrorItem("The path for connection name '" & c.Key & "' could not be validated", IIf(String.IsNullOrWhiteSpace(drive), "Please ensure the path starts with a valid disk drive letter. The information will not be stored in the user setting table.", "There was no network path found for drive '" & drive & "'. The information will not be stored in the user setting table."))

          solItems = New SolutionItem(Me.AppObject, "Check that path for connection " & c.Key & " is correct", "Please check that the path " & pathValue & " is correct and accessible from the current machine. Alternatively contact the WeldaVan support team to assist.", New Action(AddressOf ContactSupport))
          validationError.AvailableSolutions.Add(solItems)

          ' A failed path is only reported as a warning, and the loop goes on to the remaining
          ' connections.
          validationError.Severity = ErrorSeverity.Warning

          Me.ErrorList.Add(validationError)
        End If
      Next
    Else
      ' With no drives, every connection would fail, so a single machine-level warning is raised
      ' instead.
      validationError = New ValidationErrorItem("No mapped network drives were found for the current machine", "The current machine does not have any network drives configured or no access to existing drives.")

      solItems = New SolutionItem(Me.AppObject, "Check Mapped Drives", "Please check that the relevant mapped drives are set up and accessible from the current machine. Alternatively contact the WeldaVan support team to assist.", New Action(AddressOf ContactSupport))
      validationError.AvailableSolutions.Add(solItems)

      validationError.Severity = ErrorSeverity.Warning

      Me.ErrorList.Add(validationError)
    End If
  End Sub

  ''' <summary>
  ''' Returns a map of device ID to provider name for each logical disk on the local machine ('.'),
  ''' using late-bound WMI calls. Any exception is logged and ends the scan, and the drives gathered
  ''' so far are returned, which may be none.
  ''' </summary>
  Private Function GetNetworkDrives() As Dictionary(Of String, String)

    '  Get all network shared connections

    Dim results As New Dictionary(Of String, String)
    Try
      Dim ComputerName As String = "."
      Dim wmi As Object = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & ComputerName & "\Root\CIMv2")
      Dim disks As Object = wmi.ExecQuery("Select * from Win32_LogicalDisk")

      For Each disk As Object In disks
        results.Add(disk.DeviceID.ToString(), disk.ProviderName.ToString())
        AppObject.GetLogger().WriteLine("Found drive: " & disk.DeviceID.ToString() & ", path: " & disk.ProviderName.ToString(), LOG_SECTION)
      Next

      Return results
    Catch ex As Exception
      AppObject.GetLogger().WriteLine("The following exception was thrown when getting the current network drives: " & Environment.NewLine & ex.Message & Environment.NewLine & ex.StackTrace, LOG_SECTION)
      Return results
    End Try
  End Function

  ''' <summary>
  ''' Used as the action of every SolutionItem raised in this class.
  ''' </summary>
  Private Sub ContactSupport()

  End Sub
End Class
