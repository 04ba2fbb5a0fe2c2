Partial Public Class Form1

    Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The form stays open but unseen, because closing it ends the application.
        Me.Visible = False
    End Sub


End Class
