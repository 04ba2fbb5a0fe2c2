Imports WeldaVan.Integration

''' <summary>
''' A schedule's screen (MainForm.LoadSchedule): hosts the schedule's own visual component (027's
''' IntegrationScheduleControl, from ScheduleItem.GetVisualComponent), where the schedule is set up and run.
''' </summary>
Public Class ScheduleForm
    Inherits WeldaVan.UI.Forms.BaseForm

    Private io_scheduleItem As ScheduleItem

    Public Sub SetScheduleItem(ByVal ao_scheduleItem As ScheduleItem)
        io_scheduleItem = ao_scheduleItem

        Dim lo_control As Control = io_scheduleItem.GetVisualComponent()

        Me.Text = io_scheduleItem.DisplayName
        Me.ClientSize = lo_control.Size
        lo_control.Dock = DockStyle.Fill
        Me.Controls.Add(lo_control)
    End Sub
End Class
