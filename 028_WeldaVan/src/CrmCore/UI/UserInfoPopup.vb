' Shows a small popup with the signed-in client's name, email and profile picture, with links to
' web pages on the installation's domain, a logout action and the user's own contact record. Each
' link handler does its action and then closes the form, and any exception goes to the shared
' error handler. The form closes itself when it loses activation and undoes any resize, so it acts
' as a short-lived flyout. On closing it clears the host form's HasOpenDialog flag.
Imports WeldaVan.CrmCore
Imports WeldaVan.CrmCore.Interfaces

Namespace CrmCore.UI
Class UserInfoPopup : Inherits Form

   ''' <summary>
   ''' Kept from the constructor; only its Contno is read later, to build the profile image URL.
   ''' </summary>
   Private _clientInfo As WeldaVan.STS.ClientInfo

   Public Sub New(clientInfo As WeldaVan.STS.ClientInfo)

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      _clientInfo = clientInfo

      Me.MaximizeBox = False
      Me.ShowInTaskbar = False

      Extensions.ScaleFont(Me.lblTitle, True)
      Me.lblTitle.Text = clientInfo.Name
      Me.lblEmail.Text = clientInfo.Email

      ' Setting ImageLocation makes the PictureBox fetch the picture from this URL; a Contno of 42
      ' makes the URL end with contno=42.
      Me.pbUserImage.ImageLocation = "https://my." + App.SharedInstance.GetInstallation.Get365Domain + "/ProfilePicture.ashx?width=72&height=72&contno=" & _clientInfo.Contno

   End Sub

   Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
      Get
         ' Starts from the base parameters so their style bits stay set, then ORs in one extra
         ' extended-style bit.
         Dim args As CreateParams = MyBase.CreateParams
         args.ExStyle = args.ExStyle Or &H80
         Return args
      End Get
   End Property

   Protected Overrides Sub OnShown(e As EventArgs)
      MyBase.OnShown(e)
   End Sub

   Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
      ' Cleared on every close, including the automatic close on deactivation.
      CrmHostForm.Instance.HasOpenDialog = False
      MyBase.OnClosing(e)
   End Sub

   Protected Overrides Sub OnResize(e As EventArgs)
      MyBase.OnResize(e)
      ' Snaps any minimize or maximize back to the normal window state.
      Me.WindowState = FormWindowState.Normal
   End Sub

   Protected Overrides Sub OnDeactivate(ByVal e As System.EventArgs)

      MyBase.OnDeactivate(e)

      ' Dismisses the popup as soon as another window takes focus.
      Me.Close()

   End Sub

   Private Sub llblAboutMe_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblAboutMe.LinkClicked
      Try
         Process.Start("https://my." + App.SharedInstance.GetInstallation.Get365Domain + "/About.aspx".ToString)
         Me.Close()
      Catch ex As Exception
         WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
      End Try
   End Sub

   Private Sub llblAccountSettings_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblAccountSettings.LinkClicked
      Try
         Process.Start("https://my." + App.SharedInstance.GetInstallation.Get365Domain + "/Settings.aspx".ToString)
         Me.Close()
      Catch ex As Exception
         WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
      End Try
   End Sub

   Private Sub llblLogOut_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblLogOut.LinkClicked
      Try
         ' Hidden first so the popup is not left on screen while the logout action runs; it is
         ' closed only after that action returns.
         Me.Visible=False
         Application.CRM.DoAction("logout", "false")
         Me.Close()
      Catch ex As Exception
         WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
      End Try
   End Sub

   Private Sub lblMy365_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblMy365.LinkClicked
      Try
         Process.Start("https://my." + App.SharedInstance.GetInstallation.Get365Domain?.ToString)
         Me.Close()
      Catch ex As Exception
         WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
      End Try
   End Sub

   Private Sub llblMyRecord_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llblMyRecord.LinkClicked
      Try
         Dim user As String = App.SharedInstance.GetUserID()
         ' The user code is passed as a parameter through the ? placeholder rather than joined
         ' into the SQL text.
         Dim sql = "select contno from ""dba"".""user"" where usercode = ?"

         Dim contactNumber = App.SharedInstance.GetConnectionFactory.GetConnectionManager.ExecuteScalar(sql, user)
         ' A DBNull or any non-numeric result, such as Nothing, shows the message instead of
         ' opening a record.
         If contactNumber IsNot DBNull.Value AndAlso IsNumeric(contactNumber) Then
            WeldaVan.UI.WindowAction.LoadRecordInWeldaVanCRM("contact", contactNumber, Nothing)
         Else
            MessageBox.Show(WeldaVan.UI.Config.ParentForm, "You do not have a contact number set against your user record", "Braberex", MessageBoxButtons.OK, MessageBoxIcon.Information)
         End If
      Catch ex As Exception
         WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
      End Try
   End Sub

   Private Sub pnlHeader_Paint(sender As Object, e As PaintEventArgs) Handles pnlHeader.Paint

   End Sub
End Class
End Namespace
