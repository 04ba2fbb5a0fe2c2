' A COM-visible client for the WCF notification service. Each public call builds a new channel
' factory and channel to the notification address, makes one service call, then closes both. If
' the endpoint or socket cannot be reached, it starts the notifications executable, waits ten
' seconds and retries. Each public member catches its own failures and sends them to telemetry and
' the logger; unregistering and menu changes also show a message box.
Imports WeldaVan.Configuration.Diagnostics
Imports System.Runtime.InteropServices
Imports System.ServiceModel
Namespace Notifications

    ''' <summary>
    ''' The three GUIDs are the class, interface and event identifiers that COM clients bind to, so
    ''' existing callers depend on them staying the same.
    ''' </summary>
    <ComClass("8824a347-626b-4b56-95ae-d7a5dbd8bc13", "0b35d98a-9c07-4d58-ab4b-ccd078408707", "6997a50c-0347-46ca-b6b3-b1e5e29b8ea0")>
    <ComVisible(True)>
    Public Class Client
        Implements INotificationService

        ''' <summary>
        ''' Runs func against a fresh channel and returns its result. The factory and channel are
        ''' closed or aborted in Finally whether the call succeeds, fails or goes through retries.
        ''' </summary>
        Private Shared Function Invoke(Of T)(func As Func(Of INotificationService, T)) As T
            Dim proxy As ChannelFactory(Of INotificationService) = Nothing
            Dim client As INotificationService = Nothing

            ' Records whether proxy.Open succeeded, so the retry loop reopens the factory only
            ' when the first Open itself threw.
            Dim channelCreated As Boolean

            Try
                proxy = New ChannelFactory(Of INotificationService)(WeldaVan.Database.Utility.CreateProfileHandlerBinding(), New EndpointAddress(WeldaVan.Database.Utility.NotificationAddress))

                Try

                    proxy.Open()
                    channelCreated = True
                    client = proxy.CreateChannel()
                    Return func.Invoke(client)

                Catch ex As Exception When TypeOf ex Is EndpointNotFoundException OrElse TypeOf ex Is Net.Sockets.SocketException
                    ' Only endpoint-not-found and socket errors lead to starting the service; any
                    ' other exception leaves Invoke and reaches the public member's handler.
                    Telemetry.Value.TrackException(ex)
                    ' Starts the notifications process, then waits 10,000 ms for it to come up
                    ' before retrying.
                    Process.Start("WeldaVan.UI.Notifications.exe")
                    Threading.Thread.Sleep(10000)

                    ' retry runs from 0 to 50, which is 51 attempts; with the 100 ms pause after
                    ' each failure, that adds about 5.1 s after the first 10 s wait.
                    For retry = 0 To 50
                        Try
                            If Not channelCreated Then
                                proxy.Open()
                                channelCreated = True
                            End If

                            client = proxy.CreateChannel()
                            Return func.Invoke(client)

                        Catch ex2 As Exception
                            'nothing to do - attempt to create channel again
                            If retry = 50 Then
                                ' Only the final attempt's exception is tracked, so repeated retry
                                ' failures are reported once.
                                Telemetry.Value.TrackException(ex2)
                            End If
                        End Try

                        Threading.Thread.Sleep(100)
                    Next

                    ' Reached only when all 51 attempts failed. It logs the first endpoint or
                    ' socket exception, not the last retry's, and the function then returns the
                    ' default of T.
                    App.SharedInstance.GetLogger().WriteLine("There was an error loading the notification service: " & vbNewLine & ex.ToString())
                    If ex.InnerException IsNot Nothing Then
                        App.SharedInstance.GetLogger().WriteLine("Inner Exception: " & vbNewLine & ex.InnerException.ToString())
                    End If
                End Try

            Finally
                ' A faulted channel cannot close cleanly, so it is aborted; otherwise Dispose
                ' closes it, with Abort as the fallback if that throws.
                If client IsNot Nothing Then
                    Dim channel = DirectCast(client, IClientChannel)
                    Try
                        If channel.State = CommunicationState.Faulted Then
                            channel.Abort()
                        Else
                            channel.Dispose()
                        End If
                    Catch
                        'channel could not be closed - abort it
                        channel.Abort()
                    End Try
                End If
                ' The factory is closed after its channel, and aborted if Close throws.
                If proxy IsNot Nothing Then
                    Try
                        proxy.Close()
                    Catch
                        'factory could not be closed - abort it
                        proxy.Abort()
                    End Try
                End If
            End Try
        End Function

        ''' <summary>
        ''' Lets void service calls share the generic Invoke path by returning Nothing as an Object
        ''' result.
        ''' </summary>
        Private Shared Sub Invoke(action As Action(Of INotificationService))
            Invoke(Of Object)(Function(client)
                                  action.Invoke(client)
                                  Return Nothing
                              End Function)
        End Sub

        Public Sub Register() Implements INotificationService.Register
            ' Errors are logged here without a message box.
            Try
                Invoke(Sub(c) c.Register())
            Catch ex As Exception
                Telemetry.Value.TrackException(ex)
                App.SharedInstance.GetLogger().WriteLine(ex.ToString())
            End Try

        End Sub

        ''' <summary>A notification with an image only: no icon, the service's default duration, no action.</summary>
        Public Sub ShowNotification(title As String, text As String, imagePath As String)
            ' Fills in an empty icon path, zero duration and an EmptyNotifyAction, so the service
            ' always receives a command object.
            ShowNotification(title, text, imagePath, "", 0, New EmptyNotifyAction())
        End Sub

        ''' <summary>
        ''' Forwards every argument unchanged; a failure is logged only, so the caller gets no sign
        ''' the notification was not shown.
        ''' </summary>
        Public Sub ShowNotification(title As String, text As String, imagePath As String, iconPath As String, duration As Integer, command As WeldaVan.UI.Notifications.NotifyAction) Implements INotificationService.ShowNotification

            Try
                Invoke(Sub(c) c.ShowNotification(title, text, imagePath, iconPath, duration, command))
            Catch ex As Exception
                Telemetry.Value.TrackException(ex)
                App.SharedInstance.GetLogger().WriteLine(ex.ToString())
            End Try

        End Sub

        Public Sub Unregister() Implements INotificationService.Unregister

            Try
                Invoke(Sub(c) c.Unregister())
            Catch ex As Exception
                Telemetry.Value.TrackException(ex)
                App.SharedInstance.GetLogger().WriteLine(ex.ToString())
                MessageBox.Show("There was an error unregistering with the notification service: " & vbNewLine & ex.ToString(), Config.ApplicationTitle)
            End Try

        End Sub

        ''' <summary>
        ''' Returns the id the service assigns to the item. On a caught error it returns an empty
        ''' string; after failed retries, Invoke returns Nothing without reaching this handler.
        ''' </summary>
        Public Function AddMenuItem(text As String, parent As String, checkState As MenuItemCheckState, command As NotifyAction) As String Implements INotificationService.AddMenuItem

            Try
                Return Invoke(Of String)(Function(c) c.AddMenuItem(text, parent, checkState, command))
            Catch ex As Exception
                Telemetry.Value.TrackException(ex)
                App.SharedInstance.GetLogger().WriteLine(ex.ToString())
                MessageBox.Show("There was an error adding a menu item to the system tray: " & vbNewLine & ex.ToString(), Config.ApplicationTitle)
                Return ""
            End Try

        End Function

        ''' <summary>
        ''' Returns False on a caught error, and also when all retries fail, because False is the
        ''' Boolean default.
        ''' </summary>
        Public Function RemoveMenuItem(id As String) As Boolean Implements INotificationService.RemoveMenuItem
            Try
                Return Invoke(Of Boolean)(Function(c) c.RemoveMenuItem(id))
            Catch ex As Exception
                Telemetry.Value.TrackException(ex)
                App.SharedInstance.GetLogger().WriteLine(ex.ToString())
                MessageBox.Show("There was an error removing a menu item from the system tray: " & vbNewLine & ex.ToString(), Config.ApplicationTitle)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Errors are ignored completely, with no telemetry or logging.
        ''' </summary>
        Public Sub KeepAlive() Implements INotificationService.KeepAlive

            Try
                Invoke(Sub(c) c.KeepAlive())
            Catch ex As Exception
            End Try

        End Sub

    End Class

End Namespace
