' Holds one session's login, profile and logging settings, and builds database connection strings
' on demand. GetConnectionString passes the numeric profile name, Publisher, UserID, Password and
' the lowercased connection type to WeldaVan.Database.Utility.GetConnectionString, and caches each
' result in ConnectionStrings so it is built only once. ToString lists every setting but masks the
' password and the connection string.
Imports System.Collections.Concurrent
Imports System.Text

Friend Class AppCredentials

    ''' <summary>
    ''' Keyed by the lowercased connection type, so "PowerBuilder" and "powerbuilder" share one
    ''' entry; filled lazily by GetConnectionString.
    ''' </summary>
    Friend ConnectionStrings As ConcurrentDictionary(Of String, String)

    Public Sub New()
        Publisher = "consolidated"
        ErrorMode = 4
        ConnectionStrings = New ConcurrentDictionary(Of String, String)
    End Sub

    Public Property UserID As String
    Public Property Password As String
    Public Property ProfileName As String
    Public Property Publisher As String
    Public Property WorkOffline As Boolean
    Public Property AppID As String
    Public Property DevID As String
    Public Property ErrorMode As Integer
    Public Property LogFileName As String
    Public Property LogMulitpleFiles As Boolean
    Public Property ImpersonatingUserID As String
    Public Property Version As String
    Public Property StsLoginResponse As WeldaVan.STS.ClientInfo

    Public Function GetConnectionString(ByVal connectionType As String) As String
        ' A profile name that is not numeric, including Nothing or "", returns "" and caches
        ' nothing, because CInt(ProfileName) below needs a number.
        If IsNumeric(ProfileName) Then
            Dim key As String = LCase(connectionType)
            Dim connectionString As String = ""
            ' Lock-free read first; on a miss the SyncLock lets only one thread at a time reach
            ' GetOrAdd, so the factory runs once per key. Once cached, a key's string is reused
            ' even if ProfileName, UserID or Password change later.
            If Not ConnectionStrings.TryGetValue(key, connectionString) Then
                SyncLock ConnectionStrings
                    connectionString = ConnectionStrings.GetOrAdd(key, Function(typeName As String) WeldaVan.Database.Utility.GetConnectionString(CInt(ProfileName), Publisher, UserID, Password, key))
                End SyncLock
            End If
            Return connectionString
        Else
            Return ""
        End If
    End Function

    Public Overrides Function ToString() As String
        Dim builder As New StringBuilder()
        builder.AppendLine("UserId: " & UserID)
        builder.AppendLine("Password: ******")
        builder.AppendLine("ProfileName: " & ProfileName)
        builder.AppendLine("PublisherName: " & Publisher)
        builder.AppendLine("WorkOffline: " & WorkOffline)
        builder.AppendLine("AppID: " & AppID)
        builder.AppendLine("DevID: " & DevID)
        builder.AppendLine("ErrorMode: " & ErrorMode)
        builder.AppendLine("LogFileName: " & LogFileName)
        builder.AppendLine("LogMulitpleFiles: " & LogMulitpleFiles)
        builder.AppendLine("ImpersonatingUserID: " & ImpersonatingUserID)
        builder.AppendLine("Version: " & Version)
        ' Calling ToString can build and cache the "powerbuilder" connection string; the output
        ' only shows whether it is empty.
        builder.AppendLine("ConnectionString: " & If(GetConnectionString("powerbuilder") = "", "", "******"))
        Return builder.ToString()
    End Function

End Class
