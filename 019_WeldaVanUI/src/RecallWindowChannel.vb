''' <summary>
''' Exposed to the recall window page as AppHost, carrying the token, user, environment and object
''' details the page reads, and letting script close the owning CreateRecallForm with a Cancel or OK
''' DialogResult.
''' </summary>
Public Class RecallWindowChannel

  Public Property AccessToken As String
  Public Property UserCode As String
  Public Property IsAdministrator As Boolean
  Public Property Environment As String
  Public Property RecallUser As String
  Public Property ObjectId As Integer
  Public Property ObjectType As String

  Private _parent As CreateRecallForm

  Public Sub New(parent As CreateRecallForm)
    _parent = parent
  End Sub

  ' This will close the form
  Public Sub CancelParentForm()
    _parent.DialogResult = System.Windows.Forms.DialogResult.Cancel
    _parent.Close()
  End Sub

  Public Sub CompleteParentForm()
    _parent.DialogResult = System.Windows.Forms.DialogResult.OK
    _parent.Close()
  End Sub
End Class
