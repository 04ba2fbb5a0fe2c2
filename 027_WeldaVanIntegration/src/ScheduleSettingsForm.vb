' Dialog that hosts the settings control supplied by the ScheduleItem given through
' SetScheduleItem. On Load it sizes itself to that control, docks it, and wires the control's Save
' and Cancel buttons. Save copies control values into the item, asks the item to save, then
' closes. Cancel just closes.
Imports WeldaVan.UI

Public Class ScheduleSettingsForm

    Private io_scheduleSettingsControl As ScheduleSettingsControl
    Private io_scheduleItem As ScheduleItem

    Private Const APP_NAME As String = "WeldaVan Automation Manager"

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetScheduleItem(ao_scheduleItem As ScheduleItem)
        io_scheduleItem = ao_scheduleItem
    End Sub

    Private Sub ScheduleSettingsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If Not Me.DesignMode Then
                ' Without an item there is no control to host, so the user is warned and the form
                ' closes before anything else runs.
                If io_scheduleItem Is Nothing Then
                    MsgBox("Schedule Item Not Set", MsgBoxStyle.Critical, APP_NAME)
                    Me.Close()
                    Exit Sub
                End If

                io_scheduleSettingsControl = io_scheduleItem.GetVisualSettingsControl()

                ' Set form size based on control
                Me.Size = io_scheduleSettingsControl.Size
                ' The form's size includes its frame and caption, so adding 15 and 40 pixels to
                ' the control's size leaves the docked control room inside.
                Me.Width = Me.Width + 15
                Me.Height = Me.Height + 40

                ' Add control
                Me.Controls.Add(io_scheduleSettingsControl)
                io_scheduleSettingsControl.Dock = DockStyle.Fill

                ' Setup buttons
                Me.AcceptButton = io_scheduleSettingsControl.cbSave
                Me.CancelButton = io_scheduleSettingsControl.cbCancel

                AddHandler io_scheduleSettingsControl.cbSave.Click, AddressOf SaveClicked
                AddHandler io_scheduleSettingsControl.cbCancel.Click, AddressOf CancelClicked
            End If
        Catch loe_error As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(loe_error)
        End Try
    End Sub

    Private Sub SaveClicked(sender As Object, e As EventArgs)
        Try
            ' Order matters. The control must write its values into the item before the item
            ' saves, or the old values would be saved. If an exception occurs, the form stays
            ' open.
            io_scheduleSettingsControl.SaveSettings()
            io_scheduleItem.SaveSettings()

            Me.Close()
        Catch loe_error As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(loe_error)
        End Try
    End Sub

    Private Sub CancelClicked(sender As Object, e As EventArgs)
        Try
            Me.Close()
        Catch loe_error As Exception
            UI.ErrorHandler.ExceptionManager.HandleError(loe_error)
        End Try
    End Sub
End Class
