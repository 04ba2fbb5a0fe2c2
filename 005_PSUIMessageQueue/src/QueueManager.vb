Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
''' <summary>
''' Requests sit in two FIFO queues that share one lock. DeQueue empties the send queue before the
''' post queue and reports the result through the registry.
''' </summary>
Public Class QueueManager
    ' The declare function definition for PostMessage.
    '
    ' The VB.NET signature differs from the C version for several 
    ' reasons. Primarily, handle in the C version is defined as an 
    ' unsigned integer, not as an IntPtr. For the purposes of this 
    ' example, we chose to pass the handles as IntPtrs and avoid 
    ' changing their declared type in the call. 
    '
    ' This function posts messages to an application's message queue
    ' without blocking.
    '
    ' Args:
    '     hwnd: Handle to the window whose window procedure is to 
    '           receive the message.
    '     wMsg: Specifies the message to be sent.
    '    wParam: Specifies additional message-specific information.
    '    lParam: Specifies additional message-specific information.
    '
    ' Returns:
    '    If the function succeeds, the return value is nonzero.
    '    If the function fails, the return value is zero.

    Private Declare Function PostMessage Lib "user32.dll" Alias _
    "PostMessageA" _
        (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
        ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr
    ' As above but this will wait for a reply.
    Private Declare Function SendMessage Lib "user32.dll" Alias _
    "SendMessageA" _
        (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
        ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr

    Private io_postActionQueue As New Queue(Of UIEvent)
    Private io_doActionQueue As New Queue(Of UIEvent)
    Private io_syncLock As New Object
    Private io_pendingPostQueue As New Queue(Of UIEvent)
    Private io_pendingDoQueue As New Queue(Of UIEvent)

    Public Sub AddToPostQueue(ByVal ao_uiEvent As UIEvent)
        ' Each call runs on its own thread; events are taken from a pending queue so they reach
        ' the post queue in the order they were added.
        Dim eventThread As New Thread(AddressOf _AddToPostQueue)

        SyncLock io_pendingPostQueue
            io_pendingPostQueue.Enqueue(ao_uiEvent)
        End SyncLock
        eventThread.Start(ao_uiEvent)
    End Sub

    Private Sub _AddToPostQueue(ByVal ao_uiEvent As UIEvent)
        Try
            SyncLock io_syncLock
                Dim lo_next As UIEvent
                SyncLock io_pendingPostQueue
                    lo_next = io_pendingPostQueue.Dequeue
                End SyncLock
                io_postActionQueue.Enqueue(lo_next)
                PostMessage(lo_next.Handle, 1024, 0, 0)
            End SyncLock
        Catch ex As TypeLoadException
            ' No user32 here (Mono off Windows): the request stays queued, no window is poked.
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace, ex.Message)
        End Try
    End Sub

    Public Sub AddToDoQueue(ByVal ao_uiEvent As UIEvent)
        Dim doThread As New Thread(AddressOf _AddToDoQueue)

        SyncLock io_pendingDoQueue
            io_pendingDoQueue.Enqueue(ao_uiEvent)
        End SyncLock
        doThread.Start(ao_uiEvent)
    End Sub

    Private Sub _AddToDoQueue(ByVal ao_uiEvent As UIEvent)
        Try
            SyncLock io_syncLock
                Dim lo_next As UIEvent
                SyncLock io_pendingDoQueue
                    lo_next = io_pendingDoQueue.Dequeue
                End SyncLock
                io_doActionQueue.Enqueue(lo_next)
                ' SendMessage keeps the lock until the window's handler returns. DeQueue waits for
                ' the lock on a new thread, so a handler that calls it returns without waiting.
                SendMessage(lo_next.Handle, 1024, 0, 0)
            End SyncLock
        Catch ex As TypeLoadException
            ' No user32 here (Mono off Windows): the request stays queued, no window is poked.
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace, ex.Message)
        End Try
    End Sub

    Public Sub DeQueue()
        Dim deQueueThread As New Thread(AddressOf _DeQueue)

        deQueueThread.Start()
    End Sub

    Public Sub _DeQueue()
        Try
            SyncLock io_syncLock
                Dim lo_event As UIEvent = Nothing

                Try
                    ' Dequeue on an empty queue throws InvalidOperationException, and that is how
                    ' control falls through to the post queue.
                    lo_event = io_doActionQueue.Dequeue
                Catch ex As InvalidOperationException
                    Try
                        lo_event = io_postActionQueue.Dequeue
                    Catch ex1 As Exception
                        'Exception ignored
                    End Try
                End Try

                ' With both queues empty the three values are cleared to empty strings rather than
                ' left at the last event.
                If (lo_event Is Nothing) Then
                    SaveToRegistry(Registry.CurrentUser, "Software\WeldaVanCRM\Events", "Request", "")
                    SaveToRegistry(Registry.CurrentUser, "Software\WeldaVanCRM\Events", "Action", "")
                    SaveToRegistry(Registry.CurrentUser, "Software\WeldaVanCRM\Events", "Method", "")
                Else
                    SaveToRegistry(Registry.CurrentUser, "Software\WeldaVanCRM\Events", "Request", lo_event.GUID)
                    SaveToRegistry(Registry.CurrentUser, "Software\WeldaVanCRM\Events", "Action", lo_event.Action)
                    SaveToRegistry(Registry.CurrentUser, "Software\WeldaVanCRM\Events", "Method", lo_event.Method)
                End If

                ' Written last and with a new value every call, so a change here follows a full
                ' update even when the other values repeat.
                SaveToRegistry(Registry.CurrentUser, "Software\WeldaVanCRM\Events", "Update", Guid.NewGuid.ToString)
            End SyncLock
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Errors are shown in a message box, not raised, so callers never learn that a write failed.
    ''' Example: "Software/WeldaVanCRM\Events" becomes Software, WeldaVanCRM and Events, each opened
    ''' for writing or created.
    ''' </summary>
    Public Shared Sub SaveToRegistry(ByVal ao_regKey As RegistryKey, ByVal as_path As String, ByVal as_key As String, ByVal as_value As String)
        Try
            Dim ls_subKeys() As String = Split(Replace(as_path, "/", "\"), "\")
            Dim lk_regKey = ao_regKey

            Try
                For Each ls_subKey As String In ls_subKeys
                    Dim lk_parent As RegistryKey = lk_regKey
                    If lk_parent.GetSubKeyNames().Contains(ls_subKey) Then
                        lk_regKey = lk_parent.OpenSubKey(ls_subKey, True)
                    Else
                        lk_regKey = lk_parent.CreateSubKey(ls_subKey)
                    End If
                    If lk_parent IsNot ao_regKey Then lk_parent.Close()
                Next
                lk_regKey.SetValue(as_key, as_value, RegistryValueKind.String)
            Finally
                If lk_regKey IsNot Nothing AndAlso lk_regKey IsNot ao_regKey Then lk_regKey.Close()
            End Try
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace, ex.Message)
        End Try
    End Sub
End Class
