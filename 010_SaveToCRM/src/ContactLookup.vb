' Lets the user add contacts' email addresses to the To, CC and BCC boxes of a mail item.
' initialise must run first. It copies the item's current recipients into the boxes, connects a
' contact search to the report control and restores the saved form size. A drill-down on a result,
' or a To/CC/BCC button, passes the contact id to putEmailIn, which loads the contact and appends
' its email. Backspace in any box removes the whole last entry at once.
Imports System.Drawing
Imports System.Windows.Forms
Imports WeldaVan.Core
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.DataWindow
Imports WeldaVan.XmlApi
Imports WeldaVan.UI.CRM.Search.Configuration
Imports Microsoft.VisualBasic

Public Class ContactLookup

#Region "Initialising"
    Public Sub initialise(ByVal item As MailItem)
        txtTo.Text = item.getRecipient(MailItem.RecipientType.RcpTo)
        txtCC.Text = item.getRecipient(MailItem.RecipientType.RcpCC)
        txtBCC.Text = item.getRecipient(MailItem.RecipientType.RcpBCC)
        Dim s As SearchBase = New ContactSearch
        ContactSearchReportControl.SetSearch(s)
        ' Any drill-down on a search result goes to HandleRecordSelected, which always adds the
        ' address to the To box.
        AddHandler Me.ContactSearchReportControl.DrillDown, AddressOf HandleRecordSelected

        ' The size comes from the values written in FormClosed. When no setting exists yet, the
        ' current designer size is the default.
        Me.Width = GetSetting("PSCRMSaveToCRM", "Settings", "width", Me.Width)
        Me.Height = GetSetting("PSCRMSaveToCRM", "Settings", "height", Me.Height)
    End Sub
    Private Function HandleRecordSelected(ByVal sender As Object, ByVal e As WeldaVan.UI.DataWindow.DrillDownService.DrillDownEventArgs) As Long
        ' Cancel is set before any work, so it is set even when no value arrives or loading fails.
        e.Cancel = True
        Try

            If Not e.Value Is Nothing Then
                putEmailIn(e.Value.ObjectId, txtTo)

            End If
        Catch ex As Exception
            HandleError(ex)
        End Try
    End Function

#End Region

#Region "Buttons"
    Private Sub btnTo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnTo.Click
        Dim value As ResultItem = Me.ContactSearchReportControl.GetSelectedValue
        putEmailIn(value.ObjectId, Me.txtTo)
    End Sub

    Private Sub putEmailIn(ByVal contno As String, ByRef textbox As TextBox)
        Dim c As New Contact(CRMApp)
        If contno <> "" Then
            c.Load(CInt(contno))

            Dim email As String

            email = c.GetItem(1, "contact_email")
            If email <> "" Then
                ' This is a plain substring test across all three boxes, whichever box is the
                ' target.
                If txtTo.Text.Contains(email) Or txtCC.Text.Contains(email) Or txtBCC.Text.Contains(email) Then
                    MsgBox(email & " is already in one of the email fields.", MsgBoxStyle.Exclamation, "Contact Lookup")
                    Exit Sub
                End If

                If textbox.Text <> "" Then
                    textbox.Text += "; "
                End If
                textbox.Text += email

            Else
                MsgBox("The selected contact doesn't have an email address.", MsgBoxStyle.Exclamation, "Contact Lookup")
            End If

        End If

    End Sub

    Private Sub btnCC_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCC.Click
        Dim value As ResultItem = Me.ContactSearchReportControl.GetSelectedValue
        putEmailIn(value.ObjectId, Me.txtCC)
    End Sub

    Private Sub btnBCC_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBCC.Click
        Dim value As ResultItem = Me.ContactSearchReportControl.GetSelectedValue
        putEmailIn(value.ObjectId, Me.txtBCC)
    End Sub

    Private Sub ContactLookup_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.ContactSearchReportControl.TriggerShown()
    End Sub

    Private Sub ContactLookup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' These values are stored so that initialise can restore the size the next time the dialog
        ' opens.
        SaveSetting("PSCRMSaveToCRM", "Settings", "width", Me.Width)
        SaveSetting("PSCRMSaveToCRM", "Settings", "height", Me.Height)
    End Sub

    ' Trap the KeyDown event.
    Private Sub txtTo_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtTo.KeyDown

        ' The key is suppressed only when processBackspace changed the text. So a normal
        ' one-character backspace still happens after a trailing space or in an empty box. sender
        ' is used late-bound, so any text box can share this code.
        If (e.KeyCode = Keys.Back) Then
            Dim before As String = sender.text
            Dim after As String = processBackspace(before)
            sender.text = after
            sender.SelectionStart = sender.text.length
            e.SuppressKeyPress = (after <> before)
        End If
    End Sub
    Private Function processBackspace(ByVal startstring As String) As String
        If Strings.Right(startstring, 1) = " " Or Strings.Right(startstring, 1) = " " Then Return startstring
        Dim lastindex As Int64 = startstring.LastIndexOf(";")
        If lastindex < 0 Then lastindex = 0

        Return Mid(startstring, 1, lastindex)

    End Function

    ''' <summary>
    ''' Same backspace handling as the To box, applied to CC; the BCC handler below repeats it
    ''' again.
    ''' </summary>
    Private Sub txtCC_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtCC.KeyDown
        If (e.KeyCode = Keys.Back) Then
            Dim before As String = sender.text
            Dim after As String = processBackspace(before)
            sender.text = after
            sender.SelectionStart = sender.text.length
            e.SuppressKeyPress = (after <> before)
        End If
    End Sub
    Private Sub txtBCC_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtBCC.KeyDown
        If (e.KeyCode = Keys.Back) Then
            Dim before As String = sender.text
            Dim after As String = processBackspace(before)
            sender.text = after
            sender.SelectionStart = sender.text.length
            e.SuppressKeyPress = (after <> before)
        End If
    End Sub

#End Region

End Class
