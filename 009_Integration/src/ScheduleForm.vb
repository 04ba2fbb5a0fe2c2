Imports WeldaVan.Integration

''' <summary>
''' A schedule's screen (MainForm.LoadSchedule): hosts the schedule's own visual component (027's
''' IntegrationScheduleControl, from ScheduleItem.GetVisualComponent), where the schedule is set up and run.
''' </summary>
Public Class ScheduleForm
    Inherits WeldaVan.UI.Forms.BaseForm

    Private io_scheduleItem As ScheduleItem
    Private io_control As Control

    Public Sub SetScheduleItem(ByVal ao_scheduleItem As ScheduleItem)
        io_scheduleItem = ao_scheduleItem

        Dim lo_control As Control = io_scheduleItem.GetVisualComponent()

        Me.Text = io_scheduleItem.DisplayName
        Me.ClientSize = lo_control.Size
        lo_control.Dock = DockStyle.Fill
        lo_control.Visible = False
        io_control = lo_control
        Me.Controls.Add(lo_control)
    End Sub

    ''' <summary>
    ''' Mono raises a control's Load while it makes the control's window, before the control takes the thread it
    ''' is made on (until then its InvokeRequired is False on every thread). The schedule control's Load hands its
    ''' loading to a pool thread (019's ProgressForm), so its Invoke calls ran on that thread, which made the first
    ''' item's control there: a run's Invoke on that control then waited for a thread that reads no messages (Run
    ''' Once stopped at the first item, whose panel did not paint). The window is made hidden first, on the UI
    ''' thread; showing it then raises Load.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        Dim lo_handle As IntPtr = io_control.Handle
        io_control.Visible = True
        MyBase.OnLoad(e)
    End Sub
End Class
