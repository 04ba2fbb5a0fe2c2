' Relays clicks on the toggle label as this bar control's own Click event.
Namespace CRM.Search.Controls
Public Class AdvancedSearchReturnToQueryBarControl

    Private Sub lblToggle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblToggle.Click
        InvokeOnClick(Me, e)
    End Sub
End Class
End Namespace
