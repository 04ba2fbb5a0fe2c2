' Builds the critical-error dialog in code: a message label at the top, a read-only scrolling
' details box filling the middle and a Close button at the bottom that Enter also triggers.
' SetErrorObject fills the label and the details box from one ErrorObject.
Imports WeldaVan.ErrorHandler

Namespace ErrorHandler
    ''' <summary>
    ''' The dialog for an error the CRM cannot carry on from: the message, and the details to copy
    ''' for support.
    ''' </summary>
    Public Class CriticalErrorForm
        Inherits Form

        Private ReadOnly _message As New System.Windows.Forms.Label With {.Dock = DockStyle.Top, .Height = 48, .Padding = New Padding(8)}
        Private ReadOnly _details As New System.Windows.Forms.TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
        ''' <summary>
        ''' Because DialogResult is OK, a click closes the dialog when it is shown modally.
        ''' </summary>
        Private ReadOnly _close As New System.Windows.Forms.Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}

        Public Sub New()
            Text = Config.ApplicationTitle
            Size = New Size(560, 380)
            StartPosition = FormStartPosition.CenterParent
            ' The Fill text box is added first, so docking gives it only the space left between
            ' the top label and the bottom button.
            Controls.Add(_details)
            Controls.Add(_message)
            Controls.Add(_close)
            AcceptButton = _close
        End Sub

        ''' <summary>
        ''' A Nothing argument throws here, because both lines dereference it.
        ''' </summary>
        Public Sub SetErrorObject(errorObject As ErrorObject)
            _message.Text = errorObject.DetailedErrorMessage
            _details.Text = errorObject.ToString()
        End Sub
    End Class
End Namespace
