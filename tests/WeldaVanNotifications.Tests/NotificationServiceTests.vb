' Tests that host the notification service in-process, drive it through a fresh client on a worker
' thread, and check the outcome by polling the service's toasts, tray menu and idle flag.
' CallClient runs each client call on the thread pool while WaitFor pumps the test thread's
' messages, so the service can work while a call is pending. Window actions fired by the service
' reach a receiver registered before the service opens and unregistered after it is disposed.
Imports WeldaVan.UI

''' <summary>
''' The notification program's service, hosted in the test's process on 006's notification address, reached through
''' 019's Notifications.Client as the CRM's programs reach it. The test thread runs the service's message loop.
''' </summary>
Public Class NotificationServiceTests

    ''' <summary>Pumps the test thread's messages until the condition holds (or 10 s pass).</summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
        Dim timer = Stopwatch.StartNew()
        ' Polls roughly every 20 ms.
        While timer.Elapsed < TimeSpan.FromSeconds(10)
            Application.DoEvents()
            If condition() Then Return True
            Threading.Thread.Sleep(20)
        End While
        ' One last check after the deadline, so a condition that became true during the final
        ' sleep still counts.
        Return condition()
    End Function

    ''' <summary>Runs a client call off the test thread, pumping messages meanwhile, and returns its result.</summary>
    Private Shared Function CallClient(Of T)(clientCall As Func(Of Client, T)) As T
        ' Each call gets a new client. Running it on the test thread would block the message loop
        ' the service needs.
        Dim work = Task.Run(Function() clientCall(New Client()))
        ' Fails the test if the call takes longer than 10 s. Result then rethrows any exception
        ' from the call, wrapped in an AggregateException.
        Assert.True(WaitFor(Function() work.IsCompleted))
        Return work.Result
    End Function

    <Fact>
    Public Sub ShowNotification_ShowsTitleAndText_AndAClickRunsTheWindowAction()
        Dim received As New Concurrent.ConcurrentQueue(Of WindowAction)
        ' Records every window action the service fires and reports success back to it.
        WindowAction.RegisterReceiver(Nothing, Function(a)
                                                   received.Enqueue(a)
                                                   Return WindowAction.RESULT_OK
                                               End Function)
        Using service As New NotificationService()
            service.Open()
            Dim action As New WindowActionNotifyAction With {.Action = "openwindow", .Type = WindowActionNotifyAction.ActionType.DoAction}
            action.AddData("objecttype", "contact")
            action.AddData("objectid", "42")

            CallClient(Function(c)
                           c.ShowNotification("Incoming call", "Jane Smith, 01234 567890", "system:Icons\General\Phone\Phone.png", "", 0, action)
                           Return True
                       End Function)

            ' The toast appears asynchronously, so the test waits for it instead of checking right
            ' away.
            Assert.True(WaitFor(Function() service.Toasts.Count = 1))
            Dim toast = service.Toasts(0)
            Dim texts = toast.Controls.OfType(Of Label)().Select(Function(l) l.Text).ToList()
            Assert.Contains("Incoming call", texts)
            Assert.Contains("Jane Smith, 01234 567890", texts)

            ' OnClick is protected, so reflection raises the toast's Click event as a user click
            ' would, without needing a mouse.
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(toast, {EventArgs.Empty})

            Assert.True(WaitFor(Function() received.Count = 1))
            Dim done As WindowAction = Nothing
            received.TryDequeue(done)
            ' The action keeps the name and data given above, so the click carried the
            ' notification's own action.
            Assert.Equal("openwindow", done.GetAction())
            Assert.Equal("42", done.GetParameterValue("objectid"))
            ' A clicked toast closes.
            Assert.True(WaitFor(Function() service.Toasts.Count = 0))
        End Using
        WindowAction.UnregisterReceiver()
    End Sub

    <Fact>
    Public Sub AddMenuItem_PutsACheckableItemInTheTrayMenu_ThatRunsItsAction_AndRemoveMenuItemTakesItOut()
        Dim received As New Concurrent.ConcurrentQueue(Of WindowAction)
        WindowAction.RegisterReceiver(Nothing, Function(a)
                                                   received.Enqueue(a)
                                                   Return WindowAction.RESULT_OK
                                               End Function)
        Using service As New NotificationService()
            service.Open()
            ' The returned id is the handle that RemoveMenuItem takes later.
            Dim id = CallClient(Function(c) c.AddMenuItem("Do not disturb", "", MenuItemCheckState.Unchecked, New WindowActionNotifyAction With {.Action = "donotdisturb"}))
            Assert.True(WaitFor(Function() service.TrayMenu.Items.Count = 1))
            Dim item = DirectCast(service.TrayMenu.Items(0), ToolStripMenuItem)
            Assert.Equal("Do not disturb", item.Text)

            item.PerformClick()
            ' A click toggles the check state from Unchecked to checked.
            Assert.True(item.Checked)
            Assert.True(WaitFor(Function() received.Count = 1))
            Assert.Equal("donotdisturb", received.First().GetAction())

            Assert.True(CallClient(Function(c) c.RemoveMenuItem(id)))
            Assert.True(WaitFor(Function() service.TrayMenu.Items.Count = 0))
            ' Removing the same id again reports false, because the item is already gone.
            Assert.False(CallClient(Function(c) c.RemoveMenuItem(id)))
        End Using
        WindowAction.UnregisterReceiver()
    End Sub

    <Fact>
    Public Sub TheProgramEnds_WhenTheLastClientUnregisters_AndNotWhileOneIsRegistered()
        ' The 30 s keep-alive cannot run out during the test, so idleness here depends only on
        ' registrations.
        Using service As New NotificationService() With {.IdleTimeout = TimeSpan.FromSeconds(1), .KeepAliveTimeout = TimeSpan.FromSeconds(30)}
            service.Open()
            ' Two registrations and one unregistration leave one still active, so registrations
            ' are counted rather than flagged.
            CallClient(Function(c)
                           c.Register()
                           c.Register()
                           c.Unregister()
                           Return True
                       End Function)
            ' The 1.5 s sleep outlasts the 1 s idle timeout. Staying busy shows the remaining
            ' registration holds the service.
            Threading.Thread.Sleep(1500)
            Assert.False(service.IsIdle)

            CallClient(Function(c)
                           c.Unregister()
                           Return True
                       End Function)
            ' The service is not idle straight after the last unregistration; it must first wait
            ' out the idle timeout.
            Assert.False(service.IsIdle)
            Assert.True(WaitFor(Function() service.IsIdle))
        End Using
    End Sub

End Class
