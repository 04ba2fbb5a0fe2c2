Namespace CrmCore.UI

  ''' <summary>
  ''' The ribbon's dialler: a small popup with a number box. Dial posts the number as the shell's
  ''' "tel" action (the telephony plug-in dials it); the popup closes when it loses focus.
  ''' </summary>
  Friend Class TapiDiallerPopup
    Inherits System.Windows.Forms.Form

    Private ReadOnly txtNumber As New TextBox With {.Location = New Point(8, 8), .Width = 150}
    Private WithEvents btnDial As New Button With {.Text = "Dial", .Location = New Point(164, 6), .Width = 60}

    Public Sub New()
      Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
      Me.ShowInTaskbar = False
      Me.StartPosition = FormStartPosition.Manual
      Me.Text = "Dialler"
      Me.ClientSize = New Size(232, 38)
      Me.AcceptButton = btnDial
      Me.Controls.Add(txtNumber)
      Me.Controls.Add(btnDial)
    End Sub

    Private Sub btnDial_Click(sender As Object, e As EventArgs) Handles btnDial.Click
      Dim number = Trim(txtNumber.Text)
      If number = "" Then Return
      Close()
      Application.CRM.ProcessAction("system-default:tel:" & number)
    End Sub

    Protected Overrides Sub OnDeactivate(e As EventArgs)
      MyBase.OnDeactivate(e)
      Close()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
      CrmHostForm.Instance.HasOpenDialog = False
      MyBase.OnFormClosed(e)
    End Sub
  End Class

End Namespace
