' A frame control that hosts a title bar and turns its close button into a CloseRequested event,
' which the control handles itself by closing. Initialise passes the title bar's handle to the CRM
' host after base initialisation. Any failure there is reported and then takes the same close
' path.
Namespace CRM.Controls
Public Class ContainerWithTitleBarControl
    Inherits CrmDotNetFrame

    Public ReadOnly Property TitleBar As TitleBarControl
        Get
            Return tbMain
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Me.BackColor = Config.ActiveTheme.BackgroundColour
    End Sub

    Private Sub tbMain_CloseClicked(sender As Object, e As EventArgs) Handles tbMain.CloseClicked
        OnCloseRequested(e)
    End Sub

    Public Event CloseRequested As EventHandler
    ''' <summary>
    ''' The control subscribes to its own event, so every raise closes the frame. This includes
    ''' title-bar clicks and failed initialisation, unless an override skips the RaiseEvent.
    ''' </summary>
    Protected Overridable Sub OnCloseRequested(ByVal e As EventArgs)
        RaiseEvent CloseRequested(Me, e)
    End Sub

    Public Sub SetCloseVisible(ByVal visible As Boolean)
        tbMain.SetButtonVisible("close", visible)
    End Sub

    Public Overrides Sub Initialise(ai_handle As Integer)
        Try
            MyBase.Initialise(ai_handle)
            ' This runs only after the base initialisation has succeeded with the supplied handle.
            Me.NotifyCrmHost(tbMain.Handle)
            Me.Text = Me.Text

        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
            ' This raises CloseRequested, so a control whose initialisation threw is closed rather
            ' than left open.
            OnCloseRequested(EventArgs.Empty)
        End Try
    End Sub

    Private Sub ContainerWithTitleBarControl_CloseRequested(sender As Object, e As EventArgs) Handles Me.CloseRequested
        Try
            ' Close failures are reported here, not passed back to whoever raised the event.
            Me.Close()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
End Namespace
