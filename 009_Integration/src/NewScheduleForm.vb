' Builds a fixed-size dialog in code for naming a new schedule. SetSchedule must supply the target
' extension before OK is pressed. OK checks the name, trims both fields, creates the schedule and
' only then ends the dialog. Cancel ends it through its DialogResult without creating anything.
Imports WeldaVan.Integration

''' <summary>
''' Adds a schedule to the selected schedule extension (MainForm's "Add"): its name and operating company go to
''' ScheduleExtension.CreateNewSchedule; OK once it is created.
''' </summary>
Public Class NewScheduleForm
    Inherits WeldaVan.UI.Forms.BaseForm

    Private io_extension As ScheduleExtension
    Friend WithEvents txtDisplayName As New TextBox With {.Name = "txtDisplayName", .Location = New Point(130, 12), .Width = 220}
    Friend WithEvents txtOperatingCompany As New TextBox With {.Name = "txtOperatingCompany", .Location = New Point(130, 40), .Width = 80}
    Friend WithEvents cbOK As New Button With {.Name = "cbOK", .Text = "OK", .Location = New Point(194, 76)}
    Friend WithEvents cbCancel As New Button With {.Text = "Cancel", .Location = New Point(275, 76), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Me.Text = "New Schedule"
        Me.ClientSize = New Size(362, 110)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Controls.AddRange(New Control() {New Label With {.Text = "Schedule name", .Location = New Point(12, 15), .AutoSize = True}, txtDisplayName,
                                           New Label With {.Text = "Operating company", .Location = New Point(12, 43), .AutoSize = True}, txtOperatingCompany, cbOK, cbCancel})
        Me.AcceptButton = cbOK
        Me.CancelButton = cbCancel
    End Sub

    ''' <summary>
    ''' Must be called before OK, because cbOK_Click uses io_extension without checking it.
    ''' </summary>
    Public Sub SetSchedule(ByVal ao_extension As ScheduleExtension)
        io_extension = ao_extension
    End Sub

    Private Sub cbOK_Click(sender As Object, e As EventArgs) Handles cbOK.Click
        ' A name made only of spaces counts as empty: "  " trims to length 0, so the dialog stays
        ' open.
        If txtDisplayName.Text.Trim().Length = 0 Then
            MessageBox.Show(Me, "Please enter a name for the schedule.", Me.Text)
            Return
        End If

        io_extension.CreateNewSchedule(txtDisplayName.Text.Trim(), txtOperatingCompany.Text.Trim())
        ' This is set only after CreateNewSchedule returns, so an exception there leaves the
        ' dialog open.
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
