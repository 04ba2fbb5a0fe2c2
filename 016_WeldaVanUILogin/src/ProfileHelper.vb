' Loads a contact's profile configuration from a WCF profile service and hands it to a
' caller-supplied callback on a thread-pool thread. One shared channel is created lazily under a
' lock and rebuilt after it faults. Before fetching, the worker may enable support elevation or
' reload profiles from the web, then requests the profiles with a key hashed from the company
' number. Failures go to the error handler.
Imports System.ServiceModel
Imports System.Threading
Imports System.Security.Cryptography

''' <summary>
''' Provides a series of static helper methods to load user profiles
''' </summary>
Friend Class ProfileHelper

    Private Shared _client As Braberex.IProfileHandler
    ''' <summary>
    ''' Guards both creating and resetting the shared channel, so concurrent callers never build two
    ''' channels at once.
    ''' </summary>
    Private Shared ReadOnly _clientLock As New Object()
    ''' <summary>
    ''' Used as a bilateral service. Server will reply with security check via this client, only if required before returning success reply.
    ''' </summary>
    Public Shared ReadOnly Property Client As Braberex.IProfileHandler
        Get
            SyncLock _clientLock
                If _client Is Nothing Then
                    _client = CreateProfileClient()
                End If
                Return _client
            End SyncLock
        End Get
    End Property


    Private Sub New()
    End Sub

    Public Shared Function CreateProfileClient() As Braberex.IProfileHandler
        ' The one address and binding of the profile service (006 Database.Utility).
        Dim f As New ChannelFactory(Of Braberex.IProfileHandler)(WeldaVan.Database.Utility.CreateProfileHandlerBinding(), New EndpointAddress(WeldaVan.Database.Utility.ProfileHandlerAddress))
        Return f.CreateChannel()
    End Function

    ''' <summary>
    ''' Gets a list of profiles from the server based on the supplied client information
    ''' </summary>
    Public Shared Sub GetProfiles(clientInfo As STS.ClientInfo, forceReload As Boolean, callback As Action(Of Braberex.ProfileConfiguration), errorHandler As Action(Of Exception))
        ThreadPool.QueueUserWorkItem(
            Sub(state)
                Try
                    If clientInfo.Licences.SupportElevator Then
                        Client.SetSupportElevator(clientInfo.Database.DataProfile)
                        ' Once support elevation is set, the web reload is skipped even if the
                        ' caller asked for it.
                        forceReload = False
                    End If

                    If forceReload Then
                        Client.ReloadProfilesFromWeb()
                    End If
                    Dim config = Client.GetContactProfiles(clientInfo.Contno, ComputeCWSKey(clientInfo.Compno), clientInfo.Database.DataProfile)

                    callback(config)

                Catch commEx As CommunicationObjectFaultedException
                    ' A faulted channel cannot be reused; clearing it makes the next read of
                    ' Client build a fresh one for the retry.
                    SyncLock _clientLock
                        _client = Nothing
                    End SyncLock
                    ' Retries with the same arguments by queuing a new work item, so the retry
                    ' runs on another pool thread.
                    GetProfiles(clientInfo, forceReload, callback, errorHandler)

                Catch ex As Exception
                    ' Only this message text gets the friendlier wrapper; every other exception
                    ' reaches errorHandler unchanged.
                    If ex.Message.IndexOf("No endpoint listening", StringComparison.OrdinalIgnoreCase) > -1 Then
                        errorHandler(New ApplicationException("Please ensure that the WeldaVan Client Service is running", ex))
                    Else
                        errorHandler(ex)
                    End If

                End Try
            End Sub)

    End Sub


    Private Shared Function ComputeCWSKey(ByVal compno As String) As String
        ' The company number is wrapped on both sides by the same fixed string, so the key varies
        ' only with compno.
        Return GetHash("<CWS_KEY_SALT>" & compno & "<CWS_KEY_SALT>")
    End Function

    Private Shared Function GetHash(ByVal input As String) As String
        Using md5Hash As MD5 = MD5.Create()
            Dim data As Byte() = md5Hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(input))
            Dim sBuilder As New System.Text.StringBuilder()
            For i = 0 To data.Length - 1
                ' "x2" gives two lowercase hex digits per byte, so the 16-byte MD5 digest becomes
                ' a 32-character string.
                sBuilder.Append(data(i).ToString("x2"))
            Next i
            Return sBuilder.ToString()
        End Using
    End Function

End Class
