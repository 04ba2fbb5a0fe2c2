''' <summary>
''' Asks for one line of text. When an entry is required, OK with a blank entry shows the given
''' message and keeps the box open.
''' </summary>
Public Class frmInputBox
    Inherits System.Windows.Forms.Form

    Private ib_required As Boolean
    Private is_requiredMessage As String
    Private WithEvents txtInput As New TextBox With {.Left = 12, .Top = 12, .Width = 300}
    Private WithEvents btnOK As New Button With {.Text = "OK", .Left = 156, .Top = 44}
    ''' <summary>
    ''' Because its DialogResult is Cancel, clicking it closes the form without going through the
    ''' required check.
    ''' </summary>
    Private btnCancel As New Button With {.Text = "Cancel", .Left = 237, .Top = 44, .DialogResult = DialogResult.Cancel}

    Public Sub New(ByVal ab_required As Boolean, ByVal as_requiredMessage As String, ByVal as_default As String)
        ib_required = ab_required
        is_requiredMessage = as_requiredMessage
        Me.Text = My.Application.Info.Title
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.ClientSize = New Size(324, 78)
        Me.Controls.AddRange(New Control() {txtInput, btnOK, btnCancel})
        ' Pressing Enter clicks OK, so it also goes through the required check in btnOK_Click.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        txtInput.Text = as_default
    End Sub

    ''' <summary>
    ''' Returns the text exactly as typed, without trimming; read it after the form has closed.
    ''' </summary>
    Public ReadOnly Property InputEntered() As String
        Get
            Return txtInput.Text
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Trim makes an entry of only spaces count as blank. Returning here leaves DialogResult
        ' unset, so the form stays open.
        If ib_required AndAlso txtInput.Text.Trim = "" Then
            MessageBox.Show(Me, is_requiredMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Setting DialogResult closes the form when it is shown modally.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
