' Runs a subclass's PerformTask repeatedly on its own named thread. Setting Enabled to True starts
' the thread, which first calls TaskSetup, trying up to five times 30 seconds apart and ending the
' process after the fifth failure. It then loops on PerformTask, waiting Interval after a run or
' RetryInterval after an exception, and Trigger or disabling sets the AutoResetEvent so that wait
' ends early. Setting Enabled to False lets the loop finish and call TaskCleanup, after which the
' event behind WaitHandle is set. A thread-pool watchdog aborts the thread if that event is not
' set within 15 seconds.
Imports System.Threading

Public MustInherit Class ServiceWorker

    ''' <summary>
    ''' Signalled after TaskCleanup has run, or by the watchdog once it has aborted the thread.
    ''' Callers block on it through WaitHandle. Run replaces it with a new unsignalled event each
    ''' time a thread starts.
    ''' </summary>
    Private _wait As ManualResetEvent = New ManualResetEvent(False)
    ''' <summary>
    ''' One Set releases one pending wait and then resets. A Set made while no wait is pending stays
    ''' signalled, so the next interval wait returns at once.
    ''' </summary>
    Private _intervalWait As AutoResetEvent = New AutoResetEvent(False)

    ''' <summary>
    ''' Created lazily by the CancellationToken property and cleared on each enable, so every run
    ''' gets a fresh source. On disable it is cancelled only if some code asked for the token.
    ''' </summary>
    Private _cancellationTokenSource As CancellationTokenSource
    Private _thread As Thread
    Private _enabled As Boolean = False

    Protected MustOverride Sub PerformTask()

    Protected Sub New()

        ' These are the defaults: PerformTask runs hourly, and 30 seconds after a failure. A
        ' subclass may change them after MyBase.New.
        Interval = TimeSpan.FromHours(1)
        RetryInterval = TimeSpan.FromSeconds(30)

    End Sub

    Public Property Enabled() As Boolean
        Get
            Return _enabled
        End Get
        Set(value As Boolean)
            ' Only real transitions act, so setting True while already enabled starts no second
            ' thread, and setting False twice schedules one watchdog.
            If (value = True AndAlso _enabled = False) Then
                _enabled = value
                _cancellationTokenSource = Nothing
                _thread = New Thread(New ThreadStart(AddressOf Run))
                _thread.Name = Me.GetType().Name & " Thread"
                _thread.Start()
            ElseIf (value = False AndAlso _enabled = True) Then
                _enabled = value
                ' The thread is captured so the watchdog acts on this thread even if Enabled is
                ' set True again and _thread is replaced.
                Dim t = _thread
                ' don't await shutdown, just force kill the thread
                System.Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                                  Try
                                                                      ' WaitOne(15000) returns early once Run sets the
                                                                      ' event. After a timeout, a thread that is still
                                                                      ' alive is aborted.
                                                                      WaitHandle.WaitOne(15000)
                                                                      'not responding after 15 seconds -- terminate it
                                                                      If (t.IsAlive) Then
                                                                          Try
                                                                              t.Abort()
                                                                          Catch ex As Exception
                                                                              ' vs2010 lack of .Join
                                                                          Finally
                                                                              EventLog.WriteEntry(My.Application.Info.AssemblyName, "Shutdown of " & t.Name & " was unresponsive, task has been terminated", EventLogEntryType.Warning)
                                                                              ' Reached whether or not Abort threw. It releases
                                                                              ' anyone blocked on WaitHandle, because the aborted
                                                                              ' thread never reaches its own Set.
                                                                              _wait.Set()
                                                                          End Try
                                                                      End If
                                                                  Catch ex As Exception
                                                                      EventLog.WriteEntry(My.Application.Info.AssemblyName, "Abort of " & t.Name & " failed: " & ex.ToString, EventLogEntryType.Error)
                                                                  End Try
                                                              End Sub)
                ' These run right after the watchdog is queued. They end a task watching the token
                ' and the current interval wait, so the loop rechecks _enabled without waiting out
                ' the interval.
                If (_cancellationTokenSource IsNot Nothing) Then _cancellationTokenSource.Cancel()
                If (_intervalWait IsNot Nothing) Then _intervalWait.Set()
            End If

        End Set
    End Property

    Public ReadOnly Property CancellationToken As CancellationToken
        Get
            If (_cancellationTokenSource Is Nothing) Then _cancellationTokenSource = New CancellationTokenSource
            Return _cancellationTokenSource.Token
        End Get
    End Property

    Public Property Interval As TimeSpan
    Public Property RetryInterval As TimeSpan

    Public ReadOnly Property WaitHandle As WaitHandle
        Get
            Return _wait
        End Get
    End Property

    Protected Sub Run()

        Try
            ' Fresh events for each run, so a signal left over from a previous thread cannot cut
            ' this run's first wait short.
            _intervalWait = New AutoResetEvent(False)
            _wait = New ManualResetEvent(False)

            'enter initialization loop -- retry up to 5 times over 2.50 minutes before deciding we're busted, kill the service

            For initializeRetry As Integer = 1 To 5

                Try

                    'Initialize the task
                    TaskSetup()

                    ' Exit For skips the sleep, so a successful setup starts the execution loop at
                    ' once. For example, two failures followed by a success cost 60 seconds.
                    Exit For

                Catch ex As Exception
                    If (initializeRetry = 5) Then
                        EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error in " & _thread.Name & " Task Setup: " & ex.ToString() & vbCrLf & "Shutting Down.", EventLogEntryType.Error)
                        ' Environment.Exit ends the whole process, not just this worker.
                        Environment.Exit(-1)
                    Else
                        EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error in " & _thread.Name & " Task Setup: " & ex.ToString() & vbCrLf & "Automatic Retry in 30 seconds", EventLogEntryType.Warning)
                    End If
                End Try

                Thread.Sleep(30000)

            Next

            'Initialization was successful, enter execution loop
            While _enabled

                ' _enabled is checked only between iterations, so disabling during PerformTask
                ' lets that call finish first.
                Try

                    'Call task method
                    PerformTask()

                    'Wait for control event
                    _intervalWait.WaitOne(Me.Interval)

                Catch ex As Exception

                    EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error in " & _thread.Name & " Perform Task: " & ex.ToString, EventLogEntryType.Error)

                    ' If the worker was disabled during the failing run, the retry wait is skipped
                    ' so shutdown is not delayed by RetryInterval.
                    If (_enabled) Then
                        'Sleep some time before trying again
                        _intervalWait.WaitOne(Me.RetryInterval)
                    End If

                End Try

            End While

            Try
                ' An error in TaskCleanup is logged but does not stop _wait from being set below.
                TaskCleanup()
            Catch ex As Exception
                EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error in " & _thread.Name & " Task Cleanup: " & ex.ToString, EventLogEntryType.Error)
            End Try

            _wait.Set()

        Catch ex As Exception
            EventLog.WriteEntry(My.Application.Info.AssemblyName, "Error in " & _thread.Name & ": " & ex.ToString, EventLogEntryType.Error)
        End Try


    End Sub

    Protected Overridable Sub TaskSetup()
    End Sub

    Protected Overridable Sub TaskCleanup()
    End Sub

    Protected Friend Sub Log(message As String)
        EventLog.WriteEntry(My.Application.Info.AssemblyName, message, EventLogEntryType.Information)
    End Sub

    Protected Friend Sub LogError(message As String, Optional ex As Exception = Nothing)
        ' Appends a line break and the full exception text only when ex is given.
        EventLog.WriteEntry(My.Application.Info.AssemblyName, message & If(ex Is Nothing, "", vbCrLf & ex.ToString), EventLogEntryType.Error)
    End Sub

    Protected Friend Sub Debug(message As String)
        EventLog.WriteEntry(My.Application.Info.AssemblyName, "DEBUG: " & message, EventLogEntryType.Information)
        ' Besides the event log entry, the message is also passed, without the DEBUG prefix, to
        ' the shared logger along with the string app_installer.
        WeldaVan.App.SharedInstance.GetLogger().WriteLine(message, "app_installer")
    End Sub

    Public Overridable Sub Trigger()
        ' If PerformTask is running when this is called, the event stays set, so the task runs
        ' again as soon as the current run ends.
        _intervalWait.Set()
    End Sub

End Class
