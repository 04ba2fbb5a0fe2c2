' Search dialog that closes on OK only when the selected search type's control returns a
' drill-down result of at least 1; otherwise it warns the user.
Namespace CRM.Search
Public Class SearchForm

    Sub New()

        Me.InitializeComponent()
        Me.BackColor = Config.ActiveTheme.BackgroundColour

    End Sub

    Protected Overrides Sub OnOkClicked(ByVal e As Object)

        If MainSearchControl.GetSelectedSearchType().GetSearchTypeControl(True).DrillDown() < 1 Then
            MsgBox("You must select a row first.", , Config.ApplicationTitle)
        Else
            MyBase.OnOkClicked(e)
        End If

    End Sub
End Class
End Namespace
