Namespace CrmCore.UI
Public Class ReleaseNotesDialog
        ''' <summary>
        ''' CrmHostForm.Instance must exist before this dialog is built, because its icon replaces
        ''' the one set by the designer.
        ''' </summary>
        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            Me.Icon = CrmHostForm.Instance.Icon
        End Sub

        Private Sub llblReleaseNotes_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblReleaseNotes.LinkClicked

    End Sub
    End Class
End Namespace
