' Lets the user choose a saved login profile, add or remove profiles, and log in with the chosen
' one. The combo box holds the working list: profiles are loaded into it from LoginHandler, and
' after a deletion its whole contents are saved back and reloaded. When the form is shown with no
' profiles, the profile dialog opens at once. Logging in puts the profile's token on the app and
' asks the handler for WhoAmI. A positive profile id records the profile for GetSelectedProfile
' and sets DialogResult to OK.
Imports WeldaVan
Imports WeldaVan.UI
Imports WeldaVan.UI.ErrorHandler
Imports System.Threading.Tasks

Public Class LoginForm
    Inherits WeldaVan.UI.Forms.BaseForm

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Every profile and login action uses _app and _loginHandler, and only this constructor sets
    ''' them.
    ''' </summary>
    Sub New(app As App)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _app = app
        _loginHandler = New LoginHandler(_app)
    End Sub

    Private Sub llAddNewProfile_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llAddNewProfile.LinkClicked
        Try
            AddNewProfile()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub AddNewProfile()
        ' ManageProfiles gets the same handler, and the list is reloaded only when it returns OK;
        ' the controls are refreshed either way.
        Using frm As New ManageProfiles(_app, _loginHandler)
            If frm.ShowDialog(Me) = DialogResult.OK Then
                LoadProfiles()
            End If
        End Using
        UpdateControls()
    End Sub

    Private Sub LoadProfiles()
        Dim profilesList As LoginHandler.ProfilesList = _loginHandler.LoadProfiles

        cmbProfiles.Items.Clear()
        cmbProfiles.Items.AddRange(profilesList.Profiles.ToArray)
        If cmbProfiles.Items.Count > 0 Then
            ' Selecting the first profile enables Remove, and Login is usable without the user
            ' picking one first.
            cmbProfiles.SelectedIndex = 0
        End If
        UpdateControls()
    End Sub

    Friend Function GetSelectedProfile() As LoginHandler.Profile
        Return _selectedProfile
    End Function

    Private Sub UpdateControls()
        ' Login and the combo need at least one profile, while Remove also needs a selection.
        Dim enableCtrls As Boolean = cmbProfiles.Items.Count >= 1
        cbLogin.Enabled = enableCtrls
        cmbProfiles.Enabled = enableCtrls
        llRemove.Enabled = cmbProfiles.SelectedIndex >= 0
    End Sub

    Private Sub DeleteSelectedProfile()
        Try
            If cmbProfiles.SelectedIndex < 0 Then
                Return
            End If
            Dim selectProfile As LoginHandler.Profile = CType(cmbProfiles.SelectedItem, LoginHandler.Profile)
            ' Only Yes deletes; No and Cancel just refresh the controls.
            If MessageBox.Show("Are you sure you wish to delete profile '" & selectProfile.Name & "'?", Config.ApplicationTitle, MessageBoxButtons.YesNoCancel) = DialogResult.Yes Then
                Dim selectedItem = cmbProfiles.SelectedItem
                cmbProfiles.Items.Remove(cmbProfiles.SelectedItem)
                ' The remaining combo items are saved as the complete list and then reloaded, so
                ' with three profiles deleting the second stores two and selects the first.
                SaveProfiles()
                LoadProfiles()
            End If
            UpdateControls()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub SaveProfiles()
        Dim profList As New LoginHandler.ProfilesList
        For Each p As LoginHandler.Profile In cmbProfiles.Items
            profList.Profiles.Add(p)
        Next
        _loginHandler.SaveProfiles(profList)
    End Sub

    Private Sub cmbProfiles_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbProfiles.SelectedIndexChanged
        Try
            UpdateControls()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub LoginForm_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        Try
            LoadProfiles()
            If cmbProfiles.Items.Count = 0 Then
                AddNewProfile()
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub llRemove_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llRemove.LinkClicked
        Try
            DeleteSelectedProfile()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private _loginHandler As LoginHandler
    ''' <summary>
    ''' Set only after a successful login and stays Nothing otherwise.
    ''' </summary>
    Private _selectedProfile As LoginHandler.Profile
    Private _app As App

    Private Async Function Login() As Task
        If cmbProfiles.SelectedIndex >= 0 Then
            Dim selectedProfile As LoginHandler.Profile
            selectedProfile = CType(cmbProfiles.SelectedItem, LoginHandler.Profile)
            ' The token must be set before GetWhoAmI so that the request uses it, and it remains
            ' set if the login fails.
            _app.ODataToken = selectedProfile.Token
            Dim whoAmI = Await GetWhoAmI()
            ' Nothing means the user declined to retry, so removal of this profile is offered,
            ' still behind the confirmation prompt.
            If whoAmI Is Nothing Then
                DeleteSelectedProfile()
            Else
                Dim profileId As Integer = whoAmI.ProfileId
                ' An id below 1, such as 0, leaves the form open with a message.
                If profileId < 1 Then
                    MessageBox.Show(Me, "The selected profile is not valid", Config.ApplicationTitle)
                Else
                    _selectedProfile = selectedProfile
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If
            End If
        End If
    End Function

    Private Async Function GetWhoAmI() As Task(Of WeldaVan.Models.WhoAmI)
        ' Each attempt creates its own dialog, which the Finally block disposes whether the call
        ' succeeds or fails.
        Dim frmRetryOrRemove As New RetryOrRemove()
        Dim lastError As Exception
        Try ' Get WhoAmI assuming the token is still valid
            Return Await _loginHandler.GetWhoAmI(1)
        Catch ex As Exception
            lastError = ex
            ' Any result other than OK gives up; OK falls through to a recursive retry, which
            ' repeats for as long as the user keeps choosing OK.
            If Not frmRetryOrRemove.ShowDialog = DialogResult.OK Then
                Return Nothing
            End If
        Finally
            frmRetryOrRemove.Dispose()
        End Try
        ' If user clicked OK, try again
        Return Await GetWhoAmI()
    End Function

    Private Async Sub cbLogin_Click(sender As System.Object, e As System.EventArgs) Handles cbLogin.Click
        Try
            ' Awaiting Login lets this Async Sub handler catch its exceptions and pass them to
            ' ExceptionManager.
            Await Login()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
