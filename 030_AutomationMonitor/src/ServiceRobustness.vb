Imports System.ServiceProcess
Imports System.Threading

''' <summary>
''' Restarts stopped services whose names match the schedule prefix, once per minute, until
''' ServiceStopping is set.
''' </summary>
Public Class ServiceRobustness

    Const SCHEDULE_SERVICE_PREFIX As String = "WeldaVan Automation"

    ''' <summary>
    ''' Checked only at the top of each pass, so a stop request can wait up to the 60-second sleep
    ''' plus any restart delays.
    ''' </summary>
    Public Shared Property ServiceStopping As Boolean = False
    Public Shared Property IsCritical As Boolean = False
    Public Shared Property IsWarning As Boolean = False

    Private Shared Function IsServiceDisabled(ByVal as_serviceName As String) As Boolean
        Dim ls_startValue As String

        ' A start type of 4 is the Windows "disabled" type; a missing Start value yields the -9999
        ' default and counts as not disabled.
        ls_startValue = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\" & as_serviceName, "Start", "-9999").ToString()

        If ls_startValue = "4" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Sub ServiceRobustnessThreadProc()
        Dim lcontroller As ServiceController
        Dim lb_critical As Boolean

        Try

            Dim llist_serviceToStart As New List(Of ServiceController)

            While ServiceStopping = False
                Try

                    ' A fresh list each pass, so services queued earlier are never started twice.
                    llist_serviceToStart = New List(Of ServiceController)

                    Logger.LogOutput("Starting Robustness Run", "automationmonitor_verbose")

                    For Each lcontroller In ServiceController.GetServices()
                        ' Flags a stopped, non-disabled service so its controller is not disposed
                        ' in the block below.
                        lb_critical = False

                        If lcontroller.ServiceName Like SCHEDULE_SERVICE_PREFIX & " - (*)" Then

                            If lcontroller.Status = ServiceControllerStatus.Stopped Then
                                If Not IsServiceDisabled(lcontroller.ServiceName) Then
                                    ' While memory is critical, the service is logged and flagged
                                    ' but not queued for restart.
                                    If Not IsCritical Then
                                        llist_serviceToStart.Add(lcontroller)
                                    End If
                                    Logger.LogOutput("Stopped service found: " & lcontroller.ServiceName, "automationmonitor")
                                    lb_critical = True
                                Else
                                    Logger.LogOutput("Disabled service found: " & lcontroller.ServiceName, "automationmonitor_verbose")
                                End If
                            Else
                                Logger.LogOutput("Running service found: " & lcontroller.ServiceName, "automationmonitor_verbose")
                            End If

                        End If

                        ' Controllers that are not flagged are disposed here; queued ones are
                        ' disposed after their start attempt.
                        If IsCritical Then
                            ' If we're in a Critical state we can't restart a stopped service. 
                            ' If we have a non running service we want to warn about it.
                            If lb_critical = False Then
                                lcontroller.Dispose()
                            Else
                                Logger.LogEvent("Stopped service (" & lcontroller.ServiceName & ") found but cannot restart due to critical memory usage.", EventLogEntryType.Warning, 2, "automationmonitor")
                            End If
                        Else
                            If lb_critical = False Then
                                lcontroller.Dispose()
                            End If
                        End If

                    Next

                    For Each lcontroller In llist_serviceToStart
                        Try
                            lcontroller.Start()
                            ' Start only requests the start. The pause spaces restarts out, so
                            ' five queued services delay the next pass by 50 seconds.
                            System.Threading.Thread.Sleep(10000)
                            Logger.LogOutput("Service started: " & lcontroller.ServiceName, "automationmonitor")
                        Catch ex As Exception
                            Logger.LogEvent("Failed to start service " & lcontroller.ServiceName & ". " & ex.ToString(), EventLogEntryType.Error, 1, "automationmonitor")
                        Finally
                            ' Disposed whether the start succeeded or threw.
                            lcontroller.Dispose()
                        End Try
                    Next
                Catch ex As Exception
                    Logger.LogEvent("Service robustness checks failed: " & ex.ToString(), EventLogEntryType.Error, 1, "automationmonitor")
                Finally
                    ' Runs after a failed pass too, so repeated failures are retried once a
                    ' minute, not in a tight loop.
                    System.Threading.Thread.Sleep(60000)
                End Try
            End While
        Catch ex As Exception
            ' Reached only if something outside the per-pass handler throws, and the thread then
            ' ends.
            Logger.LogEvent("Service robustness checks failed: " & ex.ToString(), EventLogEntryType.Error, 1, "automationmonitor")
        End Try
    End Sub

End Class
