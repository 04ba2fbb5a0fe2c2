''' <summary>
''' Picks the profile a new section of the monitor's configuration is for (MonitorConfigManagerForm's "Add
''' profile"): one of the saved login profiles (by id, the monitor's section key), or one typed in; profiles that
''' already have sections are not offered.
''' </summary>
Public Class ProfileSelectionForm
    Inherits WeldaVan.UI.Forms.BaseForm

    Friend WithEvents cmbProfile As New ComboBox With {.Location = New Point(12, 12), .Width = 250}
    Friend WithEvents cbOK As New Button With {.Text = "OK", .Location = New Point(106, 46)}
    Friend WithEvents cbCancel As New Button With {.Text = "Cancel", .Location = New Point(187, 46), .DialogResult = DialogResult.Cancel}
    Private ReadOnly _existing As String()

    ''' <param name="as_profile">The profile shown at first (Nothing: the first one offered).</param>
    ''' <param name="av_existingProfiles">Profiles that already have sections.</param>
    Public Sub New(as_profile As String, av_existingProfiles As String())
        _existing = If(av_existingProfiles, New String() {})
        Me.Text = "Select Profile"
        Me.ClientSize = New Size(274, 80)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.Controls.AddRange(New Control() {cmbProfile, cbOK, cbCancel})
        Me.AcceptButton = cbOK
        Me.CancelButton = cbCancel

        Try
            For Each lo_profile In New LoginHandler(GlobalSettings.GlobalAppObject).LoadProfiles().Profiles
                If Not IsExisting(CStr(lo_profile.Id)) Then cmbProfile.Items.Add(CStr(lo_profile.Id))
            Next
        Catch ex As Exception
            ' No saved logins readable: the profile is typed in.
        End Try

        cmbProfile.Text = If(as_profile, If(cmbProfile.Items.Count > 0, CStr(cmbProfile.Items(0)), ""))
    End Sub

    Public ReadOnly Property ProfileName As String
        Get
            Return cmbProfile.Text.Trim()
        End Get
    End Property

    Private Function IsExisting(as_profile As String) As Boolean
        Return _existing.Any(Function(p) p.Equals(as_profile, StringComparison.InvariantCultureIgnoreCase))
    End Function

    Private Sub cbOK_Click(sender As Object, e As EventArgs) Handles cbOK.Click
        If ProfileName.Length = 0 OrElse IsExisting(ProfileName) Then
            MessageBox.Show(Me, "Please select a profile that has no settings yet.", Me.Text)
            Return
        End If

        Me.DialogResult = DialogResult.OK
    End Sub
End Class
