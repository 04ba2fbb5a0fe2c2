Imports System.IO
Imports System.Threading

' One class, so the tests that share HKCU\Software\WeldaVanCRM\Events run one after another.
' The program test starts windows: run it under xvfb-run (as .ci/run does).
Public Class MessageQueueTests

    Private Const EventsKey = "Software\WeldaVanCRM\Events"
    Private ReadOnly _launched As New List(Of Process)

    Private Shared Function ReadEvent(name As String) As String
        Using key = Registry.CurrentUser.OpenSubKey(EventsKey)
            Return If(key Is Nothing, Nothing, CStr(key.GetValue(name)))
        End Using
    End Function

    ''' <summary>Waits until Update changes from its value before the work, then returns Request|Action|Method.</summary>
    Private Shared Function AfterUpdate(work As Action) As String
        Dim before = ReadEvent("Update")
        work()
        Dim deadline = DateTime.Now.AddSeconds(30)
        ' Mono rewrites the registry file per value: a read during a rewrite gives no values at all.
        While ReadEvent("Update") = before OrElse ReadEvent("Update") Is Nothing
            If DateTime.Now > deadline Then Throw New TimeoutException("Events\Update was not written")
            Thread.Sleep(100)
        End While
        Return ReadEvent("Request") & "|" & ReadEvent("Action") & "|" & ReadEvent("Method")
    End Function

    Private Function Launch(ParamArray args As String()) As Process
        Dim exe = GetType(QueueManager).Assembly.Location
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", args)) With {.UseShellExecute = False}
        Dim started = Process.Start(info)
        _launched.Add(started)
        Return started
    End Function

    ''' <summary>A later launch hands its arguments to the running instance and exits.</summary>
    Private Sub Forward(ParamArray args As String())
        Assert.True(Launch(args).WaitForExit(30000), "a later launch kept running")
    End Sub

    <Fact>
    Public Sub Program_QueuesForwardedRequests_DequeuesToTheRegistry_AndCloses()
        Try
            Dim first As Process = Nothing
            Assert.Equal("||", AfterUpdate(Sub() first = Launch("-dequeue")))
            Forward("-postaction", "req-1", "openwindow", "0")
            Forward("-postaction", "req-2", "openwindow", "notanumber")
            Thread.Sleep(1000)
            Assert.Equal("req-1|openwindow|postaction", AfterUpdate(Sub() Forward("-dequeue")))
            ' The request with a non-numeric handle was dropped.
            Assert.Equal("||", AfterUpdate(Sub() Forward("-dequeue")))
            Forward("-close")
            Assert.True(first.WaitForExit(30000), "-close did not end the running instance")
        Finally
            For Each started In _launched
                If Not started.HasExited Then started.Kill()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub DeQueue_TakesDoActionsFirst_ThenPostActions_ThenClears()
        Dim queue As New QueueManager()
        queue.AddToPostQueue(New UIEvent("p1", "openreport", "postaction", 0))
        queue.AddToPostQueue(New UIEvent("p2", "openwindow", "postaction", 0))
        queue.AddToDoQueue(New UIEvent("d1", "closewindow", "doaction", 0))
        Thread.Sleep(500)
        Assert.Equal("d1|closewindow|doaction", AfterUpdate(AddressOf queue.DeQueue))
        Dim posts = {AfterUpdate(AddressOf queue.DeQueue), AfterUpdate(AddressOf queue.DeQueue)}
        Array.Sort(posts)
        Assert.Equal({"p1|openreport|postaction", "p2|openwindow|postaction"}, posts)
        Assert.Equal("||", AfterUpdate(AddressOf queue.DeQueue))
    End Sub

    <Fact>
    Public Sub SaveToRegistry_SplitsForwardAndBackSlashesIntoSubKeys()
        Dim path = "Software/WeldaVanCRM.Tests\" & Guid.NewGuid().ToString("N")
        QueueManager.SaveToRegistry(Registry.CurrentUser, path, "Value", "x")
        Using key = Registry.CurrentUser.OpenSubKey(path.Replace("/", "\"))
            Assert.Equal("x", key.GetValue("Value"))
        End Using
        Registry.CurrentUser.DeleteSubKeyTree("Software\WeldaVanCRM.Tests")
    End Sub
End Class
