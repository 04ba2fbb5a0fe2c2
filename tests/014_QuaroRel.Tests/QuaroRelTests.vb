' Checks QuaroRel's link handling and registration, with the test class standing in as the CRM
' frame. The constructor registers a receiver that queues each WindowAction into a blocking
' collection, and Dispose unregisters it, so each test instance owns the receiver. Link tests
' start the exe under mono as a separate process and wait for the next queued action. Registry and
' usage tests call Main in-process on an STA thread and close its message box by polling open
' forms. The Collection attribute stops tests in this collection from running in parallel, since
' they share the single receiver and registry keys.
Imports Microsoft.Win32
Imports WeldaVan.UI

''' <summary>
''' QuaroRel.exe, the mibelor:// and tel: link handler: a link reaches the running CRM's frame
''' through WindowAction (the test plays the frame and runs the exe as the browser would);
''' /register and /unregister write and remove the protocol keys; without an argument it shows
''' its usage.
''' </summary>
<Collection("QuaroRel")>
Public Class QuaroRelTests
    Implements IDisposable

    ''' <summary>
    ''' The receiver runs on another thread; the blocking collection hands its actions to the test
    ''' thread, which waits with a timeout.
    ''' </summary>
    Private ReadOnly _received As New Concurrent.BlockingCollection(Of WindowAction)

    Public Sub New()
        ' Every received action is queued and answered with RESULT_OK, so the exe sees its
        ' delivery succeed.
        WindowAction.RegisterReceiver(Nothing, Function(action)
                                                   _received.Add(action)
                                                   Return WindowAction.RESULT_OK
                                               End Function)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit builds and disposes one instance per test, so unregistering here lets the next
        ' test's constructor register afresh.
        WindowAction.UnregisterReceiver()
    End Sub

    Private Shared Function ExePath() As String
        ' CodeBase is a URI; LocalPath turns it into a file path that mono can be given.
        Return New Uri(GetType(QuaroRel.Main).Assembly.CodeBase).LocalPath
    End Function

    ''' <summary>Runs QuaroRel.exe with one argument, as the shell does for a link.</summary>
    Private Shared Sub RunExe(argument As String)
        ' Both the exe path and the link are wrapped in quotes, so spaces and the ?, & and = of a
        ' link reach the exe as one argument.
        Dim start As New ProcessStartInfo("mono", """" & ExePath() & """ """ & argument & """") With {.UseShellExecute = False}
        Using p = Process.Start(start)
            ' The 60-second bound makes a hung exe fail the test instead of blocking the run.
            Assert.True(p.WaitForExit(60000), "QuaroRel.exe did not end")
        End Using
    End Sub

    Private Function NextAction() As WindowAction
        Dim action As WindowAction = Nothing
        ' TryTake returns False after 30 seconds with nothing queued, which fails the test with
        ' that message.
        Assert.True(_received.TryTake(action, 30000), "no action reached the CRM")
        Return action
    End Function

    <Fact>
    Public Sub MibelorLink_OpensTheRecordInTheRunningCrm()
        RunExe("mibelor://openwindow/?objecttype=contact&objectid=2539")

        Dim action = NextAction()
        Assert.Equal("openwindow", action.GetAction())
        Assert.Equal("contact", action.GetParameterValue("objecttype"))
        Assert.Equal("2539", action.GetParameterValue("objectid"))
    End Sub

    <Fact>
    Public Sub MibelorLink_KeepsTheCaseOfItsValues()
        ' The mixed-case id AbC001 must arrive unchanged, so the handler may lower-case neither
        ' the value nor the parameter name's value.
        RunExe("mibelor://openwindow/?objecttype=sledger&objectid=AbC001")

        Assert.Equal("AbC001", NextAction().GetParameterValue("objectid"))
    End Sub

    <Fact>
    Public Sub TelLink_DialsTheNumberInTheRunningCrm()
        RunExe("tel:+441234567890")

        Dim action = NextAction()
        Assert.Equal("tel", action.GetAction())
        ' A tel: link becomes the action "tel" with the number, leading plus sign included, in the
        ' phonenumber parameter.
        Assert.Equal("+441234567890", action.GetParameterValue("phonenumber"))
    End Sub

    ''' <summary>
    ''' Runs QuaroRel's Main in this process on its own thread, closes the message box it shows and
    ''' returns that box's title.
    ''' </summary>
    Private Shared Function RunMainAndCloseMessage(ParamArray args() As String) As String
        Dim title As String = Nothing
        Dim runner As New Threading.Thread(Sub() QuaroRel.Main.Main(args))
        ' Windows Forms dialogs need an STA thread. As a background thread, a runner that never
        ' ends can't keep the test process alive.
        runner.SetApartmentState(Threading.ApartmentState.STA)
        runner.IsBackground = True
        runner.Start()
        Dim timer = Stopwatch.StartNew()
        ' Polls every 100 ms for up to 30 seconds. Each pass closes every shown form and keeps the
        ' first title it saw, which Main's message box supplies.
        While runner.IsAlive AndAlso timer.Elapsed < TimeSpan.FromSeconds(30)
            Threading.Thread.Sleep(100)
            ' ToList takes a snapshot because closing forms changes OpenForms while it is being
            ' walked.
            For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                If Not form.IsHandleCreated OrElse Not form.Visible Then Continue For
                If title Is Nothing Then title = form.Text
                ' BeginInvoke runs Close on the runner thread that owns the form, since a form
                ' must not be touched from another thread.
                form.BeginInvoke(New Action(AddressOf form.Close))
            Next
        End While
        Assert.False(runner.IsAlive, "Main did not end after its message was closed")
        Return title
    End Function

    <Fact>
    Public Sub RegisterAndUnregister_WriteAndRemoveTheProtocolKeys()
        Assert.Equal("Register", RunMainAndCloseMessage("/register"))
        Using command = Registry.ClassesRoot.OpenSubKey("MIBELOR\Shell\Open\Command")
            Assert.NotNull(command)
            ' The open command must carry the quoted "%1", so the shell passes the whole link as
            ' one argument.
            Assert.Contains("""%1""", CStr(command.GetValue("")))
        End Using
        Using tel = Registry.ClassesRoot.OpenSubKey("TEL")
            ' An empty URL Protocol value is what marks TEL as a URL protocol key.
            Assert.Equal("", CStr(tel.GetValue("URL Protocol")))
        End Using

        Assert.Equal("Unregister", RunMainAndCloseMessage("/unregister"))
        ' Unregistering removes the Shell subkeys of both protocols, so OpenSubKey gives Nothing.
        Assert.Null(Registry.ClassesRoot.OpenSubKey("MIBELOR\Shell"))
        Assert.Null(Registry.ClassesRoot.OpenSubKey("TEL\Shell"))
    End Sub

    <Fact>
    Public Sub NoArgument_ShowsTheUsage()
        Assert.Equal("Usage", RunMainAndCloseMessage())
    End Sub
End Class
