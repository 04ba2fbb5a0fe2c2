' Stands in for the extensibility event manager: each call goes to the manager given to
' SetCrmEventManager and is skipped while none is set. Firing is queued rather than run inline.
' FireEvent appends a freeze toggle and then the event to a single chain of task continuations, so
' events run one after another on the thread pool in the order they were fired. An exception from
' the manager is logged and sent to telemetry instead of reaching the caller.
Imports WeldaVan.Extensibility
Imports WeldaVan.Configuration.Diagnostics

Friend Class CrmEventManagerProxy
    Implements WeldaVan.Extensibility.CrmEventManager

    Private _manager As CrmEventManager
    Private ReadOnly _queueLock As New Object()
    ''' <summary>
    ''' Tail of the continuation chain; it starts as an already completed task, so the first queued
    ''' step can run at once.
    ''' </summary>
    Private _pending As Task = Task.FromResult(0)
    Friend Sub SetCrmEventManager(manager As CrmEventManager)
        _manager = manager
    End Sub

    ''' <summary>
    ''' Appends the event to the chain; its only caller holds _queueLock, so two FireEvent calls
    ''' cannot interleave their appends. _manager is read when the step runs, not when it is queued.
    ''' </summary>
    Private Sub FireEventAsync(e As CrmEventArgs)
        _pending = _pending.ContinueWith(Sub(t)
                     SyncLock Me
                         Try
                             If _manager Is Nothing Then
                                 Exit Sub
                             End If
                             _manager.FireEvent(e)
                         Catch ex As Exception
                             App.SharedInstance.GetLogger().WriteLine("Exception while firing event: " & e.EventType.ToString())
                             App.SharedInstance.GetLogger().WriteLine("StackTrace: " & ex.ToString())
                             Telemetry.Value.TrackException(ex)
                         End Try
                     End SyncLock
                 End Sub, TaskScheduler.Default)
    End Sub

    Private Sub RegisterEventProcessor(evtProcType As Type, internalName As String) Implements CrmEventManager.RegisterEventProcessor
        If _manager IsNot Nothing Then _manager.RegisterEventProcessor(evtProcType, internalName)
    End Sub

    Private Sub RegisterEventProcessor(evtProcType As Type) Implements CrmEventManager.RegisterEventProcessor
        If _manager IsNot Nothing Then _manager.RegisterEventProcessor(evtProcType)
    End Sub

    Public Sub FireEvent(e As CrmEventArgs) Implements CrmEventManager.FireEvent
        FireEvent(e, True)
    End Sub

    Public Sub FireEvent(e As CrmEventArgs, enable_freeze As Boolean) Implements CrmEventManager.FireEvent
        ' Holding the lock around both appends keeps each event's freeze toggle directly before
        ' that event in the chain.
        SyncLock _queueLock
            _pending = _pending.ContinueWith(Sub(t)
                                                 SyncLock Me
                                                     ToggleFreeze(enable_freeze)
                                                 End SyncLock
                                             End Sub, TaskScheduler.Default)
            FireEventAsync(e)
        End SyncLock
    End Sub

    Public Sub FreezeEventProcessor(eventProcessorType As Type) Implements CrmEventManager.FreezeEventProcessor
        If _manager IsNot Nothing Then _manager.FreezeEventProcessor(eventProcessorType)
    End Sub

    Public Sub UnfreezeEventProcessor(eventProcessorType As Type) Implements CrmEventManager.UnfreezeEventProcessor
        If _manager IsNot Nothing Then _manager.UnfreezeEventProcessor(eventProcessorType)
    End Sub

    Public Sub UnregisterEventProcessor(eventProcessorType As Type) Implements CrmEventManager.UnregisterEventProcessor
        If _manager IsNot Nothing Then _manager.UnregisterEventProcessor(eventProcessorType)
    End Sub

    Private Sub ToggleFreeze(flag As Boolean) Implements CrmEventManager.ToggleFreeze
        If _manager IsNot Nothing Then _manager.ToggleFreeze(flag)
    End Sub

    Public Function GetEventHandlerCollection() As CrmEventHandlerCollection Implements CrmEventManager.GetEventHandlerCollection
        If _manager IsNot Nothing Then
            Return _manager.GetEventHandlerCollection()
        Else
            ' Nothing while no manager has been set.
            Return Nothing
        End If
    End Function

End Class
