' Bridges script running in the embedded Chromium browser and the host's window manager. Window
' title, icon, close, record-id and event calls are routed to the window found by its numeric id.
' Pending asynchronous calls are matched by integer id: ResolveCallback stores an (error, result)
' pair and wakes any waiters, and AwaitCallback blocks on a ManualResetEvent until that pair
' exists. Both callback dictionaries are shared across threads and are only touched under
' callbackLock.
Imports System.Threading
Imports Newtonsoft.Json
Imports CefSharp
Imports CefSharp.WinForms

Namespace CrmCore.Cef.Browser
Public Class AppHostConfig
    Public Property Token As String
    Public Property Environment As String
    Public Property UserId As String
    Public Property Version As String
End Class

Public Class AppHostChannel
    Public Class ApplicationEvent
        Public Property WindowId As Integer
        Public Property EventId As String
        Public Property Properties As Dictionary(Of String, Object)
    End Class

    ''' <summary>
    ''' Maps a callback id to its (error, result) pair; nothing here removes entries, so a later
    ''' AwaitCallback for the same id returns at once.
    ''' </summary>
    Private completedCallbacks As New Dictionary(Of Integer, Tuple(Of Object, Object))()
    ''' <summary>
    ''' Each waiting AwaitCallback call adds its own event, so several callers can wait on one id.
    ''' </summary>
    Private waitingCallbacks As New Dictionary(Of Integer, List(Of ManualResetEvent))()
    Private ReadOnly callbackLock As New Object()
    Private browser As ChromiumWebBrowser

    Public Sub New(ByVal manager As WebWindowManager, ByVal browser As ChromiumWebBrowser)
        Me.Manager = manager
        Me.browser = browser
    End Sub

    Public Property Config As AppHostConfig
    Public Property Manager As WebWindowManager

    Public Event AppReady As EventHandler

    Public Sub Ready()
        RaiseEvent AppReady(Me, EventArgs.Empty)
    End Sub

    Public Sub ResolveCallback(ByVal id As Integer, Optional ByVal [error] As Object = Nothing, Optional ByVal result As Object = Nothing)
        SyncLock callbackLock
            ' Dictionary.Add throws if the same id is resolved twice.
            completedCallbacks.Add(id, New Tuple(Of Object, Object)([error], result))

            If waitingCallbacks.ContainsKey(id) Then
                For Each resetEvent In waitingCallbacks(id)
                    resetEvent.[Set]()
                Next
            End If
        End SyncLock
    End Sub

    Private Function IsCompleted(ByVal id As Integer) As Boolean
        SyncLock callbackLock
            Return completedCallbacks.ContainsKey(id)
        End SyncLock
    End Function

    Public Sub WindowTitleChanged(ByVal id As Integer, ByVal title As String)
        Manager.GetWindowById(id).Title = title
    End Sub

    Public Sub WindowIconChanged(ByVal id As Integer, ByVal icon As String)
        Manager.GetWindowById(id).Icon = icon
    End Sub

    Public Sub CloseWindow(ByVal id As Integer)
        Manager.GetWindowById(id).RequestClose()
    End Sub

    Public Sub NewRecordCreated(ByVal sender As Object, ByVal evt As RecordCreatedEventArgs)
        ' DetailWindowId arrives as a string; a non-numeric value makes Integer.Parse throw before
        ' any window is looked up.
        Manager.GetWindowById(Integer.Parse(evt.DetailWindowId)).RequestSetRecordId(evt)
    End Sub

    Public Function [RaiseEvent](ByVal e As Dictionary(Of String, Object)) As String
        Dim evt As ApplicationEvent = New ApplicationEvent()
        ' The dictionary must contain EventId, Properties and WindowId, or the indexer throws
        ' KeyNotFoundException.
        evt.EventId = e("EventId").ToString()
        evt.Properties = e("Properties")
        evt.WindowId = CType(e("WindowId"), Integer)

        Manager.GetWindowById(evt.WindowId).TriggerEvent(evt)

        Return JsonConvert.SerializeObject(evt)
    End Function

    Public Event ShowSearchPopup As EventHandler(Of ShowSearchEventArgs)

    Public Function ShowSearch(ByVal objectType As String) As String
        Dim args = New ShowSearchEventArgs(objectType)
        ' Handlers run synchronously and are expected to fill args.ObjectId before control returns
        ' here; with no handler, the constructor's value is returned.
        RaiseEvent ShowSearchPopup(browser, args)

        Return args.ObjectId
    End Function

    Public Async Function AwaitCallback(ByVal id As Integer) As Task(Of Object)
        If Not IsCompleted(id) Then
            Using resetEvent = New ManualResetEvent(False)
                SyncLock callbackLock
                    If Not waitingCallbacks.ContainsKey(id) Then
                        waitingCallbacks.Add(id, New List(Of ManualResetEvent)())
                    End If
                    ' The event is registered before the wait starts, so a ResolveCallback that
                    ' runs from this point on will find it and signal it.
                    waitingCallbacks(id).Add(resetEvent)
                End SyncLock
                Await Task.Run(Sub()
                                   ' Checking again covers a result that was stored between the
                                   ' first IsCompleted check and the registration above, which
                                   ' would otherwise leave WaitOne blocked with no later Set.
                                   If Not IsCompleted(id) Then
                                       resetEvent.WaitOne()
                                   End If
                               End Sub)
                SyncLock callbackLock
                    waitingCallbacks(id).Remove(resetEvent)

                    If waitingCallbacks(id).Count = 0 Then
                        waitingCallbacks.Remove(id)
                    End If
                End SyncLock
            End Using
        End If

        Dim callback As Tuple(Of Object, Object)
        SyncLock callbackLock
            callback = completedCallbacks(id)
        End SyncLock

        ' A non-Nothing error in the stored pair is thrown as a JavascriptException instead of
        ' being returned, so a result is only returned when the error is Nothing.
        If Not callback.Item1 Is Nothing Then
            Throw New JavascriptException(callback.Item1)
        End If

        Return callback.Item2
    End Function
End Class
End Namespace
