Imports WeldaVan.STS
Imports System.Collections.Concurrent

''' <summary>
''' Provides a mechanism to ping and cache the ping results so that ping is only ever executed once
''' </summary>
Public NotInheritable Class PingManager

    ''' <summary>
    ''' Keys take the form "&lt;profile id&gt;_&lt;publisher&gt;", so profile 12 with publisher
    ''' "Main" gives "12_Main". Callers asking for the same key share one task.
    ''' </summary>
    Private Shared ActivePings As New ConcurrentDictionary(Of String, Task(Of Braberex.PingResult))
    ''' <summary>
    ''' Sends a ping request for the entire client configuration
    ''' </summary>
    Public Shared Sub Ping(client As ClientInfo)
        ProfileHelper.GetProfiles(client,
                                  True,
                                  AddressOf GetProfiles_Loaded,
                                  AddressOf GetProfiles_Failed)
    End Sub

    Private Shared Sub GetProfiles_Failed(ex As Exception)
    End Sub

    Private Shared Sub GetProfiles_Loaded(config As Braberex.ProfileConfiguration)
        ' If any ping is already cached, including one added by the overload below, this call
        ' starts none.
        If ActivePings.Count > 0 Then Exit Sub

        For Each profile In config.Profiles
            For Each db In profile.Databases
                ' The blocking Ping runs on a task: Mono's WCF client sends the task-based PingAsync
                ' under the operation name "PingAsync", which the service does not have.
                ActivePings.GetOrAdd(profile.Id & "_" & db.Publisher, Function() Task.Run(Function() ProfileHelper.Client.Ping(profile.Id, db, False)))
                Exit Sub
            Next
        Next
    End Sub


    ''' <summary>
    ''' Pings a particular profile and database
    ''' </summary>
    ''' <param name="force">If True, then forces a ping, even if a non-error cached ping result is available</param>
    ''' <remarks>Returns a task, so that threads can wait for the result if not yet available</remarks>
    Public Shared Function Ping(profile As Integer, db As Braberex.Database, force As Boolean) As Task(Of Braberex.PingResult)
        ' The force flag is used only when the task for this key is first created. After that, the
        ' cached task is returned as is until Clear empties the cache.
        Return ActivePings.GetOrAdd(profile & "_" & db.Publisher, Function() Task.Run(Function() ProfileHelper.Client.Ping(profile, db, force)))
    End Function

    Public Shared Sub Clear()
        ActivePings.Clear()
    End Sub
End Class
