Public Class EmailBodyPreview

    ''' <summary>
    ''' Call before Show. The bottom edge lands 30 px below the label's top, so the preview opens
    ''' upward over it. For example, parent Top 100, label Top 200 and Height 262 give Top 68.
    ''' </summary>
    Public Sub initialise(ByVal bodytext As String, ByVal label As Label, ByVal parentForm As Form)
        'Set the body text
        txtPreview.Text = bodytext

        'Align the box with the label on the parent form
        Me.Top = parentForm.Top + label.Top + 30 - Me.Height
        Me.Left = label.Left + parentForm.Left

        Me.Width = label.Width

    End Sub
    Private Sub EmailBodyPreview_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        'Deselects any selected text
        txtPreview.SelectionLength = 0

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

        Me.Close()

    End Sub
    ''' <summary>
    ''' Any switch away dismisses the preview, so clicking elsewhere closes it without Escape or
    ''' Close.
    ''' </summary>
    Private Sub EmailBodyPreview_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate

        Me.Close()

    End Sub

    Private Sub EmailBodyPreview_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp

        'Option to manually close snippet

        If e.KeyCode = Keys.Escape Then

            Me.Close()

        End If

    End Sub

    Private Sub txtPreview_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPreview.KeyDown

        'Ctrl + A: Select all

        If e.Control And e.KeyCode = Keys.A Then

            txtPreview.SelectAll()

        End If

    End Sub
    Private Sub txtPreview_KeyUp(sender As Object, e As KeyEventArgs) Handles txtPreview.KeyUp

        'Option to manually close snippet

        If e.KeyCode = Keys.Escape Then

            Me.Close()

        End If

    End Sub
    Private Sub EmailBodyPreview_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus

        Me.Close()

    End Sub
End Class
