Imports System.Net
Imports System.Windows.Forms
Imports WeldaVan.Messaging
Imports WeldaVan.UI.ErrorHandler

Namespace Messaging
''' <summary>
''' SetMessageDetails must be called before the dialog is shown, because OnShown reads the contact
''' count and an unset list throws there.
''' </summary>
Public Class PreviewMessageDialog

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Replaces the image set in the designer.
        pctMessage.Image = WeldaVan.UI.Resources.PSCRM32.icons_general_mail_32_mail_png

        pbNext.Image = WeldaVan.UI.Resources.PSCRM32.other_navigation_play_32_play_png
        pbLast.Image = WeldaVan.UI.Resources.PSCRM32.other_navigation_last_32_last_png
        pbFirst.Image = WeldaVan.UI.Resources.PSCRM32.other_navigation_first_32_first_png
        pbPrev.Image = WeldaVan.UI.Resources.PSCRM32.other_navigation_playback_32_playback_png

    End Sub


    ''' <summary>Encodes all the special html characters and displays the result in the WebBrowser.</summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)

        Dim message = _message

        ' SMS text is plain, so it is encoded to stop markup being read and wrapped in pre to keep
        ' its line breaks; email text is shown as HTML.
        If _messageType = MessageType.SMS Then

            ' Encode any special characters
            message = "<pre>" & WebUtility.HtmlEncode(message) & "</pre>"

        End If

        ' The unmerged message is shown first and stays if no contact can be loaded.
        webBrowser.DocumentText = message

        ' The form has now been initialized, so lets display a message
        PerformFirst()

        ' If we do not succeed you see the default message
        If _selectedIndex < 0 Then
            ' The index is below zero only when the contact list was empty, so PerformFirst
            ' returned without loading a contact.
            webBrowser.DocumentText = message
        End If

    End Sub

#Region "Private DisplayMessage Method - Displays the current message"

    ''' <summary>Displays the current Selected message in the preview browser.</summary>
    Private Sub DisplayMessage()

        ' The merge runs through the progress dialog, and _displayMessage writes to the browser
        ' through Invoke so that it still works if the action runs off the UI thread.
        Using dlg As New WeldaVan.UI.Forms.ProgressForm

            dlg.SetAction(Sub(obj) _displayMessage(), "Loading Preview...", Nothing)
            dlg.ShowDialog(Me)

        End Using
    End Sub

    Private Sub _displayMessage()

        ' A separate app instance is used for each merge and is disposed when it finishes.
        Using appObject = App.SharedInstance.GetNewAppInstance(True)
            Using mdf As New WeldaVan.XmlApi.Common.SearchAndReplace(appObject)
                ' creates a masage to look up
                Dim Custom = New Dictionary(Of String, String)
                ' The "message" key must match the key read from the merged result.
                Custom.Add("message", _message)

                ' An out-of-range index yields an empty id.
                Dim mergedMessage = mdf.MergeFields(Custom, "contact", GetSelectedObjectId(), appObject.GetUserID(), Nothing, Nothing)

                Me.Invoke(Sub()
                              ' Clear the brwoser as reloading on top of a blank page causes issues
                              webBrowser.Navigate("about:blank")
                              ' Reload the browser document body
                              webBrowser.Document.Write(String.Empty)

                              ' Send the replaced data to the browser; SMS text is encoded and kept in pre as in OnShown
                              Dim merged = mergedMessage("message")
                              If _messageType = MessageType.SMS Then
                                  merged = "<pre>" & WebUtility.HtmlEncode(merged) & "</pre>"
                              End If
                              webBrowser.Document.Write(merged)
                          End Sub)
            End Using
        End Using

    End Sub

#End Region

#Region "Private btnClose_Click Method - Closes the dialog"

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

#End Region

#Region "Selection Options - Navigation, a method to set the options and a sub to handle navigation"

    ''' <summary>Sets the objects to display and performs minor validation on it..</summary>
    ''' <param name="contactList">A list of contact_contno values</param>
    Public Sub SetMessageDetails(messageType As MessageType, message As String, contactList As IEnumerable(Of Integer))
        _messageType = messageType
        _message = message
        _contactList = contactList

        ' set the selected index to 0, not 1 => offsets null or 0 items
        If _contactList.Count < 1 Then
            _selectedIndex = -1
        Else
            _selectedIndex = 0

        End If

    End Sub

    ''' <summary>Locates the currently selected object Id.</summary>
    ''' <returns>A single contact_contno value.</returns>
    Private Function GetSelectedObjectId() As String
        If _selectedIndex < 0 OrElse _selectedIndex >= _contactList.Count Then
            Return ""
        End If

        Return _contactList(_selectedIndex)

    End Function

    ''' <summary>Performs the process of loading next contact.</summary>
    Private Sub PerformNext()

        ' This also covers an empty list: the index is -1 and Count - 1 is -1, so nothing happens.
        If _selectedIndex = _contactList.Count - 1 Then  ' - 1 to offset array being 0 based
            Return
        End If

        _selectedIndex += 1

        ' The value has been loaded, now perform the txt update (via the vist method)
        DisplayMessage()

    End Sub

    ''' <summary>Performs the process of loading the previous contact.</summary>
    Private Sub PerformPrevious()

        ' At the first contact (0) or with an empty list (-1) nothing happens.
        If _selectedIndex < 1 Then  ' set to 1 to offset array being 0 based
            Return
        End If

        _selectedIndex -= 1

        ' The value has been loaded, now perform the txt update (via the visit method)
        DisplayMessage()

    End Sub

    Private Sub PerformFirst()

        If _contactList.Count = 0 Then
            Return
        End If

        _selectedIndex = 0

        ' The value has been loaded, now perform the txt update (via the visit method)
        DisplayMessage()

    End Sub

    Private Sub PerformLast()

        If _contactList.Count = 0 Then
            Return
        End If

        _selectedIndex = _contactList.Count - 1

        ' The value has been loaded, now perform the txt update (via the visit method)
        DisplayMessage()

    End Sub

#End Region

#Region "Private Members to track the iteration and values to fetch - Also some buttons"

    Private _message As String
    Private _messageType As MessageType
    Private _contactList As IEnumerable(Of Integer)

    Private _selectedIndex As Integer


    ''' <summary>
    ''' Errors are passed to ExceptionManager so that a failed merge does not escape the click
    ''' handler.
    ''' </summary>
    Private Sub pbNext_Click(sender As Object, e As EventArgs) Handles pbNext.Click

        Try
            PerformNext()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub pbFirst_Click(sender As Object, e As EventArgs) Handles pbFirst.Click

        Try
            PerformFirst()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub pbLast_Click(sender As Object, e As EventArgs) Handles pbLast.Click

        Try
            PerformLast()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    Private Sub pbPrev_Click(sender As Object, e As EventArgs) Handles pbPrev.Click

        Try
            PerformPrevious()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub
#End Region

End Class
End Namespace
