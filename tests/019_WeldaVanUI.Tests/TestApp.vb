' The tests show forms and dialogs: Mono's Windows Forms runs them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The shared App logged in to profile 1 as dba against the CRM database (database/setup), with
''' the profile service (029) played on 006's address, as the UI finds them in the CRM.
''' </summary>
Public Module TestApp
    Private ReadOnly _lock As New Object

    Public Function Create() As App
        ProfileService.EnsureStarted()
        Dim app As App = App.SharedInstance
        app.SetProfile("1")
        app.SetUserID("dba")
        app.SetPassword("sql")
        Return app
    End Function

    Private _initialised As Boolean

    ''' <summary>
    ''' The App logged in through the version-specific API (026), as the CRM is when its screens
    ''' open (caches, user, options). The add-in register check stays in force: the tests register
    ''' their own add-in (a row of dba.system_comaddinregister) and log in with the ids 026's own
    ''' register object encrypts for it.
    ''' </summary>
    Public Function LoggedIn() As App
        Dim app As App = Create()
        SyncLock _lock
            If Not _initialised Then
                app.SetDeveloperID(ApiLogin.DeveloperId())
                app.SetApplicationID(ApiLogin.AppId())
                Dim rc As Integer = app.Initialise()
                If rc <> 1 Then Throw New InvalidOperationException("Initialise returned " & rc & ": " & If(app.GetLastException()?.ToString(), ""))
                _initialised = True
            End If
        End SyncLock
        Return app
    End Function

    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    ''' <summary>
    ''' Error dialogs (ExceptionManager's CriticalErrorForm, message boxes) that open while a test
    ''' runs: they are closed at once, and their texts are kept for the test to check.
    ''' </summary>
    Public ReadOnly UnexpectedDialogs As New Concurrent.ConcurrentQueue(Of String)
    ''' <summary>Titles of message boxes a test answers itself: they are left open.</summary>
    Public ReadOnly ExpectedDialogs As New Concurrent.ConcurrentDictionary(Of String, Boolean)
    Private _watch As Threading.Timer

    Public Sub WatchDialogs()
        If _watch IsNot Nothing Then Return
        _watch = New Threading.Timer(Sub()
                                         Try
                                             For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                 If Not form.IsHandleCreated OrElse Not (TypeOf form Is ErrorHandler.CriticalErrorForm OrElse form.GetType().Name.Contains("MessageBox")) OrElse ExpectedDialogs.ContainsKey(form.Text) Then Continue For
                                                 Dim texts = form.Text & ": " & String.Join(" | ", AllTexts(form))
                                                 UnexpectedDialogs.Enqueue(texts)
                                                 form.BeginInvoke(New Action(AddressOf form.Close))
                                             Next
                                         Catch ex As Exception
                                         End Try
                                     End Sub, Nothing, 500, 500)
    End Sub

    ''' <summary>Fails with the text of every error dialog that opened since the last check.</summary>
    Public Sub AssertNoErrorDialogs()
        Dim texts As New List(Of String)
        Dim text As String = Nothing
        While UnexpectedDialogs.TryDequeue(text)
            texts.Add(text)
        End While
        Assert.True(texts.Count = 0, String.Join(vbLf, texts))
    End Sub

    Private Function AllTexts(parent As Control) As IEnumerable(Of String)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c.Text}.Concat(AllTexts(c))).Where(Function(t) Not String.IsNullOrEmpty(t))
    End Function

    ''' <summary>
    ''' Shows a dialog modally, and once it is shown runs the user's part (fill in, pick) and
    ''' clicks the named button; returns the dialog's result.
    ''' </summary>
    Public Function ShowDialogAndClick(dialog As Form, buttonName As String, Optional userPart As Action = Nothing) As DialogResult
        AddHandler dialog.Shown, Sub()
                                     dialog.BeginInvoke(New Action(Sub()
                                                                       userPart?.Invoke()
                                                                       Find(Of System.Windows.Forms.Button)(dialog, buttonName).PerformClick()
                                                                   End Sub))
                                 End Sub
        Return dialog.ShowDialog()
    End Function

    ''' <summary>Lets the form's queued messages (BeginInvoke, Load) run.</summary>
    Public Sub Pump()
        For i = 1 To 5
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub
End Module
