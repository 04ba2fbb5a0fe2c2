' Shows a modal marquee progress dialog while queued actions run one after another on a background
' task, then closes it. The shared Run overloads queue one action and block the caller in
' ShowDialog until the dialog closes. While the dialog is open it is Config's parent form, so
' dialogs opened by the actions belong to it. Title changes and closing are passed back to the UI
' thread with Invoke.
Imports System.Threading.Tasks

Namespace Forms
Public Class ProgressForm
#Region "Properties & Members"
    ''' <summary>
    ''' One queued unit of work: the delegate, the title shown while it runs, and the argument
    ''' passed to it.
    ''' </summary>
    Private Class ActionToProgress

        Public Sub New(ao_action As Action(Of Object), as_text As String, ao_arg As Object)
            Action = ao_action
            Text = as_text
            Arg = ao_arg
        End Sub

        Public Action As Action(Of Object)
        Public Text As String
        Public Arg As Object
    End Class

    Private _actions As New Queue(Of ActionToProgress)
    Private _parentForm As IWin32Window
#End Region

#Region "Shared methods"
    Public Shared Sub Run(action As Action, Text As String)
        Run(action, Text, Config.ParentForm)
    End Sub

    Public Shared Sub Run(action As Action, Text As String, parentForm As IWin32Window)
        ' Wraps the parameterless action in an Action(Of Object) that ignores its argument, so
        ' Nothing is passed as arg.
        Run(Sub() action(), Text, Nothing, parentForm)
    End Sub

    Public Shared Sub Run(action As Action(Of Object), text As String, arg As Object)
        Run(action, text, arg, Config.ParentForm)
    End Sub

    Public Shared Sub Run(action As Action(Of Object), text As String, arg As Object, parentForm As IWin32Window)
        ' ShowDialog returns only after RunAction calls CloseForm, so the Using block disposes the
        ' form once every action has finished or one has thrown.
        Using frm As New ProgressForm
            frm.SetAction(action, text, arg)
            frm.ShowDialog(parentForm)
        End Using
    End Sub

#End Region

#Region "Class methods"
    Public Sub SetAction(ao_action As Action(Of Object), as_text As String, ao_args As Object)
        ' Goes through AddAction, so a second call queues a second action rather than replacing
        ' the first.
        AddAction(ao_action, as_text, ao_args)
    End Sub

    Public Sub AddAction(ao_action As Action(Of Object), as_text As String, ao_args As Object)
        _actions.Enqueue(New ActionToProgress(ao_action, as_text, ao_args))
    End Sub
#End Region

#Region "Control methods"
    Private Sub ProgressForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        _parentForm = Config.ParentForm()
        Config.SetParentForm(Me)

        pbMain.Style = ProgressBarStyle.Marquee
        pbMain.Enabled = True
    End Sub

    Private Sub ProgressForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Actions must be queued before this point, because the task started here drains the
            ' queue. Task.Run returns at once, so exceptions thrown by the actions are handled
            ' inside RunAction, not here.
            Task.Run(AddressOf RunAction)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub RunAction()
        Try
            While _actions.Count > 0
                Dim item As ActionToProgress = _actions.Dequeue
                SetTitle(item.Text)
                item.Action(item.Arg)
            End While
            ' If an action throws, the rest of the queue is skipped.
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex, Me.Parent)
        Finally
            CloseForm()
        End Try
    End Sub

    Private Sub SetTitle(as_text As String)
        ' Called from the task, and Invoke waits for the label update, so the title is set before
        ' the action starts.
        If Me.InvokeRequired Then
            Dim delg As Action(Of String) = AddressOf SetTitle
            Me.Invoke(delg, as_text)
        Else
            lblTitle.Text = as_text
        End If
    End Sub

    Private Sub CloseForm()
        If Me.InvokeRequired Then
            Dim delg As Action = AddressOf CloseForm
            Me.Invoke(delg)
        Else
            Me.Close()
        End If
    End Sub

    Private Sub ProgressForm_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            ' The parent that was set when the dialog loaded is restored, even if it was none.
            Config.SetParentForm(_parentForm)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region
End Class
End Namespace
