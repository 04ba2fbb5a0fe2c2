' Shows the Windows service linked to one schedule item and lets the user start or resume it.
' SetScheduleItem must be called before the form loads, because loading reads the item's ID to get
' a ServiceController from the service manager. That controller fills the labels and sets which
' action buttons are enabled. The start button passes a new controller and _startService to a
' modal ProgressForm, then reloads the service info so the display shows the result.
Imports System.ComponentModel
Imports System.ServiceProcess
Imports WeldaVan.Core.Utilities
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Forms

Public Class ServiceSettings
    Private io_scheduleItem As ScheduleItem
    Private _serviceManager As New ServiceManager()

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub SetScheduleItem(ByVal ao_scheduleItem As ScheduleItem)
        io_scheduleItem = ao_scheduleItem
    End Sub

    Private Sub LoadServiceInfo()
        ' The Using block disposes the controller on every path. A Nothing result means no service
        ' exists yet for this ID.
        Using lo_controller As ServiceController = _serviceManager.GetScheduleServiceController(CInt(io_scheduleItem.ScheduleItemID))
            If lo_controller IsNot Nothing Then
                lblServiceName.Text = lo_controller.ServiceName
                lblServiceDescription.Text = lo_controller.DisplayName

                ' Status
                lblServiceStatus.Text = GetStatusText(lo_controller.Status)

                ' Actions
                cbStart.Text = "Start"
                ' Every action is disabled first, so transitional states such as StartPending or
                ' StopPending leave all buttons off. The Select then turns on only the actions
                ' that suit a settled state. For example, Paused turns on Start, relabelled
                ' "Resume", and Stop.
                cbStart.Enabled = False
                cbStop.Enabled = False
                cbDisable.Enabled = False
                Select Case lo_controller.Status
                    Case ServiceControllerStatus.Paused
                        cbStart.Enabled = True
                        cbStop.Enabled = True
                        cbStart.Text = "Resume"
                    Case ServiceControllerStatus.Running
                        cbStop.Enabled = True
                    Case ServiceControllerStatus.Stopped
                        cbStart.Enabled = True
                        cbDisable.Enabled = True
                End Select
            Else
                lblServiceName.Text = ""
                lblServiceDescription.Text = ""
                ' Status
                lblServiceStatus.Text = "Not yet configured."
                ' Actions
                cbStart.Enabled = False
                cbStop.Enabled = False
                cbDisable.Enabled = False
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Maps each ServiceControllerStatus member to spaced display text. Any other value falls
    ''' through to "Unknown".
    ''' </summary>
    Private Function GetStatusText(ByVal ao_status As ServiceControllerStatus) As String
        Select Case ao_status
            Case ServiceControllerStatus.ContinuePending
                Return "Continue Pending"
            Case ServiceControllerStatus.Paused
                Return "Paused"
            Case ServiceControllerStatus.PausePending
                Return "Pause Pending"
            Case ServiceControllerStatus.Running
                Return "Running"
            Case ServiceControllerStatus.StartPending
                Return "Start Pending"
            Case ServiceControllerStatus.Stopped
                Return "Stopped"
            Case ServiceControllerStatus.StopPending
                Return "Stop Pending"
        End Select
        Return "Unknown"
    End Function

    Private Sub cbStart_Click(sender As Object, e As EventArgs) Handles cbStart.Click
        Try
            Dim lo_form As New ProgressForm()
            ' ShowDialog is inside the Using block so the controller stays undisposed while the
            ' modal dialog runs the action.
            Using lo_controller As ServiceController = _serviceManager.GetScheduleServiceController(CInt(io_scheduleItem.ScheduleItemID))
                lo_form.SetAction(AddressOf _startService, "Starting Service " & io_scheduleItem.DisplayName,
                                  lo_controller)
                lo_form.ShowDialog(Me)
            End Using
            lo_form.Dispose()
            ' Reloads only after the dialog closes, so the labels and buttons reflect the state
            ' the action left behind.
            LoadServiceInfo()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Receives the controller as Object from the ProgressForm. A paused service is resumed with
    ''' Continue instead of Start. WaitForStatus waits up to 30 seconds for Running. Exceptions from
    ''' the calls, including a timeout, go to ExceptionManager.
    ''' </summary>
    Private Sub _startService(ByVal ao_service As Object)
        Try
            Dim lo_service As ServiceController = DirectCast(ao_service, ServiceController)
            If lo_service.Status = ServiceControllerStatus.Paused Then
                lo_service.Continue()
            Else
                lo_service.Start()
            End If
            lo_service.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30))
            If lo_service.Status = ServiceControllerStatus.Stopped Then
                MessageBox.Show("There was an error starting the service.", My.Application.Info.ProductName,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Load failures, such as a schedule item that was never set, are routed to ExceptionManager
    ''' and do not escape the event.
    ''' </summary>
    Private Sub ServiceSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            LoadServiceInfo()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
