Partial Public Class FormMain

    Private Sub FormMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' The form stays open but unseen, because closing it ends the application.
        Me.Visible = False
    End Sub


End Class
