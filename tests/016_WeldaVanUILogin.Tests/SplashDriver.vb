Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Runs LoginProvider.ShowSplash on a thread of its own, as a client program calls it, and reaches into the
''' splash form it shows (the form and its parts are the login's internals).
''' </summary>
Public Class SplashDriver
    Public ReadOnly Provider As New LoginProvider()
    Public ReadOnly Splash As Form
    Private ReadOnly _uiThread As Thread

    Shared Sub New()
        ' A host program handles the UI thread's exceptions (InitialiseAppObject hands them to 019's
        ' ExceptionManager). Mono's WinForms throws from its scroll code while the database list is zero wide.
        AddHandler Application.ThreadException, Sub(s, e) Debug.WriteLine(e.Exception)
    End Sub

    Public Sub New()
        Dim target = GetType(SplashDriver).Assembly.Location
        Dim t As New Thread(Sub() Provider.ShowSplash(False, target, "Tests")) With {.IsBackground = True}
        t.Start()
        Dim until = Date.Now.AddSeconds(30)
        Do
            Splash = CType(Member(Provider, "Splash"), Form)
            If Splash IsNot Nothing AndAlso Splash.IsHandleCreated AndAlso Splash.Visible Then Exit Do
            If Date.Now > until Then Throw New TimeoutException("the splash was not shown")
            Thread.Sleep(100)
        Loop
        ' The splash's own thread, which 016 names; while the splash has no window Invoke runs on the caller.
        Do
            _uiThread = OnUi(Function() Thread.CurrentThread)
            If _uiThread.Name = "ShowSplash" Then Exit Do
            If Date.Now > until Then Throw New TimeoutException("the splash's thread was not reached")
            Thread.Sleep(100)
        Loop
        ' The title slides in first.
        Thread.Sleep(1000)
    End Sub

    ''' <summary>Runs code on the splash's UI thread.</summary>
    Public Function OnUi(Of T)(f As Func(Of T)) As T
        ' The splash may recreate its window while it animates; the call waits for the new one.
        For attempt = 1 To 50
            Try
                Return CType(Splash.Invoke(f), T)
            Catch ex As InvalidOperationException
                Thread.Sleep(100)
            End Try
        Next
        Return CType(Splash.Invoke(f), T)
    End Function

    ''' <summary>
    ''' Closes the splash and ends its message loop. The splash keeps its loop alive after closing (a program
    ''' shows it again on the same thread), but each test has a provider, and so a UI thread, of its own,
    ''' and Mono's X11 driver hangs while several threads run message loops (an X event that one thread
    ''' waits for, such as the GraphicsExpose of a scroll, is read by another).
    ''' </summary>
    Public Sub Close()
        Dim quitTarget As Control = Nothing, quitHandle As IntPtr
        Dim closeSplash As Func(Of Boolean) =
            Function()
                If Thread.CurrentThread IsNot _uiThread Then Return False
                Provider.CloseSplash()
                quitTarget = New Control()
                quitHandle = quitTarget.Handle
                Return True
            End Function
        For attempt = 1 To 50
            Try
                If CBool(Splash.Invoke(closeSplash)) Then Exit For
            Catch ex As InvalidOperationException
            End Try
            Thread.Sleep(100)
        Next
        ' Application.ExitThread posts its quit message to the closed splash, which drops it; it goes to a window
        ' of the splash's thread instead, again while a loop (such as a message box's) is left running.
        Dim swf = GetType(Control).Assembly
        Dim msg = swf.GetType("System.Windows.Forms.Msg")
        Dim post = swf.GetType("System.Windows.Forms.XplatUI").GetMethod("PostMessage", BindingFlags.Static Or BindingFlags.NonPublic, Nothing, {GetType(IntPtr), msg, GetType(IntPtr), GetType(IntPtr)}, Nothing)
        For attempt = 1 To 20
            If quitTarget IsNot Nothing Then post.Invoke(Nothing, {quitHandle, [Enum].ToObject(msg, &H12), IntPtr.Zero, IntPtr.Zero}) ' WM_QUIT
            If _uiThread.Join(500) Then Exit Sub
        Next
        GC.KeepAlive(quitTarget)
        Throw New TimeoutException("the splash's message loop did not end")
    End Sub

    Public Shared Function Member(target As Object, name As String) As Object
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim type = target.GetType()
        Dim prop = type.GetProperty(name, flags)
        If prop IsNot Nothing Then Return prop.GetValue(target)
        Return type.GetField(name, flags).GetValue(target)
    End Function

    ''' <summary>Waits for the message box the login shows, closes it and returns its text.</summary>
    Public Shared Function CloseMessageBox() As String
        Dim until = Date.Now.AddSeconds(10)
        Do
            Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
            If box IsNot Nothing Then
                Dim text = CStr(Member(box, "msgbox_text"))
                box.Invoke(Sub() box.Close())
                Return text
            End If
            If Date.Now > until Then Return Nothing
            Thread.Sleep(100)
        Loop
    End Function

    Public Shared Function SetField(target As Object, name As String, value As Object) As Object
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
        Return value
    End Function

    Public Shared Function Descendants(root As Control) As IEnumerable(Of Control)
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Public Shared Function Invoke(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function
End Class
