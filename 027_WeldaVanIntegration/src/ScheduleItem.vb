Imports System.Text
Imports System.Reflection
Imports System.IO
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Threading
Imports System.Net
Imports System.Runtime.InteropServices
Imports WeldaVan.ErrorHandler
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.Configuration
Imports Newtonsoft.Json
Imports WeldaVan.Integration.Models

''' <summary>
''' A full schedule item is a collection of batch integration items which can execute
''' together on a common schedule of defined time, and follow specific rules.
''' </summary>
Public MustInherit Class ScheduleItem
    Inherits DetailObject

#Region " Events "

    Public Event ScheduleStarted As EventHandler
    Public Event ScheduleCompleted As EventHandler
    Public Event RecurringScheduleFinished As EventHandler
    Public Event Message As EventHandler(Of MessageEventArgs)
    Public Event IntegrationError As EventHandler
    Public Event StatusMessage As EventHandler(Of MessageEventArgs)
    Public Event BatchItemStarting(ByVal sender As BatchIntegrationItem, ByVal e As EventArgs)
    Public Event BatchItemFinished As EventHandler

#End Region

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
        InitialiseTelemetry()
        ' Telemetry is started before the first item is processed, and the entity starts out clear
        ' so nothing is tagged before an item sets one.
        ClearEntity()
    End Sub

#Region " Fields "

    Private Const LOG_SECTION = "scheduleitem"
    Public Const REGKEY_LOCALMACHINE_INTEGRATION_BASE As String = "HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan\Integration"

    Private _schedule As AutomationSchedule

    Private io_serviceBase As ServiceBase
    Private io_scheduleSettingsControl As ScheduleSettingsControl
    Private io_itemsToRun As New List(Of BatchIntegrationItem)
    Private io_currentItem As BatchIntegrationItem
    Private ib_stopRequested As Boolean
    Private ib_running As Boolean
    Private ld_dateStarted As Date = Today

    Private io_batchIntegrationItems As List(Of BatchIntegrationItem)
    Private io_integrationExtentionManager As Extensibility.ExtensionFactory

    Private il_waited As Long

    Private io_visualControl As IntegrationScheduleControl
    Private io_settingsProfile As SettingsProfile
    Private ib_hasStarted As Boolean
    Private io_runningThread As Thread
    Private is_catalogueCode As String
    Private io_processPriority As ProcessPriorityClass

    Private io_stringBuilder As New StringBuilder
    Private _scheduleRun As AutomationScheduleRun
    Private _activeEntity As String
    Private _activeEntityId As String
    Private _runningInWindowsService As Boolean
    Private _serviceUserName As String
    Private _serviceUserPassword As String

    Private io_firstScheduleRunStarted As Date = "2999-01-01"
#End Region

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a list of available batch items for this schedule
    ''' </summary>
    ''' <returns></returns>
    Public MustOverride Function GetAvailableBatchItems() As List(Of BatchIntegrationItem)

    Public Property RunningInWindowsService() As Boolean
        Get
            Return _runningInWindowsService
        End Get
        Set(ByVal value As Boolean)
            _runningInWindowsService = value
        End Set
    End Property

    Public Property ServiceUserName() As String
        Get
            Return _serviceUserName
        End Get
        Set(ByVal value As String)
            _serviceUserName = value
        End Set
    End Property

    Public Property ServiceUserPassword() As String
        Get
            Return _serviceUserPassword
        End Get
        Set(ByVal value As String)
            _serviceUserPassword = value
        End Set
    End Property

    Private Function GetExcludedBatchItems() As List(Of String)
        Dim lo_list As New List(Of String)

        Try
            ' Any failure, including no schedule being loaded yet, is logged and passed on to the
            ' caller.
            Using lo_dataStore As New DataWindow.DataStore("d_list_int_excludedbatchitems")
                lo_dataStore.Retrieve(_schedule.ScheduleId)
                ' DataStore rows are numbered from 1.
                For lx_index As Integer = 1 To lo_dataStore.RowCount
                    lo_list.Add(lo_dataStore.GetItem(lx_index, "name"))
                Next
            End Using
        Catch ex As Exception
            AppObject().GetLogger().WriteLine("GetExcludedBatchItems: " & ex.Message, LOG_SECTION)
            Throw
        End Try

        Return lo_list
    End Function


    ''' <summary>
    ''' The messages in a string buffer which keeps track of 
    ''' what is happening on a schedule.  Can be used to log
    ''' to an xml file associated with the schedule item or simply
    ''' collected and sent to an email account.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Messages() As String
        Get
            Return io_stringBuilder.ToString
        End Get
        <Obsolete()> Set(ByVal value As String)
            ' Default assignment - it does not exist writable
        End Set
    End Property

    Public Sub AddMessage(ByVal as_message As String)
        io_stringBuilder.Append(as_message)
    End Sub

    ''' <summary>
    ''' Loads up the plugIn data for the schedule item
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns>1 = OK load,
    ''' 0 = New record
    ''' -1 = Error loading the data.</returns>
    Public Overloads Function Load(ByVal id As Integer) As Integer
        Dim dataPath As String = $"AutomationSchedules({id})"

        ' Takes the first entity in the response. A request that returns no entity throws here.
        _schedule = _appObject.ODataHelper.GetRequest(Of AutomationSchedule)(dataPath).Value(0)

        Return 1
    End Function
    <ComVisible(False)>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' Loads all the schedule settings from the schedule items
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub LoadSchedule(ByVal scheduleId As Long)
        Dim result As Integer = Load(CInt(scheduleId))
        If result < 1 Then Throw New ArgumentException("The schedule ID " & scheduleId & " cannot be loaded.", "scheduleid")

        If io_settingsProfile Is Nothing Then
            io_settingsProfile = New SettingsProfile(AppObject, CInt(scheduleId))
        End If

        LoadSettings()
    End Sub

    ''' <summary>
    ''' The method for running of the schedule item
    ''' </summary>
    ''' <remarks>
    ''' Disabled = 0, OneOff = 1, Daily = 2, Recurring = 3
    ''' </remarks>
    Public Property ScheduleType() As ScheduleType
        Get
            ' RunType holds the enum's integer as text. For example, Recurring (3) is stored as
            ' "3".
            Return CType(_schedule.RunType, ScheduleType)
        End Get
        Set(ByVal value As ScheduleType)
            _schedule.RunType = CStr(CInt(value))
        End Set
    End Property

    ''' <summary>
    ''' The start time for this schedule item.  Either the single start time for a 
    ''' daily schedule or the start time for a recurring schedule each day.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StartTime() As DateTime
        Get
            If Not _schedule.StartTime.HasValue Then
                ' Only hour and minute are used by callers; the 1901 date just holds an 08:00 time
                ' of day.
                Return New DateTime(1901, 1, 1, 8, 0, 0)
            Else
                Return _schedule.StartTime.Value
            End If
        End Get
        Set(ByVal value As DateTime)
            _schedule.StartTime = value
        End Set
    End Property

    ''' <summary>
    ''' The end time for this schedule item.  Not used for the single daily start time 
    ''' but is used to stop the schedule from running at the end of the day (if required) when 
    ''' the schedule is recurring.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EndTime() As DateTime
        Get
            If Not _schedule.EndTime.HasValue Then
                ' The 18:00 default applies only when no end time is stored.
                Return New DateTime(1901, 1, 1, 18, 0, 0)
            Else
                Return _schedule.EndTime.Value
            End If
        End Get
        Set(ByVal value As DateTime)
            _schedule.EndTime = value
        End Set
    End Property

    Public Property RunOnMonday() As Boolean
        Get
            Return GetRunOnDay(DayOfWeek.Monday)
        End Get
        Set(ByVal value As Boolean)
            SetRunOnDay(DayOfWeek.Monday, value)
        End Set
    End Property

    Public Property RunOnTuesday() As Boolean
        Get
            Return GetRunOnDay(DayOfWeek.Tuesday)
        End Get
        Set(ByVal value As Boolean)
            SetRunOnDay(DayOfWeek.Tuesday, value)
        End Set
    End Property

    Public Property RunOnWednesday() As Boolean
        Get
            Return GetRunOnDay(DayOfWeek.Wednesday)
        End Get
        Set(ByVal value As Boolean)
            SetRunOnDay(DayOfWeek.Wednesday, value)
        End Set
    End Property

    Public Property RunOnThursday() As Boolean
        Get
            Return GetRunOnDay(DayOfWeek.Thursday)
        End Get
        Set(ByVal value As Boolean)
            SetRunOnDay(DayOfWeek.Thursday, value)
        End Set
    End Property

    Public Property RunOnFriday() As Boolean
        Get
            Return GetRunOnDay(DayOfWeek.Friday)
        End Get
        Set(ByVal value As Boolean)
            SetRunOnDay(DayOfWeek.Friday, value)
        End Set
    End Property

    Public Property RunOnSaturday() As Boolean
        Get
            Return GetRunOnDay(DayOfWeek.Saturday)
        End Get
        Set(ByVal value As Boolean)
            SetRunOnDay(DayOfWeek.Saturday, value)
        End Set
    End Property

    Public Property RunOnSunday() As Boolean
        Get
            Return GetRunOnDay(DayOfWeek.Sunday)
        End Get
        Set(ByVal value As Boolean)
            SetRunOnDay(DayOfWeek.Sunday, value)
        End Set
    End Property

    ''' <summary>
    ''' The time in minutes that this group will run every
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Interval() As Integer
        Get
            Return _schedule.Interval
        End Get
        Set(ByVal value As Integer)
            _schedule.Interval = value
        End Set
    End Property

    Public Property ProcessPriority() As ProcessPriorityClass
        Get
            Return ProcessPriorityClass.Normal
        End Get
        Set(ByVal value As ProcessPriorityClass)

        End Set
    End Property

#Region " Starting, stopping & running the schedule "

    Private Shared Function VersionFromAppPaths(ByVal as_component As String) As String
        ' The default value of the App Paths key is the executable's path. If the key exists but
        ' has no default value, or there is no such key, the component name itself is passed on.
        Dim ls_path As String = If(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\" & as_component,
                                                  "", as_component), as_component).ToString()
        ' Surrounding quotes are removed so the path can be opened.
        ls_path = ls_path.Trim(CType("""", Char))
        Return VersionFromPath(ls_path)
    End Function

    Private Shared Function VersionFromPath(ByVal as_path As String) As String
        Dim ls_result As String

        Try
            ' This never throws. Failures come back as text starting with "Error", so they appear
            ' in the version log.
            ls_result = FileVersionInfo.GetVersionInfo(as_path).FileVersion
        Catch ex As FileNotFoundException
            ls_result = "Error: File not found (" & as_path & ")"
        Catch ex As Exception
            ls_result = "Error:" & ex.Message
        End Try

        Return ls_result
    End Function

    Private Shared Function VersionFromSubDirectories(ByVal as_component As String, ByVal as_path As String) As List(Of String)
        Dim lo_result As New List(Of String)

        Try
            ' Look at each subdirectory looking for the file...
            For Each ls_directory As String In Directory.GetDirectories(as_path)
                Dim ls_file As String = Path.Combine(ls_directory, as_component)

                If File.Exists(ls_file) Then
                    lo_result.Add(VersionFromPath(ls_file))
                End If
            Next
        Catch ex As Exception
            lo_result.Add("Error:" & ex.Message)
        End Try

        Return lo_result
    End Function

    Private Shared Function VersionFromGAC32(ByVal as_component As String) As List(Of String)
        ' The GAC_32 folder has one subdirectory per installed version, so each version found adds
        ' its own entry.
        Return VersionFromSubDirectories(as_component, "C:\Windows\Microsoft.NET\assembly\GAC_32\" & Path.GetFileNameWithoutExtension(as_component))
    End Function

    Private Sub LogVersions()
        Dim ls_common As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + "\WeldaVan Shared"

        AppObject().GetLogger().WriteLine("Schedule Starting - Schedule ID: " & ScheduleItemID, "scheduleitem_monitoring")
        AppObject().GetLogger().WriteLine("Run ID: " & RunID.ToString, "scheduleitem_monitoring")
        AppObject().GetLogger().WriteLine("Version info", "scheduleitem_monitoring")
        AppObject().GetLogger().WriteLine("ZalbeZa.exe " & VersionFromAppPaths("ZalbeZa.exe"), "scheduleitem_monitoring")
        AppObject().GetLogger().WriteLine("AutomationMonitor.exe " & VersionFromAppPaths("AutomationMonitor.exe"), "scheduleitem_monitoring")
        AppObject().GetLogger().WriteLine("AutomationMonitor.exe " & VersionFromPath(ls_common + "\Automation\Manager\Integration.exe"), "scheduleitem_monitoring")
        For Each ls_version As String In VersionFromGAC32("WeldaVan.Import.dll")
            AppObject().GetLogger().WriteLine("WeldaVan.Import.dll " & ls_version, "scheduleitem_monitoring")
        Next

        For Each ls_version As String In VersionFromGAC32("WeldaVanFramework.dll")
            AppObject().GetLogger().WriteLine("WeldaVanFramework.dll " & ls_version, "scheduleitem_monitoring")
        Next
    End Sub

    ''' <summary>
    ''' Starts running the schedule item, based on the settings of the schedule
    ''' </summary>
    Public Overridable Sub Start()
        Me.AppObject().GetLogger().WriteLine("ScheduleItem.Start Called with a type of: " & ScheduleType().ToString(), LOG_SECTION)

        ' OneOff takes no branch here; one-off runs go through StartOneOffSchedule. Daily and
        ' Recurring block the calling thread in the polling loop until a stop is requested.
        Select Case ScheduleType()
            Case ScheduleType.Disabled
                ' A disabled schedule started as a service disables its own service and reports an
                ' error. It never runs any items.
                If RunningInWindowsService Then
                    AppObject().GetLogger().WriteLine("About to disable the service because it should not be running as a service.", LOG_SECTION)
                    Dim lo_mgr = New ServiceManager()
                    lo_mgr.DisableScheduleService(_schedule.ScheduleId.Value, Nothing)
                    OnError(New InvalidOperationException("A service has been started for a disabled schedule.  The service has been disabled and will now shut down."))
                End If
                ' Do nothing
            Case ScheduleType.Daily, ScheduleType.Recurring
                AppObject().GetLogger().WriteLine("Starting daily or recurring schedule", LOG_SECTION)
                StartRecurringSchedule()
        End Select

    End Sub

    ''' <summary>
    ''' Starts running the schedule item, as a direct user mode,
    ''' regardless of the settings of the schedule
    ''' </summary>
    Public Overridable Sub StartOneOffSchedule()
        StartSchedule()
    End Sub

    Public Overridable Sub StartInWindowsService(ByVal ao_serviceBase As ServiceBase)
        ' We are running as a windows service, switch on a flag to
        ' ensure we get told what is happening.
        RunningInWindowsService = True

        ' Log a reference to the actual windows service.
        io_serviceBase = ao_serviceBase

        Start()
    End Sub

    ''' <summary>
    ''' Starts the integration schedule as a daily/recurring schedule
    ''' </summary>
    Private Sub StartRecurringSchedule()

        Try
            ' il_waited counts 5-second ticks and starts at 17280, a full day (86400 / 5). Because
            ' it starts that high, a recurring schedule can run on the first pass without waiting
            ' one interval after startup.
            AppObject().GetLogger.WriteLine("StartRecurringSchedule.  StopRequested: " & StopRequested & " ib_running: " & ib_running, LOG_SECTION)
            ' The schedule waits every 5 seconds, so count for a full day
            il_waited = 17280

            ' Run once a minute, sleep if not, unless stopped
            Do While Not StopRequested OrElse ib_running
                AppObject().GetLogger().WriteLine("StartRecurringSchedule: Top of the loop.", LOG_SECTION)
                il_waited += 1

                ' Quick reset in our drive
                If il_waited > 2000000000 Then
                    ' After this reset a recurring schedule has to wait a full Interval * 12 ticks
                    ' again before its next cycle.
                    il_waited = 0
                End If

                ' If we are meant to be running, make sure we are!
                ' It's possible that the thread that is meant to be running the
                ' schedule items has died and in which case reset the flags to allow
                ' the schedule to run.
                If ib_running AndAlso (Not (io_runningThread IsNot Nothing AndAlso io_runningThread.IsAlive AndAlso io_runningThread.ThreadState <> System.Threading.ThreadState.Stopped) OrElse io_runningThread.ThreadState = System.Threading.ThreadState.Aborted) Then
                    AppObject().GetLogger.WriteLine("Thread is meant to be running however the running thread is dead.", LOG_SECTION)
                    OnMessage("Schedule is meant to be running however the running thread does not exist. Stopping the service.")
                    ib_running = False
                    StopRequested = True
                    If RunningInWindowsService AndAlso io_serviceBase IsNot Nothing Then
                        io_serviceBase.Stop()
                    End If
                    Exit Sub
                ElseIf ib_running Then
                    AppObject().GetLogger().WriteLine("StartRecurringSchedule: Already running, collect, sleep, continue", LOG_SECTION)
                    GC.Collect()
                    ' While a cycle runs, the loop only waits and collects garbage. The worker
                    ' thread does all of the item processing.
                    Thread.Sleep(5000)
                Else
                    If StopRequested Then Exit Do

                    AppObject().GetLogger().WriteLine("StartRecurringSchedule() - Runs on Day - Monday " & _schedule.RunOnMonday & ", Tuesday: " & _schedule.RunOnTuesday & ", Wednesday: " & _schedule.RunOnWednesday & ", Thursday: " & _schedule.RunOnThursday & ", Friday: " & _schedule.RunOnFriday & ", Saturday: " & _schedule.RunOnSaturday & ", Sunday: " & _schedule.RunOnSunday, LOG_SECTION)

                    Select Case ScheduleType()
                        Case ScheduleType.Daily
                            AppObject().GetLogger().WriteLine("ScheduleType: Daily", LOG_SECTION)
                            If IsExactStartTime() And ScheduleType() = ScheduleType.Daily And il_waited >= 12 Then
                                ' If the start time is right now, then...
                                il_waited = 0
                                StartSchedule()
                            Else

                                AppObject().GetLogger().WriteLine("Not currently due", LOG_SECTION)
                            End If
                        Case ScheduleType.Recurring
                            AppObject().GetLogger().WriteLine("ScheduleType: Recurring", LOG_SECTION)
                            ' Convert any 00:00:00 end times to be end of day..
                            If _schedule.EndTime.HasValue AndAlso _schedule.EndTime.Value.TimeOfDay = TimeSpan.Zero Then
                                ' An end time of 00:00:00 means end of day. Subtracting one second
                                ' and adding one day gives 23:59:59 on the same date. This changes
                                ' _schedule itself, so a later Save stores the converted value.
                                _schedule.EndTime = _schedule.EndTime.Value.AddSeconds(-1).AddDays(1)
                            End If

                            AppObject().GetLogger().WriteLine("StartRecurringSchedule() - StartTime: " & _schedule.StartTime & ", EndTime: " & _schedule.EndTime, LOG_SECTION)

                            AppObject().GetLogger().WriteLine("StartRecurringSchedule() - StartTime: " & _schedule.StartTime & ", EndTime: " & _schedule.EndTime, LOG_SECTION)

                            AppObject().GetLogger().WriteLine("StartRecurringSchedule() - CurrentTime: " & Now(), LOG_SECTION)
                            AppObject().GetLogger().WriteLine("StartRecurringSchedule() - il_waited: " & il_waited & ", interval calc: " & _schedule.Interval * 12, LOG_SECTION)

                            ' Interval is in minutes and the loop ticks about every 5 seconds, so
                            ' Interval * 12 is the tick count for one interval. For example, 15
                            ' minutes needs 180 ticks. Each tick also spends time logging, so real
                            ' spacing is at least this long.
                            If il_waited >= _schedule.Interval * 12 And ScheduleType() = ScheduleType.Recurring Then
                                ' Reset the time waited
                                il_waited = 0

                                ' If the next start time is now or past, then...
                                If IsWithinDateTimeRange() Then
                                    StartSchedule()
                                Else
                                    AppObject().GetLogger().WriteLine("Not within date time range", LOG_SECTION)
                                End If
                            Else
                                AppObject().GetLogger().WriteLine("Not within interval", LOG_SECTION)
                            End If
                        Case Else
                            ' ScheduleType.Disabled
                    End Select

                    If StopRequested Then
                        AppObject().GetLogger().WriteLine("Bottom Stop Requested. About to leave while loop", LOG_SECTION)
                        Exit Do
                    Else
                        AppObject().GetLogger().WriteLine("Bottom Sleep - 5000", LOG_SECTION)
                        ' This sleep, together with the one while running, sets the 5-second tick
                        ' that Interval * 12 and the 17280 day count are based on.
                        Thread.Sleep(5000)
                    End If
                End If
            Loop

            AppObject().GetLogger().WriteLine("StartRecurringSchedule: Out of while loop", LOG_SECTION)

            ' Flags are reset so a later Start can run again. ib_stopRequested is written
            ' directly, which skips the logging in the StopRequested setter.
            If Not ib_running Or StopRequested Then
                AppObject().GetLogger().WriteLine("Resetting flags and calling OnStopRequested", LOG_SECTION)

                ib_stopRequested = False
                ib_running = False
                OnStopRequested()
            End If

        Catch ex As Exception
            AppObject().GetLogger().WriteLine(New ErrorObject(ex).ToString, LOG_SECTION)
            ExceptionManager.HandleError(ex)
        Finally
            ' Set back that things are no longer running. The user can now tell
            ' us to start the schedule running again.
            ib_running = False
        End Try

        AppObject().GetLogger().WriteLine("StartRecurringSchedule.  About to leave.", LOG_SECTION)

    End Sub

    Public ReadOnly Property CurrentlyRunning() As Boolean
        Get
            Return ib_running
        End Get
    End Property

    ''' <summary>
    ''' This builds the BatchIntegrationItems and starts them running.
    ''' </summary>
    Private Sub StartNextScheduleItem()
        ' We have started running
        ib_hasStarted = True

        ' Start running the schedule
        ib_running = True

        ' We really need to start these running on their own thread in the
        ' background now, this time, the schedule will just look after the waiting.
        Dim lo_processingThread As New Thread(New ThreadStart(AddressOf _StartNextScheduleItem))
        ' The worker is STA because SendEmailToStandard, reached at the end of this thread, can
        ' create COM objects and show message boxes.
        lo_processingThread.SetApartmentState(System.Threading.ApartmentState.STA)
        lo_processingThread.Name = "BatchItem Processing Thread"
        lo_processingThread.Start()
    End Sub

    Private Sub _StartNextScheduleItem()
        Dim lo_batchIntegrationItem As BatchIntegrationItem

        Try
            io_runningThread = Thread.CurrentThread
            AppObject().GetLogger().WriteLine("Entering Batch processing thread, there are " & io_itemsToRun.Count & " items to run.", LOG_SECTION)
            AppObject().GetLogger().WriteLine("Stop Requested? " & StopRequested, LOG_SECTION)
            ' Items are taken from the front of the list. A stop request is checked only between
            ' items, so the item currently running always finishes.
            While (io_itemsToRun.Count() > 0) AndAlso Not StopRequested
                ' Clearing the entity before and after each item stops messages and error tags
                ' from carrying the previous item's entity.
                ClearEntity()
                ' The telemetry context is shared, so these properties tag all telemetry until the
                ' next item overwrites them.
                Diagnostics.Telemetry.Value.Context.Properties("ImportItem") = io_itemsToRun(0).GetTitle
                Diagnostics.Telemetry.Value.Context.Properties("ImportItemType") = io_itemsToRun(0).GetType.Name
                Dim ls_rangeSettings As String = io_itemsToRun(0).GetIntegrationItemSettings().GetRangeSettings()
                Dim ls_message As String = "Start Schedule Item: " & io_itemsToRun(0).GetTitle

                If ls_rangeSettings IsNot Nothing Then
                    ls_message &= " - " & ls_rangeSettings
                End If

                ls_message &= " (Still " & io_itemsToRun.Count & " items to process.)"
                OnStatusUpdated(ls_message)

                ' Start running the next schedule item
                lo_batchIntegrationItem = io_itemsToRun(0)
                io_currentItem = lo_batchIntegrationItem
                ' The item is removed before it runs. StartScheduleItem catches its errors, so a
                ' failing item is neither retried nor able to stop the rest of the run.
                If io_itemsToRun.Count > 0 Then io_itemsToRun.RemoveAt(0)

                ' These handlers are attached only while this item runs and are removed straight
                ' after. The Message handler added in LoadBatchItems stays attached, so messages
                ' also go to the Messages buffer.
                AddHandler lo_batchIntegrationItem.Finished, AddressOf HandleBatchItemFinished
                AddHandler lo_batchIntegrationItem.Message, AddressOf HandleBatchItemMessage
                AddHandler lo_batchIntegrationItem.IntegrationError, AddressOf HandleBatchItemIntegrationError
                AddHandler lo_batchIntegrationItem.StatusMessage, AddressOf HandleBatchItemStatusMessage

                ' Blocks until the item's Start returns. The whole batch runs on this one worker
                ' thread.
                StartScheduleItem(lo_batchIntegrationItem)

                RemoveHandler lo_batchIntegrationItem.Finished, AddressOf HandleBatchItemFinished
                RemoveHandler lo_batchIntegrationItem.Message, AddressOf HandleBatchItemMessage
                RemoveHandler lo_batchIntegrationItem.IntegrationError, AddressOf HandleBatchItemIntegrationError
                RemoveHandler lo_batchIntegrationItem.StatusMessage, AddressOf HandleBatchItemStatusMessage

                ClearEntity()
            End While

        Catch ex As Exception
            OnError(ex)
        Finally
            ClearEntity()

            Try
                ' Clears a stop request left over from a schedule that is now Disabled.
                If ScheduleType() = ScheduleType.Disabled Then ib_stopRequested = False

                io_itemsToRun.Clear()
                ' This needs _scheduleRun, which OnScheduleStarted sets. It closes that run with
                ' status "C".
                OnScheduleCompleted()

                SendEmailToStandard(True)
            Catch ex As Exception
                OnError(ex)
            End Try
        End Try

        Try
            If RunningInWindowsService Then
                Select Case ScheduleType()
                    Case ScheduleType.Daily
                        ' On a daily schedule ib_running stays True through this 2-minute sleep.
                        ' IsExactStartTime matches on the minute and the loop polls every 5
                        ' seconds. Stopping while still inside the start minute could let the same
                        ' daily run start again.
                        Thread.Sleep(120000)
                        OnMessage("The daily service has completed.  It will now be stopped ready for restart by the Automation Manager Monitor")
                        StopRequested = True
                        ib_running = False
                        ' This assumes io_serviceBase was supplied through StartInWindowsService.
                        ' Setting RunningInWindowsService alone leaves it Nothing. The resulting
                        ' exception is reported through OnError.
                        io_serviceBase.Stop()
                    Case ScheduleType.Recurring
                        ' Upon finishing the recurring service is stopped ready for restart. This is only
                        ' true for schedules running as windows services, not those in the active/debug mode
                        ' of the service manager - where they just need to keep running all day.

                        ' If not within the commencement hours we will just stop the service
                        ' If past the end of the day we will just shut down.
                        ' While within the days start and end time, we will shut down after each cycle.

                        ' First, get the restart interval from our registry settings...
                        Dim ldt_today As DateTime = Today.AddHours(EndTime.Hour).AddMinutes(EndTime.Minute)
                        ' ldt_today is today's date at EndTime's hour and minute, with seconds
                        ' dropped. An end time of 18:00 gives today at 18:00.
                        Dim lt_diff As TimeSpan

                        AppObject().GetLogger().WriteLine("Time when the schedule finishes today: " & ldt_today.ToString(), LOG_SECTION)

                        ' io_firstScheduleRunStarted holds the 2999 sentinel until
                        ' OnScheduleStarted replaces it with the first real start.
                        lt_diff = Now.Subtract(io_firstScheduleRunStarted)

                        AppObject().GetLogger().WriteLine("Time Since First Start: " & lt_diff.ToString(), LOG_SECTION)

                        Dim lt_restartInterval As TimeSpan = GetRestartInterval()

                        ' A registry "Restart Interval" value in the form hh:mm replaces whatever
                        ' GetRestartInterval returns, including a subclass override. It applies to
                        ' every schedule on the machine.
                        AppObject().GetLogger().WriteLine("Default Restart Interval: " & lt_restartInterval.ToString(), LOG_SECTION)

                        ' Split the string back into it's parts
                        Dim las_split() As String = Split(Registry.GetValue(REGKEY_LOCALMACHINE_INTEGRATION_BASE,
                                                                            "Restart Interval",
                                                                            "N/A"), ":")

                        ' Has our special value been overidden and do we have sensisble values.
                        If las_split.Count() = 2 AndAlso IsNumeric(las_split(0)) AndAlso IsNumeric(las_split(1)) Then
                            ' For example, "01:30" gives 1 hour 30 minutes. A value without
                            ' exactly one colon, or with a non-numeric part, keeps the default.
                            lt_restartInterval = New TimeSpan(CInt(las_split(0)), CInt(las_split(1)), 0)
                            AppObject().GetLogger().WriteLine("Overridden Restart Interval: " & lt_restartInterval.ToString(), LOG_SECTION)
                        End If

                        'If not within commencement hours, we will shut down and wait for a restart
                        If Now.AddMinutes(Interval) > ldt_today Then
                            ' The three branches are checked in order and only one stops the
                            ' service. If none match, the service keeps running and the polling
                            ' loop starts the next cycle.
                            AppObject().GetLogger().WriteLine("The next schedule will be after the next send time")

                            'We will keep sending until this time is over, if the next send would go after this time
                            Do While Today = ld_dateStarted AndAlso Now < ldt_today
                                ' Waits until today's end time, while the date is still the start
                                ' date, before stopping. This keeps the process from stopping, and
                                ' being restarted, inside the day's window. The loop also exits at
                                ' midnight because Today then differs from ld_dateStarted.
                                AppObject().GetLogger().WriteLine("Waiting to close to prevent schedule restarting too soon, sleep.", LOG_SECTION)
                                Threading.Thread.Sleep(60000)
                            Loop

                            OnMessage("The recurring service has completed its daily cycle.  It will now be stopped ready for restart by the Automation Manager Monitor")
                            StopRequested = True
                            ib_running = False
                            io_serviceBase.Stop()

                            ' If past the next start time, we will shut down until tomorrow
                        ElseIf Today > ld_dateStarted Then
                            ' ld_dateStarted is set when the object is created, so this branch
                            ' means the process has run past the date it started on.
                            OnMessage("The recurring service has completed its daily cycle.  It will now be stopped ready for restart by the Automation Manager Monitor")
                            StopRequested = True
                            ib_running = False
                            io_serviceBase.Stop()
                            ' Ensure we have the restart interval. If we have a restart interval, then 
                            ' the service will shut down again after the interval. It will be restarted
                            ' in the monitor window, normally after 30 minutes or so
                        ElseIf lt_diff.CompareTo(lt_restartInterval) >= 0 Then

                            ' lt_diff is measured from the first run in this process. With a
                            ' 3-hour interval and a first run at 09:00, a cycle ending at 12:05
                            ' stops the service, but one ending at 11:55 does not.
                            OnMessage("The recurring service is due for a restart (interval).  It will now be stopped ready for restart by the Automation Manager Monitor")
                            StopRequested = True
                            ib_running = False
                            io_serviceBase.Stop()
                        End If
                End Select
            End If
        Catch ex As Exception
            OnError(ex)
        Finally
            ' Clearing these tells the polling loop the worker has finished, so the next tick can
            ' start another cycle instead of reporting a dead thread.
            ib_running = False
            io_runningThread = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Virtual function to allow for overriding the restart interval
    ''' of the schedule.  Restart interval is always 3 hours unless
    ''' overridden by this function or the registry has a two part value
    ''' where the first two letters on the left are numbers, for example 01:30.
    ''' The first two are hours and the second two the minutes.
    ''' When this is set, then the registry value applies to every schedule service
    ''' on the server.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetRestartInterval() As TimeSpan
        Dim lt_restartInterval As New TimeSpan(3, 0, 0)

        Return lt_restartInterval
    End Function

    Private Sub StartScheduleItem(ByVal ao_batchIntegrationItem As BatchIntegrationItem)

        Try
            Dim dt_startTime As DateTime = Now, dt_finishTime As DateTime
            Dim lt_runtime As TimeSpan

            AppObject().GetLogger().WriteLine("StartScheduleItem: " & ao_batchIntegrationItem.GetTitle() & ", startime=" & dt_startTime.ToLongTimeString(), LOG_SECTION)

            ' Get ready to start
            OnStartingBatchItem(ao_batchIntegrationItem)

            AppObject().GetLogger().WriteLine("StartScheduleItem: calling PreStart", LOG_SECTION)

            ' An item whose Starting handler cancels is skipped; the run goes on with the next.
            If Not ao_batchIntegrationItem.PreStart() Then Return

            AppObject().GetLogger().WriteLine("StartScheduleItem: calling Start", LOG_SECTION)

            ' Start the item
            ao_batchIntegrationItem.Start()

            ' Do after items are finished
            dt_finishTime = Now

            AppObject().GetLogger().WriteLine("StartScheduleItem: start finished: " & dt_finishTime.ToLongTimeString(), LOG_SECTION)

            lt_runtime = dt_finishTime - dt_startTime

            AppObject().GetLogger().WriteLine(ao_batchIntegrationItem.GetTitle() & " completed in " & lt_runtime.ToString(), LOG_SECTION)

            ao_batchIntegrationItem.PostFinish()

            ' Indicate that we have finished running the batch item
            OnBatchItemFinished(ao_batchIntegrationItem)
        Catch ex As Exception
            AppObject().GetLogger().WriteLine("StartScheduleItem: An error occurred.", LOG_SECTION)
            AppObject().GetLogger().WriteLine("StartScheduleItem: " & ex.Message, LOG_SECTION)
            AppObject().GetLogger().WriteLine("StartScheduleItem: " & New ErrorObject(ex).ToString, LOG_SECTION)

            ' Indicate that we have an error
            OnError(ex)
        End Try

    End Sub

    Protected Sub OnStartingBatchItem(ByVal ao_batchItem As BatchIntegrationItem)
        RaiseEvent BatchItemStarting(ao_batchItem, EventArgs.Empty)
    End Sub

    Protected Sub OnBatchItemFinished(ByVal ao_batchItem As BatchIntegrationItem)
        RaiseEvent BatchItemFinished(ao_batchItem, EventArgs.Empty)
    End Sub

    Private Sub HandleBatchItemFinished(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub HandleBatchItemMessage(ByVal sender As Object, ByVal e As MessageEventArgs)
        OnMessage(e)
    End Sub

    Private Sub HandleBatchItemIntegrationError(ByVal sender As Object, ByVal e As ErrorEventArgs)
        OnError(e)
    End Sub

    Private Sub HandleBatchItemStatusMessage(ByVal sender As Object, ByVal e As MessageEventArgs)
        OnMessage(e)
    End Sub

    ''' <summary>
    ''' Starts the integration schedule, works out which schedules to run
    ''' and starts them.
    ''' </summary>
    Private Sub StartSchedule()

        Try
            AppObject().GetLogger.WriteLine("StartSchedule: At the top.", LOG_SECTION)
            OnScheduleStarted()

            ' Load the items to send back in the order they are stored
            AppObject().GetLogger().WriteLine("StartSchedule: About to reconnect framework", LOG_SECTION)

            AppObject().GetLogger().WriteLine("There were " & BatchIntegrationItems.Count() & " items", LOG_SECTION)
            ' Loop around each Batch Integration and then run if active

            For lx_index As Integer = 0 To BatchIntegrationItems.Count - 1
                AppObject().GetLogger().WriteLine("The batch item " & BatchIntegrationItems(lx_index).GetTitle() & ", active=" & BatchIntegrationItems(lx_index).GetIntegrationItemSettings().Active, LOG_SECTION)

                If BatchIntegrationItems(lx_index).GetIntegrationItemSettings().Active Then
                    io_itemsToRun.Add(BatchIntegrationItems(lx_index))
                End If
            Next

            AppObject().GetLogger().WriteLine("StartSchedule: About to Start Next Schedule Item", LOG_SECTION)
            ' Start importing!
            StartNextScheduleItem()

        Catch ex As Exception
            OnError(ex)
            ' Clears the flag in case it was already set, so the polling loop can start the next
            ' cycle rather than watch for a worker that never started.
            ib_running = False
        End Try

    End Sub

#Region " Controling when schedule items run "

    Public Overridable Sub [Stop]()
        ' Only sets the flag. The polling loop sees it within about 5 seconds, and the worker
        ' after the current item finishes.
        ib_stopRequested = True
    End Sub

    Public Overridable Function IsWithinDateTimeRange() As Boolean
        ' Only hour and minute are compared, never the date. A start of 00:00 is open from
        ' midnight. Both bounds are inclusive to the minute. With 08:30 to 17:15, 08:29 is false,
        ' 08:30 and 17:15 are true, and 17:16 is false. A start later than the end never matches,
        ' because nothing wraps past midnight.
        If IsRunningToday() And
            ((Now.Hour = StartTime.Hour And
              Now.Minute >= StartTime.Minute) Or
             Now.Hour > StartTime.Hour Or
             StartTime.TimeOfDay = TimeSpan.Zero) Then
            ' This uses the StartTime and EndTime properties, so an unset time falls back to
            ' their 08:00/18:00 defaults.
            If (Now.Hour = EndTime.Hour And
                Now.Minute <= EndTime.Minute) Or
               (Now.Hour < EndTime.Hour) Or
                    EndTime.TimeOfDay = TimeSpan.Zero Then
                AppObject().GetLogger().WriteLine("IsWithinDateTimeRange() - Returning True", LOG_SECTION)
                Return True
            Else
                AppObject().GetLogger().WriteLine("IsWithinDateTimeRange() - Returning False", LOG_SECTION)
                Return False
            End If
        Else
            AppObject().GetLogger().WriteLine("IsWithinDateTimeRange() - Returning False", LOG_SECTION)
            Return False
        End If
    End Function

    Public Overridable Function IsExactStartTime() As Boolean
        ' This uses the StartTime property, so an unset start time matches at 08:00.
        If IsRunningToday() And StartTime.Hour = Now.Hour And StartTime.Minute = Now.Minute Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overridable Function IsRunningToday() As Boolean
        Return GetRunOnDay(Today.DayOfWeek)
    End Function

    Public Overridable Function GetRunOnDay(ByVal ao_dayOfWeek As DayOfWeek) As Boolean
        Select Case ao_dayOfWeek
            Case DayOfWeek.Monday
                ' Days are stored as 1 or 0. Any other stored value reads as not running.
                Return _schedule.RunOnMonday = 1
            Case DayOfWeek.Tuesday
                Return _schedule.RunOnTuesday = 1
            Case DayOfWeek.Wednesday
                Return _schedule.RunOnWednesday = 1
            Case DayOfWeek.Thursday
                Return _schedule.RunOnThursday = 1
            Case DayOfWeek.Friday
                Return _schedule.RunOnFriday = 1
            Case DayOfWeek.Saturday
                Return _schedule.RunOnSaturday = 1
            Case DayOfWeek.Sunday
                Return _schedule.RunOnSunday = 1
            Case Else
                Return False
        End Select
    End Function

    Public Overridable Sub SetRunOnDay(ByVal ao_dayOfWeek As DayOfWeek, ByVal ab_run As Boolean)
        Select Case ao_dayOfWeek
            Case DayOfWeek.Monday
                _schedule.RunOnMonday = IIf(ab_run, 1, 0)
            Case DayOfWeek.Tuesday
                _schedule.RunOnTuesday = IIf(ab_run, 1, 0)
            Case DayOfWeek.Wednesday
                _schedule.RunOnWednesday = IIf(ab_run, 1, 0)
            Case DayOfWeek.Thursday
                _schedule.RunOnThursday = IIf(ab_run, 1, 0)
            Case DayOfWeek.Friday
                _schedule.RunOnFriday = IIf(ab_run, 1, 0)
            Case DayOfWeek.Saturday
                _schedule.RunOnSaturday = IIf(ab_run, 1, 0)
            Case DayOfWeek.Sunday
                _schedule.RunOnSunday = IIf(ab_run, 1, 0)
        End Select
    End Sub

    ''' <summary>
    ''' When the schedule is a oneoff integration and runs to retrieve failed messages
    ''' only, the schedule runs as its own separate process under the PSIntegrationMonitor
    ''' </summary>
    <Obsolete("The schedule is always allowed to run as a schedule"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> Public Property RunAsService() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Overridable Function GetRequiredExtensionName(ByVal ao_module As Database.ConnectionModule) As String
        Return AppObject().GetPsSystem().GetExtensionID(OperatingCompany, ao_module)
    End Function

#End Region

#End Region

#Region " Properties "

    ''' <summary>
    ''' The integer ID for this schedule
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property ScheduleItemID() As String
        Get
            Return CStr(_schedule.ScheduleId.Value)
        End Get
    End Property

    ReadOnly Property RunID() As Long
        Get
            Return _scheduleRun.ScheduleRunId.Value
        End Get
    End Property


    Public Property CatalogueCode() As String
        Get
            Return is_catalogueCode
        End Get
        Set(ByVal value As String)
            is_catalogueCode = value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            Return _schedule.DisplayName
        End Get
        Set(ByVal value As String)
            _schedule.DisplayName = value
        End Set
    End Property

    Public Property OperatingCompany() As String
        Get
            Return _schedule.OperatingCompanyCode
        End Get
        Set(ByVal value As String)
            _schedule.OperatingCompanyCode = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the integration extension manager for use by the integration item.
    ''' </summary>
    ''' <param name="ao_manager"></param>
    Public Sub SetIntegrationExtensionManager(ByVal ao_manager As Extensibility.ExtensionFactory)
        io_integrationExtentionManager = ao_manager
    End Sub

#End Region

#Region " Private Functions "

    Private Shared Function ConvertBooleanToBit(ByVal ab_value As Boolean) As Integer
        If ab_value Then
            Return 1
        Else
            Return 0
        End If
    End Function

#End Region

#Region " Database Functions "

    ''' <summary>
    ''' Saves all of the relevent settings to the database.
    ''' </summary>
    Public Overridable Sub SaveSettings()

        'Save each batch item
        For Each Item As BatchIntegrationItem In BatchIntegrationItems()
            If Not Item.GetIntegrationItemSettings() Is Nothing Then
                ' Item settings are saved before the schedule itself.
                Item.GetIntegrationItemSettings().SaveSettings()
            End If
        Next

        Save(True)

    End Sub

    Public ReadOnly Property GetSettingsProfile() As SettingsProfile
        Get
            Return io_settingsProfile
        End Get
    End Property

    ''' <summary>
    ''' Saves the settings for the schedule
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Save(ByVal autocommit As Boolean) As Integer
        _appObject.ODataHelper.PostRequest(Of AutomationSchedule)("AutomationSchedules", _schedule)

        ' Start and end times are also written as short time strings, in the current culture's
        ' format. Arguments fill the ? placeholders by position, so their order must match the
        ' SQL. Both times must have a value or .Value throws.
        Dim ls_updateSQL = "UPDATE dba.int_schedule SET starttime = ?, endtime = ? where scheduleid = ?"
        _appObject.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery(ls_updateSQL,
             _schedule.StartTime.Value.ToShortTimeString(),
             _schedule.EndTime.Value.ToShortTimeString(),
             _schedule.ScheduleId)

        Return 1
    End Function

    ''' <summary>
    ''' Loads the settings from the service layer.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub LoadSettings()
        'initialise the settings

    End Sub

#End Region

#Region " Visual Functions "

    Public Overridable Function GetVisualComponent() As IntegrationScheduleControl
        If io_visualControl Is Nothing Then
            ' Built once and reused; Reset and Dispose release it.
            io_visualControl = GetNewVisualComponent()
            io_visualControl.SetScheduleItem(Me)
        End If
        Return io_visualControl
    End Function

#End Region

#Region " BatchIntegrationItems "

    ''' <summary>
    ''' Gets all the batch integration items that could be used in this
    ''' Integration schedule item.  They are initialised in the order that they
    ''' will be loaded into the database and will automatically load any states
    ''' from previous settings in the database.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BatchIntegrationItems() As List(Of BatchIntegrationItem)
        Get
            If io_batchIntegrationItems Is Nothing Then LoadBatchItems()
            Return io_batchIntegrationItems
        End Get
    End Property

    Protected Sub LoadBatchItems()
        Dim lo_excludedBatchItems As List(Of String)

        ' Skipped while running, so the list is never replaced while the worker is reading it.
        ' GetAvailableBatchItems is called each time because its result can change.
        If Not ib_running Then
            ' We call GetAvailableBatchItems on each call to this function
            ' as the return value may change depending on which of the objects are
            ' in use - for example when sending quotes we need to return things
            ' depending on the available modules - and SQL is called to work this out.
            lo_excludedBatchItems = GetExcludedBatchItems()
            io_batchIntegrationItems = GetAvailableBatchItems()

            ' Exclude the excluded items
            Dim lo_removeItems As New List(Of BatchIntegrationItem)

            For Each lo_item In io_batchIntegrationItems
                ' Exclusion names take the form AssemblyName.Title. For example, an item titled
                ' "Orders" in assembly "MyImport" is matched as "MyImport.Orders".
                Dim ls_itemName As String = lo_item.GetType.Assembly.GetName.Name & "." & lo_item.GetTitle

                ' Only items that are kept get an InstanceId, Initialise and the message handler.
                If lo_excludedBatchItems.Contains(ls_itemName) Then
                    lo_removeItems.Add(lo_item)
                Else
                    lo_item.InstanceId = ScheduleItemID()
                    lo_item.Initialise(Me)
                    AddHandler lo_item.Message, AddressOf BatchItemMessageHandler
                End If
            Next

            ' Remove excluded items from the processing list
            For Each lo_item In lo_removeItems
                io_batchIntegrationItems.Remove(lo_item)
            Next
        End If
    End Sub

    Private Sub BatchItemMessageHandler(ByVal sender As Object, ByVal e As MessageEventArgs)
        AddMessage(vbNewLine & vbNewLine & e.Message)
    End Sub

#End Region

    Public ReadOnly Property IntegrationExtensionManager() As Extensibility.ExtensionFactory
        Get
            Return io_integrationExtentionManager
        End Get
    End Property

#Region " Extending the integration schedule item "

    Public Overridable Sub Initialise()
        LoadBatchItems()
    End Sub

    Public Overridable Function GetNewVisualComponent() As IntegrationScheduleControl
        Return New IntegrationScheduleControl()
    End Function

#End Region

#Region " Monitoring Schedule Item Progress "

    Public Property StopRequested() As Boolean
        Get
            Return ib_stopRequested
        End Get
        Set(ByVal value As Boolean)
            ' Every change is logged, including changes made from the worker thread and from
            ' service stops.
            AppObject().GetLogger().WriteLine("Schedule Stop Required currently: " & ib_stopRequested & ", and is being set to: " & value)
            ib_stopRequested = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return IIf(ScheduleItemID Is Nothing, "New Schedule", Me.ScheduleItemID)
    End Function
#End Region

    Public Sub Reset()
        If Not io_batchIntegrationItems Is Nothing Then
            For Each Item As BatchIntegrationItem In io_batchIntegrationItems
                If Not Item Is Nothing Then Item.Dispose()
            Next
        End If
        io_batchIntegrationItems = Nothing

        If Not io_visualControl Is Nothing Then io_visualControl.Dispose()
        io_visualControl = Nothing

        If Not io_scheduleSettingsControl Is Nothing Then io_scheduleSettingsControl.Dispose()
        io_scheduleSettingsControl = Nothing

        'Remove each batch item
        If Not io_itemsToRun Is Nothing Then
            For Each Item As BatchIntegrationItem In io_itemsToRun
                If Not Item Is Nothing Then Item.Dispose()
            Next
        End If
        ' Items are disposed rather than reused. BatchIntegrationItems rebuilds them lazily on
        ' next access.
        io_itemsToRun = New List(Of BatchIntegrationItem)

        GC.Collect()
    End Sub

#Region " Event Raising "

    Protected Sub OnScheduleCompleted()
        ' Close out
        _scheduleRun.End = Now
        ' Marks the run as complete, which closes the "A" status set when the run started.
        _scheduleRun.Status = "C"
        _appObject.ODataHelper.PostRequest(Of AutomationScheduleRun)("AutomationScheduleRuns", _scheduleRun)

        AppObject().GetLogger().WriteLine("Integration schedule ended at " & Format(Now, "yyyy-MM-dd HH:mm:ss.fff"), LOG_SECTION)

        ClearEntity()

        RaiseEvent ScheduleCompleted(Me, New EventArgs())
    End Sub

    Protected Sub OnScheduleStarted()
        ' Only the earliest start is kept, because the sentinel is later than any real time. The
        ' restart interval is measured from this value.
        If io_firstScheduleRunStarted > Now Then io_firstScheduleRunStarted = Now
        Dim version As Object
        Try
            ' If the registry read throws, the version comes from the file version of the shared
            ' Integration.exe instead.
            version = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\WOW6432Node\Microsoft\Windows\CurrentVersion\Uninstall\{5884A665-B68B-45E0-BCF4-43CC6FFF1919}",
                                         "DisplayVersion", "Unknown")
        Catch ex As Exception
            version = FileVersionInfo.GetVersionInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "WeldaVan Shared\Automation\Manager\Integration.exe")).FileVersion
        End Try

        Dim lo_scheduleRun As New AutomationScheduleRun() With {
            .ScheduleId = CInt(ScheduleItemID()),
            .Start = Now(),
            .Status = "A",
            .MachineName = My.Computer.Name,
            .WindowsUser = My.User.Name(),
            .AutomationManagerVersion = version.ToString()
        }
        ' The posted run is replaced by the server's response so that RunID has the
        ' server-assigned id. It starts with status "A".
        lo_scheduleRun = _appObject.ODataHelper.PostRequest(Of AutomationScheduleRun)("AutomationScheduleRuns", lo_scheduleRun)
        _scheduleRun = lo_scheduleRun

        Try
            ' Version logging is best effort. Any failure here, including a missing App Paths key,
            ' is written to the log and does not stop the schedule.
            LogVersions()
        Catch ex As Exception
            AppObject().GetLogger().WriteLine("Error logging version info: " & ex.Message, "scheduleitem_monitoring")
        End Try
        AppObject().GetLogger().WriteLine("Integration schedule starting at " & Format(Now, "yyyy-MM-dd HH:mm:ss.fff"), LOG_SECTION)
        RaiseEvent ScheduleStarted(Me, New EventArgs())
    End Sub

    Protected Sub OnMessage(ByVal ls_message As String)
        OnMessage(New MessageEventArgs(ls_message))
    End Sub

    Protected Sub OnMessage(ByVal e As MessageEventArgs)
        AppObject().GetLogger().WriteLine("Integration Message: " & e.Message, LOG_SECTION)
        If SaveMessages Then LogMessage("I", e.Message)
        RaiseEvent Message(Me, e)
    End Sub

    Private Sub LogMessage(ByVal type As String, ByVal message As String)
        Dim lo_importItem As Object = Nothing
        If (Not io_currentItem Is Nothing) Then
            Try
                lo_importItem = io_currentItem.GetTitle()
            Catch ex As Exception
                Dim failureException As Exception = New ApplicationException("Error getting import item title: " & ex.ToString())
                Diagnostics.Telemetry.Value.TrackException(failureException)
            End Try
        End If
        Try
            ' -1 marks a schedule or run id that could not be read, so the message can still be
            ' posted.
            Dim scheduleId As Integer = -1
            Dim scheduleRunId As Integer = -1
            If Not _schedule Is Nothing Then
                Try
                    scheduleId = CInt(ScheduleItemID)
                Catch ex As Exception
                End Try

                Try
                    scheduleRunId = _scheduleRun.ScheduleRunId.Value
                Catch ex As Exception
                End Try
            End If
            Dim lo_autoMessage As New AutomationMessage() With {
                .ScheduleId = scheduleId,
                .ScheduleRunId = scheduleRunId,
                .Type = type,
                .Text = message,
                .ImportItem = lo_importItem,
                .EntityType = _activeEntity,
                .EntityId = _activeEntityId
            }
            Try
                _appObject.ODataHelper.PostRequest(Of AutomationMessage)("AutomationMessages", lo_autoMessage)
            Catch ex As WebException
                ' On a 400 response, the message is posted again without ImportItem, EntityType
                ' and EntityId. Any other status code goes unposted. A WebException with no
                ' response fails here and is handled by the outer catch.
                If CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.BadRequest Then
                    lo_autoMessage.ImportItem = Nothing
                    lo_autoMessage.EntityType = Nothing
                    lo_autoMessage.EntityId = Nothing
                    _appObject.ODataHelper.PostRequest(Of AutomationMessage)("AutomationMessages", lo_autoMessage)
                End If
            End Try

        Catch ex As Exception
            ' Logging never throws. A logging failure is only reported to telemetry.
            Try
                Dim failureException As Exception = New ApplicationException("Error logging message: " & ex.ToString())
                Diagnostics.Telemetry.Value.TrackException(failureException)
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    Protected Sub OnError(ByVal ex As Exception)
        OnError(New ErrorObject(ex))
    End Sub

    Protected Sub OnError(ByVal ex As ErrorObject)
        OnError(New ErrorEventArgs(ex))
    End Sub

    Protected Sub OnError(ByVal e As ErrorEventArgs)

        AppObject().GetLogger().WriteLine("Integration Error: " & e.ErrorObject.ToString(), LOG_SECTION)

        If (SaveErrors()) Then
            Dim lo_type As String = "E"
            Dim ls_details As String = e.ErrorObject.ToString()
            ' Duplicate primary key errors are stored as warnings ("W") instead of errors ("E").
            If (ls_details.Contains("Primary key for table") AndAlso ls_details.Contains("is not unique")) Then
                lo_type = "W"
            End If
            LogMessage(lo_type, ls_details)
        End If

        Dim lo_tags As Dictionary(Of String, String) = Nothing
        ' Tags are sent only when both the entity type and the entity id are set.
        If Not _activeEntity Is Nothing AndAlso Not _activeEntityId Is Nothing Then
            lo_tags = New Dictionary(Of String, String)
            lo_tags.Add("Entity", _activeEntity)
            lo_tags.Add("EntityId", _activeEntityId.ToString())
        End If

        ' Log caught/serious errors
        Dim failureException As Exception = New ApplicationException(e.ErrorObject.ToString())
        ' Telemetry always receives the error, whatever SaveErrors says.
        Diagnostics.Telemetry.Value.TrackException(failureException, lo_tags)

        RaiseEvent IntegrationError(Me, e)
    End Sub

    Protected Sub OnStatusUpdated(ByVal ls_message As String)
        OnStatusUpdated(New MessageEventArgs(ls_message))
    End Sub

    Protected Sub OnStatusUpdated(ByVal e As MessageEventArgs)
        AppObject().GetLogger().WriteLine("Status Message: " & e.Message, LOG_SECTION)
        If SaveStatusChanges Then LogMessage("S", e.Message)
        RaiseEvent StatusMessage(Me, e)
    End Sub

    ''' <summary>
    ''' Sets the order confirmation core failure for the quote ID, filling in the COREFAILURE: (Message ID) on hold code
    ''' </summary>
    ''' <param name="quoteId"></param>
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Public Sub HandleOrderConfirmationFailure(ByVal quoteId As Integer, ByVal ex As Exception)
        HandleOrderConfirmationFailure(quoteId, ex.ToString())
    End Sub

    Public Sub HandleOrderConfirmationFailure(ByVal quoteId As Integer, ByVal message As String)
        Dim lo_savedMessage As New AutomationMessage() With {
                .ScheduleId = CInt(ScheduleItemID()),
                .ScheduleRunId = CInt(RunID()),
                .Type = "E",
                .Text = message
            }

        ' The message is posted first because its server-assigned MessageId goes into the quote's
        ' on-hold code. For example, id 42 gives "COREFAILURE: 42". This needs a current run,
        ' because RunID reads _scheduleRun.
        lo_savedMessage = _appObject.ODataHelper.PostRequest(Of AutomationMessage)("AutomationMessages", lo_savedMessage)

        'Set the on hold code against that quote for order confirmation COREFAILURE!!!
        Dim lo_patch As New QuoteCoreFailurePatch
        lo_patch.PlugInOnHold = "COREFAILURE: " & lo_savedMessage.MessageId
        AppObject.ODataHelper.PatchRequest(Of QuoteCoreFailurePatch)("Quotes", quoteId, lo_patch)

    End Sub

    Private Class QuoteCoreFailurePatch
        Public Property PlugInOnHold As String
    End Class

    Protected Sub OnStopRequested()
        RaiseEvent RecurringScheduleFinished(Me, New EventArgs())
    End Sub

    Public Sub SendEmailToStandard(ByVal ab_skipIfNotSetup As Boolean)
        Dim ls_supportEmailAddress As String = ""

        If ls_supportEmailAddress.Trim() = "" Then
            If Not ab_skipIfNotSetup Then
                MsgBox("The standard support email address has not been setup")
                SendEmailToOther()
            End If
        Else
            SendEmail(ls_supportEmailAddress, ab_skipIfNotSetup)
        End If
    End Sub

    Public Sub SendEmailToOther()
        Dim ls_otherEmailAddress As String = InputBox("Please enter the email address you wish to send the errors to:", My.Application.Info.ProductName, AppObject().GetPsSystem().GetSystemOption("support email address"))

        If ls_otherEmailAddress.Trim() <> "" Then
            SendEmail(ls_otherEmailAddress, False)
        End If
    End Sub

    Public Sub SendEmail(ByVal as_emailAddress As String, ByVal ab_supressConfirmationMessage As Boolean)
        Try
            Dim lo_outlook As Object = CreateObject("PSCRMOItem.Integration")
            Dim ll_return As Long

            lo_outlook.CreateItem(0)
            lo_outlook.AddRecipient(as_emailAddress)
            lo_outlook.SetBodyFormat(1)
            lo_outlook.SetSubject("WeldaVan Import Results")
            lo_outlook.SetBody(2, Messages)
            ll_return = lo_outlook.SendItem()

            If Not ab_supressConfirmationMessage Then MsgBox("Email successfully sent to " & as_emailAddress, , My.Application.Info.ProductName)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

#End Region

    Public Function GetVisualSettingsControl() As ScheduleSettingsControl
        If io_scheduleSettingsControl Is Nothing Then
            io_scheduleSettingsControl = GetNewVisualSettingsControl()
            io_scheduleSettingsControl.SetScheduleItem(Me)
        End If
        Return io_scheduleSettingsControl
    End Function

    Public Overridable Function GetNewVisualSettingsControl() As ScheduleSettingsControl
        Return New ScheduleSettingsControl()
    End Function

    Public Overridable ReadOnly Property SaveErrors As Boolean
        Get
            ' Only the registry string "0" turns this off. A missing value or any other value
            ' leaves it on.
            Return IIf(Registry.GetValue(REGKEY_LOCALMACHINE_INTEGRATION_BASE, "SaveErrors", "1") = "0", False, True)
        End Get
    End Property

    Public Overridable ReadOnly Property SaveMessages As Boolean
        Get
            Return IIf(Registry.GetValue(REGKEY_LOCALMACHINE_INTEGRATION_BASE, "SaveMessages", "1") = "0", False, True)
        End Get
    End Property

    Public Overridable ReadOnly Property SaveStatusChanges As Boolean
        Get
            Return IIf(Registry.GetValue(REGKEY_LOCALMACHINE_INTEGRATION_BASE, "SaveStatusChanges", "1") = "0", False, True)
        End Get
    End Property

    Private disposedValue As Boolean = False ' To detect redundant calls
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base class is disposed first. io_stringBuilder is released even when not disposing,
        ' and later calls do nothing.
        MyBase.Dispose(disposing)
        If Not Me.disposedValue Then
            If disposing Then
                If Not io_batchIntegrationItems Is Nothing Then
                    For Each Item As BatchIntegrationItem In io_batchIntegrationItems
                        If Not Item Is Nothing Then Item.Dispose()
                    Next
                End If
                io_batchIntegrationItems = Nothing

                'Remove each batch item
                If Not io_itemsToRun Is Nothing Then
                    For Each Item As BatchIntegrationItem In io_itemsToRun
                        If Not Item Is Nothing Then Item.Dispose()
                    Next
                End If
                io_itemsToRun = Nothing

                If Not io_scheduleSettingsControl Is Nothing Then io_scheduleSettingsControl.Dispose()
                io_scheduleSettingsControl = Nothing

                If Not io_visualControl Is Nothing Then io_visualControl.Dispose()
                io_visualControl = Nothing

                If Not io_settingsProfile Is Nothing Then io_settingsProfile.Dispose()
                io_settingsProfile = Nothing
            End If
            io_stringBuilder = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region "Telemetry"

    Public Sub InitialiseTelemetry()
        Diagnostics.InitTelemetry("AutomationManager", CInt(AppObject.GetProfile()), AppObject.GetPublisher())

        Diagnostics.Telemetry.Value.Context.Properties("ExcutingAssemblyVersion") = FileVersionInfo.GetVersionInfo(MyBase.GetType.Assembly.Location).FileVersion
        Diagnostics.Telemetry.Value.Context.Properties("ExcutingAssembly") = MyBase.GetType.Assembly.FullName
    End Sub

#End Region

#Region "Data loading transparency"
    ''' <summary>
    ''' Set that we are loading a particular data entity
    ''' Helps many objects to work
    ''' </summary>
    ''' <param name="entityType"></param>
    ''' <param name="entityId"></param>
    ''' <remarks></remarks>
    Public Sub SetEntity(ByVal entityType As String, ByVal entityId As String)
        _activeEntity = entityType
        _activeEntityId = entityId
    End Sub

    Public Sub SetEntity(ByVal entity As KeyValuePair(Of String, String))
        SetEntity(entity.Key, entity.Value)
    End Sub

    Public Function GetEntity() As KeyValuePair(Of String, String)
        Dim lo_entity As KeyValuePair(Of String, String) = New KeyValuePair(Of String, String)(_activeEntity, _activeEntityId)
        Return lo_entity
    End Function

    Public Sub ClearEntity()
        SetEntity(Nothing, Nothing)
    End Sub

#End Region

End Class
