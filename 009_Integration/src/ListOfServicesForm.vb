' Lists the schedule services and the monitoring service that ServiceManager reports, and lets the
' user start, stop, restart and remove them from links on the form. RefreshServicesList is the
' hub: it rebuilds the grid rows from the current service controllers, sets the monitor links,
' restores the selected row by its ids, and lets SelectedServiceChanged enable the per-service
' links. Each link handler reads ids from the grid and passes a worker method with its argument to
' a modal ProgressForm. The workers call RefreshServicesList after acting, and it re-invokes
' itself on the UI thread when called from another thread. A timer refreshes the list every ten
' seconds, and both the refresh and the timer callback lock the shared ServiceManager.
Imports System.ServiceProcess
Imports WeldaVan.Integration
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Forms

Public Class ListOfServicesForm

    ''' <summary>
    ''' Holds all service lookups, enable, disable and install calls, and is also the object that
    ''' RefreshServicesList and the timer callback lock on, so the grid is not rebuilt twice at
    ''' once.
    ''' </summary>
    Private _serviceManager As New ServiceManager

    ''' <summary>
    ''' Declared WithEvents so _timer_Tick is wired through its Handles clause; LoadServiceForm
    ''' starts it after the first refresh.
    ''' </summary>
    Private WithEvents _timer As New Timer

    Private Sub cbClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Close()

    End Sub

    ''' <summary>
    ''' Called once from the Load handler; binds an empty DataStore to the grid before the first
    ''' refresh, because RefreshServicesList gets that store back from rvMain and fills it.
    ''' </summary>
    Private Sub LoadServiceForm()

        Dim ldw_services As New WeldaVan.DataWindow.DataStore("d_list_integration_services", _
                                                                  GlobalSettings.LibraryLocation)
        ' RefreshServicesList later calls GetDataStore and Reset on this same store, so it must be
        ' set before the first refresh below.
        Me.rvMain.SetDataStore(ldw_services, True)

        Call RefreshServicesList()

        ' RefreshServicesList has already set Enabled back to True at its end, so setting the
        ' interval here sets the polling period for every later tick.
        Me._timer.Interval = 10000 'ten seconds
        Me._timer.Enabled = True

    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch on each call: it reads the selected ids, empties the store,
    ''' inserts one row per schedule service not marked for deletion, and reselects the row whose
    ''' ids match. The timer is held off while this runs and turned back on at the end.
    ''' </summary>
    Private Sub RefreshServicesList()

        ' Workers run through ProgressForm may call this from another thread; Invoke blocks that
        ' caller until the UI thread has run the refresh, so controls are touched only on their
        ' own thread.
        If Me.InvokeRequired() Then
            Me.Invoke(New Action(AddressOf RefreshServicesList))
        Else
            ' The same thread may already hold this lock when called from _timer_Tick; Monitor
            ' locks are reentrant, so the nested SyncLock does not deadlock.
            SyncLock Me._serviceManager
                Me._timer.Enabled = False 'so we don't get some other thread calling this
                Using lc_monitor As ServiceController = Me._serviceManager.GetMonitorServiceController()
                    ' No monitor controller means it is not installed, so only Start is offered;
                    ' _startMonitor installs it first in that case.
                    If lc_monitor Is Nothing Then
                        Me.llStartMonitor.Enabled = True
                        Me.llStopMonitor.Enabled = False
                        Me.llRemoveMonitor.Enabled = False
                    Else
                        ' In a pending state such as StartPending both Start and Stop are
                        ' disabled, and only Remove stays available.
                        Me.llStartMonitor.Enabled = (lc_monitor.Status = ServiceControllerStatus.Stopped)
                        Me.llStopMonitor.Enabled = (lc_monitor.Status = ServiceControllerStatus.Running)
                        Me.llRemoveMonitor.Enabled = True
                    End If
                End Using
                'Get the current schedule id
                Dim ldw_services As WeldaVan.DataWindow.DataStore = Me.rvMain.GetDataStore
                ' The schedule and profile ids are read before Reset below clears the rows; the
                ' selection is restored by matching these ids, not by row number, because rows are
                ' rebuilt in enumeration order each time.
                Dim li_scheduleId As Integer
                Dim li_profileId As Integer
                ' DataWindow rows are numbered from 1, so CurrentRow 0 means no selection and both
                ' ids stay 0; only a row whose schedule and profile ids are both 0 would then be
                ' reselected.
                If Me.rvMain.CurrentRow > 0 Then _
                            li_scheduleId = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "scheduleid")
                If Me.rvMain.CurrentRow > 0 Then _
                            li_profileId = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "profileid")
                ' Reset clears all rows, so the ids had to be captured above; afterwards
                ' CurrentRow no longer points at the old service.
                ldw_services.Reset()
                Dim li_newRow As Integer
                ' Each controller from the enumeration is disposed in this loop, whether it is
                ' skipped or added.
                For Each l_controller As ServiceController In Me._serviceManager.GetScheduleServiceControllers()
                    Dim ls_serviceName As String
                    ' Reading ServiceName throws InvalidOperationException when the service no
                    ' longer exists, for example when it was removed since the enumeration; such
                    ' entries are disposed and skipped.
                    Try
                        ls_serviceName = l_controller.ServiceName
                    Catch ioe As InvalidOperationException
                        l_controller.Dispose()
                        Continue For
                    Catch nie As NotImplementedException
                        ' No service control manager here (Mono's ServiceController): the service cannot be asked either.
                        l_controller.Dispose()
                        Continue For
                    End Try
                    Dim lo_profileId As Object = Me._serviceManager.GetProfileIdFromServiceName(l_controller.ServiceName)
                    Dim li_tempScheduleId As Integer = Me._serviceManager.GetScheduleIdFromServiceName(l_controller.ServiceName)
                    ' A schedule marked for deletion gets no row; setting li_newRow to 0 also
                    ' makes the reselect test below fail for it.
                    If Me._serviceManager.IsScheduleMarkedForDeletion(li_tempScheduleId, CInt(lo_profileId)) Then
                        'omit from the list
                        li_newRow = 0
                    Else
                        li_newRow = ldw_services.InsertRow()
                        ldw_services.SetItem(li_newRow, "profileid", CStr(lo_profileId))
                        ldw_services.SetItem(li_newRow, "servicename", l_controller.ServiceName)
                        ldw_services.SetItem(li_newRow, "scheduleid", CStr(li_tempScheduleId))
                        ' Any status other than Stopped, including StartPending or StopPending,
                        ' marks the row as running; a stopped service leaves the column at its
                        ' default.
                        If l_controller.Status <> ServiceControllerStatus.Stopped Then _
                            ldw_services.SetItem(li_newRow, "running", "1")
                    End If
                    ' Example: if the selection had scheduleid 5 and profileid 2 and that service
                    ' is now inserted at row 3, the grid moves to row 3 and the links are set for
                    ' it. All three tests are needed, because a marked service with matching ids
                    ' has li_newRow 0.
                    If li_tempScheduleId = li_scheduleId AndAlso CInt(lo_profileId) = li_profileId AndAlso li_newRow > 0 Then
                        Me.rvMain.DataWindowControl.SetRow(li_newRow)
                        Me.SelectedServiceChanged(li_newRow)
                    End If
                    l_controller.Dispose()
                Next
                ' With no rows, no match above calls SelectedServiceChanged, so it is called with
                ' 0 here to disable every per-service link.
                If Me.rvMain.RowCount = 0 Then Me.SelectedServiceChanged(0)
            End SyncLock
            ' Re-enabled outside the lock, after the rows are rebuilt, so the next tick starts a
            ' full interval later.
            Me._timer.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Re-enables the schedule service before starting it, since stop and remove disable it; the
    ''' controller stays open until the modal progress dialog closes.
    ''' </summary>
    Private Sub llStartService_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llStartService.LinkClicked

        Try
            If Me.rvMain.CurrentRow <= 0 Then Return
            Dim li_profileId As Integer = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "profileid")
            Dim li_scheduleId As Integer = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "scheduleid")
            Dim ls_serviceName As String = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "servicename")
            ' If GetScheduleServiceController returns Nothing, _startService gets Nothing and its
            ' Refresh call fails inside its own handler.
            Using lc_service As ServiceController = _
                        Me._serviceManager.GetScheduleServiceController(li_scheduleId, li_profileId)
                Me._serviceManager.EnableScheduleService(li_scheduleId, li_profileId) 'in case it was disabled
                Dim lf_progress As New ProgressForm
                lf_progress.SetAction(AddressOf Me._startService, "Starting Service " + ls_serviceName, lc_service)
                lf_progress.ShowDialog(Me) 'because the start takes some time, create a progress form
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Runs as the ProgressForm action with the controller passed as Object. Refresh is needed
    ''' because a ServiceController caches its status; an already running service is left as is.
    ''' </summary>
    Private Sub _startService(ByVal ao_service As Object)
        Try
            Dim lc_service As ServiceController = CType(ao_service, ServiceController)
            lc_service.Refresh()
            If lc_service.Status = ServiceControllerStatus.Running Then Return
            lc_service.Start()
            ' WaitForStatus throws a TimeoutException after 10 seconds, which skips the refresh
            ' below and goes to the handler.
            lc_service.WaitForStatus(ServiceControllerStatus.Running, New TimeSpan(0, 0, 10))
            If lc_service.Status = ServiceControllerStatus.Stopped Then _
                        MessageBox.Show("There was an error starting the service.", _
                                        My.Application.Info.ProductName, _
                                        MessageBoxButtons.OK, _
                                        MessageBoxIcon.Error)
            Call Me.RefreshServicesList()
        Catch ex As Exception
            ' An error whose message mentions an already running service is ignored, which covers
            ' the service starting between the Refresh check and Start.
            If Not ex.Message.Contains("already running") Then
                ExceptionManager.HandleError(ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Disables the schedule service before stopping it; start, restart and start-all enable it
    ''' again.
    ''' </summary>
    Private Sub llStopService_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llStopService.LinkClicked

        Try
            If Me.rvMain.CurrentRow <= 0 Then Return
            Dim li_profileId As Integer = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "profileid")
            Dim li_scheduleId As Integer = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "scheduleid")
            Dim ls_serviceName As String = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "servicename")
            Using lc_service As ServiceController = Me._serviceManager.GetScheduleServiceController(li_scheduleId, li_profileId)
                Me._serviceManager.DisableScheduleService(li_scheduleId, li_profileId)
                Dim lf_progress As New ProgressForm
                lf_progress.SetAction(AddressOf Me._stopService, "Stopping Service " + ls_serviceName, lc_service)
                lf_progress.ShowDialog(Me) 'because the stop takes some time, create a progress form
            End Using
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' No Refresh is called, so the status check uses whatever status the passed controller has
    ''' cached. Failures of Stop or the 30 second wait are swallowed, so the list is still
    ''' refreshed.
    ''' </summary>
    Private Sub _stopService(ByVal ao_service As Object)
        Try
            Dim lc_service As ServiceController = CType(ao_service, ServiceController)
            If lc_service.Status <> ServiceControllerStatus.Stopped Then
                Try
                    lc_service.Stop()
                    lc_service.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 30))
                Catch ex As Exception
                    'nothing to do
                End Try
            End If
            Call Me.RefreshServicesList()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only ids are passed to the worker, as a Tuple, so the worker opens its own controller,
    ''' unlike start and stop, which pass an open one.
    ''' </summary>
    Private Sub llRemoveService_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llRemoveService.LinkClicked

        Try
            If Me.rvMain.CurrentRow <= 0 Then Return
            Dim li_profileId As Integer = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "profileid")
            Dim li_scheduleId As Integer = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "scheduleid")
            Dim ls_serviceName As String = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "servicename")
            Me._serviceManager.DisableScheduleService(li_scheduleId, li_profileId)
            Dim lf_progress As New ProgressForm
            lf_progress.SetAction(AddressOf Me._removeService, "Removing Service " + ls_serviceName, _
                                  Tuple.Create(li_scheduleId, li_profileId)) 'because the removal takes some time, create a progress form
            lf_progress.ShowDialog(Me)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Stops the service if needed, waiting up to 30 seconds, then calls InstallScheduleService
    ''' with True; the last argument is True only when the service name contains no colon.
    ''' </summary>
    Private Sub _removeService(ByVal args As Tuple(Of Integer, Integer))
        Dim li_scheduleId As Integer = args.Item1
        Dim li_profileId As Integer = args.Item2
        Try
            Using lc_service As ServiceController = Me._serviceManager.GetScheduleServiceController(li_scheduleId, li_profileId)
                ' A timeout on the stop throws and skips the InstallScheduleService call, so the
                ' service stays installed.
                If lc_service.Status <> ServiceControllerStatus.Stopped Then
                    lc_service.Stop()
                    lc_service.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 30))
                End If
                Me._serviceManager.InstallScheduleService(li_scheduleId, li_profileId, True, _
                                                          "", "", (Not lc_service.ServiceName.Contains(":")))
            End Using
            Call Me.RefreshServicesList()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Acts on every schedule service, but still returns early unless a grid row is selected.
    ''' GetScheduleServiceControllers is called here on the UI thread and the whole list is handed
    ''' to the worker.
    ''' </summary>
    Private Sub llStopAllServices_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llStopAllServices.LinkClicked
        Try
            If Me.rvMain.CurrentRow <= 0 Then Return
            Dim lf_progress As New ProgressForm
            lf_progress.SetAction(AddressOf Me._stopAllServices, "Stopping all services", Me._serviceManager.GetScheduleServiceControllers())
            lf_progress.ShowDialog(Me)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The argument must be a List(Of ServiceController) or CType throws. Each service is disabled
    ''' and then stopped through _stopService, which also refreshes the list, so with three services
    ''' the grid is rebuilt four times.
    ''' </summary>
    Private Sub _stopAllServices(ByVal ao_schedules As Object)
        Try
            Dim lc_controllers As List(Of ServiceController) = CType(ao_schedules, List(Of ServiceController))
            For Each lc_controller As ServiceController In lc_controllers
                Dim li_scheduleId As Integer = Me._serviceManager.GetScheduleIdFromServiceName(lc_controller.ServiceName)
                Dim li_profileId As Integer = Me._serviceManager.GetProfileIdFromServiceName(lc_controller.ServiceName)
                Me._serviceManager.DisableScheduleService(li_scheduleId, li_profileId)
                Me._stopService(lc_controller)
                lc_controller.Dispose()
            Next
            Call Me.RefreshServicesList()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' As with stop-all, a selected row is required even though every service is affected.
    ''' </summary>
    Private Sub llRemoveAllServices_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llRemoveAllServices.LinkClicked
        Try
            If Me.rvMain.CurrentRow <= 0 Then Return
            Dim lf_progress As New ProgressForm
            lf_progress.SetAction(AddressOf Me._removeAllServices, "Removing all services", Me._serviceManager.GetScheduleServiceControllers())
            lf_progress.ShowDialog(Me)
            ' Clears the grid once the dialog closes; the next timer tick rebuilds it from the
            ' services still installed.
            Me.rvMain.GetDataStore.Reset()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Each service goes through _removeService, which opens a new controller by ids; the
    ''' enumerated controller is used only for its name and then disposed. An exception in one
    ''' removal is handled inside _removeService, so the loop goes on with the next.
    ''' </summary>
    Private Sub _removeAllServices(ByVal ao_schedules As Object)
        Try
            Dim lc_controllers As List(Of ServiceController) = CType(ao_schedules, List(Of ServiceController))
            For Each lc_controller As ServiceController In lc_controllers
                Dim li_scheduleId As Integer = Me._serviceManager.GetScheduleIdFromServiceName(lc_controller.ServiceName)
                Dim li_profileId As Integer = Me._serviceManager.GetProfileIdFromServiceName(lc_controller.ServiceName)
                Me._removeService(Tuple.Create(li_scheduleId, li_profileId))
                lc_controller.Dispose()
            Next
            Call Me.RefreshServicesList()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub llStartMonitor_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llStartMonitor.LinkClicked
        Try
            Dim lf_progress As New ProgressForm
            lf_progress.SetAction(AddressOf Me._startMonitor, "Starting monitoring service", Nothing)
            lf_progress.ShowDialog(Me)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Installs the monitoring service first when it is missing, then starts it with a 30 second
    ''' timeout.
    ''' </summary>
    Private Sub _startMonitor(ByVal ao_nothing As Object)
        Try
            If Not Me._serviceManager.IsMonitorServiceInstalledOnMachine() Then _
            Me._serviceManager.InstallMonitorService(False)
            Me._serviceManager.StartMonitorService(New TimeSpan(0, 0, 30))
            Me.RefreshServicesList()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub llStopMonitor_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llStopMonitor.LinkClicked
        Try
            Dim lf_progress As New ProgressForm
            lf_progress.SetAction(AddressOf Me._stopMonitor, "Stopping monitoring service", Nothing)
            lf_progress.ShowDialog(Me)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the monitoring service with a 30 second timeout; the links are updated by the refresh
    ''' that follows.
    ''' </summary>
    Private Sub _stopMonitor(ByVal ao_nothing As Object)
        Try
            Me._serviceManager.StopMonitorService(New TimeSpan(0, 0, 30))
            Me.RefreshServicesList()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub llRemoveMonitor_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llRemoveMonitor.LinkClicked

        Try
            Dim lf_progress As New ProgressForm
            lf_progress.SetAction(AddressOf Me._removeMonitor, "Stopping monitoring service", Nothing)
            lf_progress.ShowDialog(Me)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' A stop that times out only shows a message; InstallMonitorService(True) is still called
    ''' while the controller is open, and the list is refreshed afterwards.
    ''' </summary>
    Private Sub _removeMonitor(ByVal ao_nothing As Object)
        Try
            Using l_controller As ServiceController = Me._serviceManager.GetMonitorServiceController
            If l_controller.Status = ServiceControllerStatus.Running Then
                l_controller.Stop()
                Try
                    l_controller.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 30))
                Catch ex As System.ServiceProcess.TimeoutException
                    MessageBox.Show("The monitoring service didn't respond in a responable time.")
                End Try
            End If
            Me._serviceManager.InstallMonitorService(True)
            End Using
            Me.RefreshServicesList()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ignores row numbers outside 1 to RowCount and rows whose scheduleid is empty or not numeric,
    ''' so SelectedServiceChanged only reads rows that are in range and filled.
    ''' </summary>
    Private Sub rvMain_RowFocusChanged(ByVal sender As System.Object, ByVal e As Sybase.DataWindow.RowFocusChangedEventArgs) Handles rvMain.RowFocusChanged
        Try
            If e.RowNumber <= 0 Then Return
            If Me.rvMain.RowCount < e.RowNumber Then Return
            If Not IsNumeric(Me.rvMain.GetItem(e.RowNumber, "scheduleid")) Then Return
            Me.SelectedServiceChanged(e.RowNumber)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Row 0 or an empty grid disables every per-service link. Otherwise the all-services links are
    ''' on, and Start, Stop and Remove follow the service's status: Start only when Stopped, Stop
    ''' only when Running, Remove whenever a controller exists.
    ''' </summary>
    Private Sub SelectedServiceChanged(ByVal ai_rowNumber As Integer)
        If Me.rvMain.RowCount < 1 Or ai_rowNumber < 1 Then
            llStartService.Enabled = False
            llStopService.Enabled = False
            llRemoveService.Enabled = False
            llStopAllServices.Enabled = False
            llRemoveAllServices.Enabled = False
        Else
            llStopAllServices.Enabled = True
            llRemoveAllServices.Enabled = True
            Dim li_profileId As Integer = rvMain.GetItem(ai_rowNumber, "profileid")
            Dim li_scheduleId As Integer = rvMain.GetItem(ai_rowNumber, "scheduleid")
            ' A Nothing controller means no installed service for these ids, so only Start is
            ' offered.
            Using lc_service As ServiceController = Me._serviceManager.GetScheduleServiceController(li_scheduleId, li_profileId)
                If lc_service Is Nothing Then
                    llStartService.Enabled = True
                    llStopService.Enabled = False
                    llRemoveService.Enabled = False
                Else
                    llRemoveService.Enabled = True
                    llStartService.Enabled = (lc_service.Status = ServiceControllerStatus.Stopped)
                    llStopService.Enabled = (lc_service.Status = ServiceControllerStatus.Running)
                    lc_service.Dispose()
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Takes the same lock as the refresh; the timer is turned off inside the refresh, so no other
    ''' tick runs while the list is being rebuilt.
    ''' </summary>
    Private Sub _timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _timer.Tick
        Try
            SyncLock Me._serviceManager
                Me.RefreshServicesList()
            End SyncLock
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike start, this does not enable the schedule service here; _restartService enables it
    ''' between the stop and the start.
    ''' </summary>
    Private Sub lLRestart_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lLRestart.LinkClicked
        Try
            If Me.rvMain.CurrentRow <= 0 Then Return
            Dim lf_progress As New ProgressForm
            Dim li_profileId As Integer = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "profileid")
            Dim li_scheduleId As Integer = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "scheduleid")
            Dim ls_serviceName As String = Me.rvMain.GetItem(Me.rvMain.CurrentRow, "servicename")
            Using lc_service As ServiceController = Me._serviceManager.GetScheduleServiceController(li_scheduleId, li_profileId)
                lf_progress.SetAction(AddressOf Me._restartService, "Restarting Service " + ls_serviceName, lc_service)
                lf_progress.ShowDialog(Me) 'because the start takes some time, create a progress form
            End Using

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restarts every grid row in turn on the calling thread, each through _restartService; it does
    ''' nothing unless a row is selected.
    ''' </summary>
    Private Sub _restartAllServices(ByVal ao_arg As Object)
        Try
            If Me.rvMain.CurrentRow <= 0 Then Return
            ' The upper bound is read once; each _restartService call refreshes the grid, so later
            ' rows are read from the rebuilt list.
            For i As Integer = 1 To Me.rvMain.RowCount
                Dim li_profileId As Integer = Me.rvMain.GetItem(i, "profileid")
                Dim li_scheduleId As Integer = Me.rvMain.GetItem(i, "scheduleid")
                Using lc_service As ServiceController = Me._serviceManager.GetScheduleServiceController(li_scheduleId, li_profileId)
                    Me._restartService(lc_service)
                End Using
            Next
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the service if it is not stopped, waiting up to 30 seconds, re-enables it, then starts
    ''' it and waits up to 10 seconds. A timeout in either wait throws, skips the remaining steps
    ''' and goes to the handler.
    ''' </summary>
    Private Sub _restartService(ByVal ao_service As Object)
        Try
            Dim lc_service As ServiceController = CType(ao_service, ServiceController)
            If lc_service.Status <> ServiceControllerStatus.Stopped Then
                lc_service.Stop()
                lc_service.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 0, 30))
            End If
            'if the service had been disabled, enable it now
            Dim li_scheduleId = Me._serviceManager.GetScheduleIdFromServiceName(lc_service.ServiceName)
            Dim li_profileId = Me._serviceManager.GetProfileIdFromServiceName(lc_service.ServiceName)
            Me._serviceManager.EnableScheduleService(li_scheduleId, li_profileId)
            lc_service.Start()
            lc_service.WaitForStatus(ServiceControllerStatus.Running, New TimeSpan(0, 0, 10))
            Me.RefreshServicesList()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Opens one modal progress dialog per row, one after another. RowCount is read once when the
    ''' loop starts, while each _startService call rebuilds the rows.
    ''' </summary>
    Private Sub llStartAll_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llStartAll.LinkClicked
        Try
            For i As Integer = 1 To Me.rvMain.RowCount
                Dim li_profileId As Integer = Me.rvMain.GetItem(i, "profileid")
                Dim li_scheduleId As Integer = Me.rvMain.GetItem(i, "scheduleid")
                Dim ls_serviceName As String = Me.rvMain.GetItem(i, "servicename")
                Using lc_service As ServiceController = Me._serviceManager.GetScheduleServiceController(li_scheduleId, li_profileId)
                    Me._serviceManager.EnableScheduleService(li_scheduleId, li_profileId) 'in case it was disabled
                    Dim lf_progress As New ProgressForm
                    lf_progress.SetAction(AddressOf Me._startService, "Starting Service " + ls_serviceName, lc_service)
                    lf_progress.ShowDialog(Me) 'because the start takes some time, create a progress form
                End Using
            Next
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restarts each row in its own modal progress dialog; the ids of each row are read just before
    ''' its dialog opens.
    ''' </summary>
    Private Sub llRestartAll_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llRestartAll.LinkClicked
        Try
            For i As Integer = 1 To Me.rvMain.RowCount
                Dim li_profileId As Integer = Me.rvMain.GetItem(i, "profileid")
                Dim li_scheduleId As Integer = Me.rvMain.GetItem(i, "scheduleid")
                Dim ls_serviceName As String = Me.rvMain.GetItem(i, "servicename")
                Using lc_service As ServiceController = Me._serviceManager.GetScheduleServiceController(li_scheduleId, li_profileId)
                    Dim lf_progress As New ProgressForm
                    lf_progress.SetAction(AddressOf Me._restartService, "Restarting Service " + ls_serviceName, lc_service)
                    lf_progress.ShowDialog(Me) 'because the start takes some time, create a progress form
                End Using
            Next
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The form's Load runs the first refresh and starts polling; any error is passed to the error
    ''' handler instead of stopping the load.
    ''' </summary>
    Private Sub ListOfServicesForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Call Me.LoadServiceForm()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
