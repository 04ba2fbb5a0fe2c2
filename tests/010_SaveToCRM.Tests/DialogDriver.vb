Imports System.Reflection

''' <summary>
''' Answers the dialogs a job opens, as the user does. A Windows Forms timer made on the test's thread ticks inside the
''' dialogs' own message loops; on each tick every shown form goes to the first waiting step of its type, which is
''' called again on later ticks until it says it is done. Message boxes are answered with the button that Answers names
''' for a part of their text (else the first button), and their texts are kept; error forms are kept and closed.
''' </summary>
Public Class DialogDriver
    Implements IDisposable

    Private ReadOnly _timer As New Timer With {.Interval = 150}
    Private ReadOnly _steps As New List(Of KeyValuePair(Of Type, Func(Of Form, Boolean)))
    Private ReadOnly _busy As New Dictionary(Of Form, KeyValuePair(Of Type, Func(Of Form, Boolean)))
    Private ReadOnly _done As New Dictionary(Of Form, Date)
    Private ReadOnly _waiting As New Dictionary(Of Form, Date)
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Dictionary(Of String, String)
    Public ReadOnly Errors As New List(Of String)

    Public Sub New()
        AddHandler _timer.Tick, AddressOf Tick
        _timer.Start()
    End Sub

    ''' <summary>Adds a step for the next form of type T; it is called on each tick until it returns True.</summary>
    Public Sub [On](Of T As Form)(stepDone As Func(Of T, Boolean))
        _steps.Add(New KeyValuePair(Of Type, Func(Of Form, Boolean))(GetType(T), Function(f) stepDone(CType(f, T))))
    End Sub

    ''' <summary>Clicks a button of the form once its message loop runs.</summary>
    Public Shared Function Click(form As Form, buttonName As String) As Boolean
        Dim button = CType(form.Controls.Find(buttonName, True).Single(), Button)
        form.BeginInvoke(New Action(AddressOf button.PerformClick))
        Return True
    End Function

    Public ReadOnly Property PendingSteps As Integer
        Get
            Return _steps.Count + _busy.Count
        End Get
    End Property

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each form In Application.OpenForms.Cast(Of Form).ToList()
            If Not form.Visible OrElse Not form.IsHandleCreated Then Continue For
            If _done.ContainsKey(form) Then
                ' A dialog its step has finished with that is still open after 30 s waits for nothing: the job failed.
                If form.Modal AndAlso Date.Now - _done(form) > TimeSpan.FromSeconds(30) Then
                    _done(form) = Date.MaxValue
                    Errors.Add(form.GetType().Name & " stayed open: " & String.Join(" | ", Texts(form)))
                    form.BeginInvoke(New Action(AddressOf form.Close))
                End If
                Continue For
            End If
            If form.GetType().Name = "MessageBoxForm" Then
                _done(form) = Date.Now
                Dim text = CStr(form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(form))
                Messages.Add(text)
                Dim answer = Answers.FirstOrDefault(Function(a) text.Contains(a.Key)).Value
                Dim buttons = form.Controls.OfType(Of Button).ToList()
                Dim button = If(answer Is Nothing, buttons.First(), buttons.First(Function(b) b.Text.Replace("&", "") = answer))
                form.BeginInvoke(New Action(AddressOf button.PerformClick))
            ElseIf TypeOf form Is ErrorHandler.CriticalErrorForm Then
                _done(form) = Date.Now
                Errors.Add(String.Join(" | ", Texts(form)))
                form.BeginInvoke(New Action(AddressOf form.Close))
            Else
                Dim [step] As KeyValuePair(Of Type, Func(Of Form, Boolean)) = Nothing
                If Not _busy.TryGetValue(form, [step]) Then
                    Dim index = _steps.FindIndex(Function(s) s.Key.IsInstanceOfType(form))
                    If index < 0 Then
                        ' A dialog no step expects is closed after 30 s, so the job fails instead of waiting.
                        If Not _waiting.ContainsKey(form) Then _waiting(form) = Date.Now
                        If form.Modal AndAlso Date.Now - _waiting(form) > TimeSpan.FromSeconds(30) Then
                            _done(form) = Date.MaxValue
                            Errors.Add(form.GetType().Name & " was not expected")
                            form.BeginInvoke(New Action(AddressOf form.Close))
                        End If
                        Continue For
                    End If
                    [step] = _steps(index)
                    _steps.RemoveAt(index)
                    _busy(form) = [step]
                End If
                Try
                    If [step].Value(form) Then
                        _busy.Remove(form)
                        _done(form) = Date.Now
                    End If
                Catch ex As Exception
                    Errors.Add(form.Name & ": " & ex.ToString())
                    _busy.Remove(form)
                    _done(form) = Date.Now
                    form.BeginInvoke(New Action(AddressOf form.Close))
                End Try
            End If
        Next
    End Sub

    Private Shared Function Texts(parent As Control) As IEnumerable(Of String)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c.Text}.Concat(Texts(c))).Where(Function(t) Not String.IsNullOrEmpty(t))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class
