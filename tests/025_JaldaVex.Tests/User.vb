Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Plays the user at a modal window: each step runs on the window's thread once it can (it answers False while what
''' it needs is not up yet), one step a tick. Steps that open a modal window post their click. The user signed in
''' is a CRM administrator: the sign-in's answer (App.SetLoginData) carries the role 025 asks App.HasRole for.
''' </summary>
Public Class User
    Implements IDisposable

    Private ReadOnly _timer As New Timer With {.Interval = 100}
    Private ReadOnly _steps As New List(Of Func(Of Boolean))
    Private ReadOnly _deadline As Date = Now.AddSeconds(90)
    Private _next As Integer
    Private ReadOnly _answered As New HashSet(Of Form)
    Public Property Failure As String

    Public Sub New()
        AddHandler _timer.Tick, AddressOf Tick
        WeldaVan.App.SharedInstance.SetLoginData(New WeldaVan.STS.ClientInfo With {.Name = "dba", .AccessToken = "", .InsiderRoles = {New WeldaVan.STS.ClientInsiderRole With {.Name = "crm_administrator"}}})
    End Sub

    Public Function [Then](ao_step As Func(Of Boolean)) As User
        _steps.Add(ao_step)
        Return Me
    End Function

    Public Function [Then](ao_step As Action) As User
        Return [Then](Function()
                          ao_step()
                          Return True
                      End Function)
    End Function

    Public Sub Start()
        _timer.Start()
    End Sub

    Public ReadOnly Property Done As Boolean
        Get
            Return Failure Is Nothing AndAlso _next = _steps.Count
        End Get
    End Property

    Private Sub Tick(sender As Object, e As EventArgs)
        If _next >= _steps.Count Then Return
        Dim lb_givenUp As Boolean = Failure IsNot Nothing
        Try
            If _steps(_next)() Then _next += 1
        Catch ex As Exception
            If Failure Is Nothing Then Failure = "step " & _next & ": " & ex.ToString()
        End Try
        If Failure Is Nothing AndAlso Now > _deadline Then Failure = "step " & _next & " never came up"
        If Failure IsNot Nothing AndAlso Not lb_givenUp Then
            ' Give up: "No" to any question (such as saving the changes), close the rest.
            _steps.Clear()
            _steps.Add(Function()
                           For Each lo_form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).Reverse().ToList()
                               If lo_form.GetType().Name = "MessageBoxForm" Then
                                   If AllButtons(lo_form).Any(Function(b) b.Text.Replace("&", "") = "No") Then Click(lo_form, "No") Else lo_form.Close()
                               Else
                                   lo_form.BeginInvoke(New Action(AddressOf lo_form.Close))
                               End If
                               Exit For
                           Next
                           Return False
                       End Function)
            _next = 0
        End If
    End Sub

    ''' <summary>The visible window of the given name, or Nothing.</summary>
    Public Shared Function Window(as_name As String) As Form
        Return Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.Name = as_name)
    End Function

    Public Shared Function Find(Of T As Control)(ao_form As Form, as_name As String) As T
        Return ao_form.Controls.Find(as_name, True).OfType(Of T)().Single()
    End Function

    ''' <summary>A menu item of the window's context menus (components, not controls).</summary>
    Public Shared Function MenuItem(ao_form As Form, as_name As String) As ToolStripMenuItem
        Return CType(ao_form.GetType().GetProperty(as_name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(ao_form), ToolStripMenuItem)
    End Function

    ''' <summary>A step: answers the next message box (one not answered yet) with the button of the given text.</summary>
    Public Function Answer(as_button As String) As Func(Of Boolean)
        Return Function()
                   Dim lo_box = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm" AndAlso Not _answered.Contains(f))
                   If lo_box Is Nothing Then Return False
                   _answered.Add(lo_box)
                   Return Click(lo_box, as_button)
               End Function
    End Function

    ''' <summary>Clicks the button of the given text on the window, after this step has returned.</summary>
    Public Shared Function Click(ao_form As Form, as_text As String) As Boolean
        If ao_form Is Nothing Then Return False
        Dim lo_button = AllButtons(ao_form).First(Function(b) b.Text.Replace("&", "") = as_text)
        ao_form.BeginInvoke(New Action(AddressOf lo_button.PerformClick))
        Return True
    End Function

    Private Shared Function AllButtons(ao_parent As Control) As IEnumerable(Of Button)
        Return ao_parent.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is Button, {CType(c, Button)}, AllButtons(c)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
        WeldaVan.App.SharedInstance.SetLoginData(Nothing)
    End Sub
End Class
