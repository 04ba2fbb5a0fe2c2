''' <summary>
''' Dialog that asks which account the service should run as: OK accepts the default account at
''' once, or, when the other-account option is chosen, requires a non-blank username and password
''' and copies them into the public properties for the caller to read after the dialog returns OK.
''' </summary>
Public Class ServiceUserLogin

    Public Property UserName As String = ""
    Public Property Password As String = ""
    Public Property UseOtherAccount As Boolean = False

    Private Sub cbOk_Click(sender As Object, e As EventArgs) Handles cbOk.Click
        If rbOtherAccount.Checked Then
            If Not String.IsNullOrWhiteSpace(txtAccount.Text) AndAlso Not String.IsNullOrWhiteSpace(txtPassword.Text) Then
                Me.UseOtherAccount = True
                Me.UserName = txtAccount.Text
                Me.Password = txtPassword.Text

                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                MsgBox("Please fill in the username and password you want the service to run as.", MsgBoxStyle.OkOnly, "Service User Login")
            End If
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The credential fields are enabled only while the other-account option is selected.
    ''' </summary>
    Private Sub rbOtherAccount_CheckedChanged(sender As Object, e As EventArgs) Handles rbOtherAccount.CheckedChanged
        If rbOtherAccount.Checked Then
            txtAccount.Enabled = True
            txtPassword.Enabled = True
            lblPassword.Enabled = True
        Else
            txtAccount.Enabled = False
            txtPassword.Enabled = False
            lblPassword.Enabled = False
        End If
    End Sub

End Class
