Option Explicit On

Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Collections.ObjectModel
Imports System.Threading

Namespace My

    ' The following events are available for MyApplication:
    ' Startup: Raised when the application starts, before the startup form is created.
    ' Shutdown: Raised after all application forms are closed.  This event is not raised if the application terminates abnormally.
    ' UnhandledException: Raised if the application encounters an unhandled exception.
    ' StartupNextInstance: Raised when launching a single-instance application and the application is already active. 
    ' NetworkAvailabilityChanged: Raised when the network connection is connected or disconnected.
    Partial Friend Class MyApplication

        ''' <summary>
        ''' Lets requests on separate threads run one at a time against the queue manager.
        ''' </summary>
        Private io_syncLock As New Object
        ''' <summary>
        ''' One queue manager serves every request for the life of the process, including those from
        ''' later launches.
        ''' </summary>
        Private io_queueManager As QueueManager = New QueueManager()

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ProcessCommandLine(e.CommandLine)
        End Sub

        ''' <summary>
        ''' Later launches don't start a second process. Their arguments arrive here, in the first
        ''' instance.
        ''' </summary>
        Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            ProcessCommandLine(e.CommandLine)            
        End Sub

#Region " Process Command Line "

        Private Sub ProcessCommandLine(ByVal ao_clp As ReadOnlyCollection(Of String))
            ' Each request gets its own thread, so the event handler returns at once. The lock
            ' decides the order requests run in, not launch order.
            Dim lo_process As New System.Threading.Thread(AddressOf _ProcessCommandLine)
            lo_process.Start(ao_clp)
        End Sub

        Private Sub _ProcessCommandLine(ByVal ao_clp As ReadOnlyCollection(Of String))
            ' Any "-close" argument ends the process through End before other switches are read.
            ' Form closing and Shutdown events are skipped.
            Try
                ' Start sync code block so we don't get multiple final critical section
                SyncLock io_syncLock
                    ' Define
                    Dim lc_processComplete As Boolean = False
                    Dim lc_uiEventAction As String = ""
                    Dim lc_uiEventGuid As String = ""
                    Dim lc_uiEventActionName As String = ""
                    Dim lc_uiEventHandle As String = ""
                    Dim lo_uiEvent As UIEvent
                    ' Make sure we suport -close
                    If ao_clp.Contains("-close") Then
                        End
                    End If
                    ' Get arguments
                    For Each ls_cla As String In ao_clp
                        ' See if we need to set the event action
                        If lc_uiEventAction = "" Then
                            ' Arguments before the first known switch are ignored. Once a switch
                            ' is set, the arguments after it are read as values.
                            Select Case ls_cla
                                Case "-doaction"
                                    lc_uiEventAction = "doaction"
                                Case "-postaction"
                                    lc_uiEventAction = "postaction"
                                Case "-dequeue"
                                    lc_uiEventAction = "dequeue"
                                    ' All possible command line arguments have been scanned
                                    Exit For
                            End Select
                        Else
                            ' If we have an event action then get GUID, action name, and window handle
                            If lc_uiEventGuid = "" Then
                                ' Values fill in order: GUID, action name, window handle. For
                                ' "-postaction req-1 openwindow 5", the GUID is "req-1", the action
                                ' name is "openwindow" and the handle is 5.
                                lc_uiEventGuid = ls_cla
                            ElseIf lc_uiEventActionName = "" Then
                                lc_uiEventActionName = ls_cla
                            ElseIf lc_uiEventHandle = "" Then
                                lc_uiEventHandle = ls_cla
                                If IsNumeric(lc_uiEventHandle) = False Then
                                    ' A non-numeric handle drops the request. Exit Sub still
                                    ' releases the lock.
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ' End for each clp
                    ' Perform action
                    Select Case lc_uiEventAction
                        Case "postaction"
                            ' If no handle was given, CLng("") throws, and the catch below
                            ' reports it.
                            lo_uiEvent = New UIEvent(lc_uiEventGuid, lc_uiEventActionName, lc_uiEventAction, CLng(lc_uiEventHandle))
                            io_queueManager.AddToPostQueue(lo_uiEvent)
                        Case "doaction"
                            lo_uiEvent = New UIEvent(lc_uiEventGuid, lc_uiEventActionName, lc_uiEventAction, CLng(lc_uiEventHandle))
                            io_queueManager.AddToDoQueue(lo_uiEvent)
                        Case "dequeue"
                            io_queueManager.DeQueue()
                    End Select
                    ' End SyncLock (final critical section)
                End SyncLock
            Catch lo_ex As Exception
                ' The lock is already released here, so the box blocks only this request's thread.
                MessageBox.Show(lo_ex.StackTrace, lo_ex.Message)
            End Try
        End Sub ' End sub _ProcessCommandLine

#End Region

    End Class
End Namespace
