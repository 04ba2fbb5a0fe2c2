Imports System.Data.Odbc
Imports System.Runtime.Serialization
Imports Microsoft.Win32

''' <summary>
''' The Ping operation of the profile service: opens the database of a profile with the connection
''' string the service hands out and reports how it went. Results are cached under
''' HKLM\SOFTWARE\WeldaVan\Database Pings (ClearPingCache deletes that key); a cached result that
''' was not Unavailable is returned again unless force is set.
''' </summary>
Partial Public Class ProfileHandler

    Const PING_CACHE_KEY As String = "SOFTWARE\WeldaVan\Database Pings"
    ''' <summary>A connection that takes longer than this to open is reported Slow.</summary>
    Shared ReadOnly SLOW_PING As TimeSpan = TimeSpan.FromSeconds(5)

    Public Function Ping(profile As Integer, database As Profiles.Database, force As Boolean) As PingResult Implements IProfileHandler.Ping
        Dim cacheName = profile & "_" & database.Publisher
        If Not force Then
            Dim cached = LoadCachedPing(cacheName)
            If cached IsNot Nothing AndAlso cached.Status <> PingStatus.Unavailable Then
                cached.Profile = profile
                cached.Database = database
                Return cached
            End If
        End If

        Dim result As New PingResult With {.Profile = profile, .Database = database, .RunAt = Date.Now}
        Dim watch = Stopwatch.StartNew()
        Try
            Using conn As New OdbcConnection(GetConnectionString(profile, database.Publisher, "", "", "odbc"))
                conn.Open()
            End Using
            result.Status = If(watch.Elapsed > SLOW_PING, PingStatus.Slow, PingStatus.OK)
            result.Message = "Connected in " & watch.ElapsedMilliseconds & " ms"
        Catch ex As Exception
            result.Status = PingStatus.Unavailable
            result.Message = ex.Message
        End Try

        Using key = Registry.LocalMachine.CreateSubKey(PING_CACHE_KEY & "\" & cacheName)
            key.SetValue("Status", CInt(result.Status))
            key.SetValue("RunAt", result.RunAt.Value.ToString("o"))
            key.SetValue("Message", If(result.Message, ""))
        End Using
        Return result
    End Function

    Private Shared Function LoadCachedPing(cacheName As String) As PingResult
        Using key = Registry.LocalMachine.OpenSubKey(PING_CACHE_KEY & "\" & cacheName)
            If key Is Nothing Then Return Nothing
            Return New PingResult With {.Status = CType(CInt(key.GetValue("Status", 0)), PingStatus),
                                        .RunAt = Date.Parse(CStr(key.GetValue("RunAt")), Nothing, Globalization.DateTimeStyles.RoundtripKind),
                                        .Message = CStr(key.GetValue("Message", ""))}
        End Using
    End Function
End Class

''' <summary>
''' The result of a Ping (contract namespace http://schemas.datacontract.org/2004/07/BraberexService, as the clients declare it).
''' </summary>
<DataContract>
Public Class PingResult
    <DataMember> Public Property Database As Profiles.Database
    <DataMember> Public Property Message As String
    <DataMember> Public Property Profile As Integer
    <DataMember> Public Property RunAt As Date?
    <DataMember> Public Property Status As PingStatus
End Class

<DataContract>
Public Enum PingStatus
    <EnumMember> Unknown = 0
    <EnumMember> Unavailable = 1
    <EnumMember> OK = 2
    <EnumMember> Slow = 3
    <EnumMember> Loading = 4
    <EnumMember> Inactive = 5
End Enum
