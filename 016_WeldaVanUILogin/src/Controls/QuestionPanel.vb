' Shows Text in a centred label with Yes and No buttons beneath it. The first click removes the
' panel from its parent, raises Closed with that button's DialogResult and disposes the panel.
Namespace Controls
''' <summary>
''' An overlay that asks its Text as a question with Yes and No buttons, raises Closed with the
''' answer and then removes itself.
''' </summary>
Friend Class QuestionPanel
    Inherits Panel

    Public Event Closed(result As DialogResult)

    Private ReadOnly _question As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly _buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}

    Public Sub New()
        BackColor = Color.FromArgb(230, 30, 30, 30)
        ForeColor = Color.White
        Dim noButton As New Button With {.Text = "No", .DialogResult = DialogResult.No, .FlatStyle = FlatStyle.Flat}
        Dim yesButton As New Button With {.Text = "Yes", .DialogResult = DialogResult.Yes, .FlatStyle = FlatStyle.Flat}
        AddHandler noButton.Click, AddressOf Button_Click
        AddHandler yesButton.Click, AddressOf Button_Click
        ' RightToLeft flow puts No at the right edge and Yes to its left.
        _buttons.Controls.AddRange({noButton, yesButton})
        ' The label is added before the bottom-docked button row, so the row is docked first and
        ' the label fills what remains.
        Controls.Add(_question)
        Controls.Add(_buttons)
    End Sub

    Public Overrides Property Text As String
        Get
            Return _question.Text
        End Get
        Set(value As String)
            _question.Text = value
        End Set
    End Property

    Private Sub Button_Click(sender As Object, e As EventArgs)
        Parent?.Controls.Remove(Me)
        RaiseEvent Closed(CType(sender, Button).DialogResult)
        ' Closed handlers run while the panel is detached but not yet disposed.
        Dispose()
    End Sub
End Class
End Namespace
