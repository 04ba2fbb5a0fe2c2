' Checks the CRM's Outlook helpers by reading back the items an Outlook interop Application has
' stored. The constructor points an environment variable at a fresh temporary directory. Each test
' calls the CRM code, then polls GetStoredItems until enough items appear or 60 seconds pass. The
' mail test checks recipient, subject, body prefix, display state and the MessageID user property.
' The other test checks that appointments and tasks carry an RTF body built from their fields, and
' Dispose clears the variable and deletes the directory.
Imports System.IO
Imports WeldaVan.CrmCore.Office
Imports OutlookStandIn = Microsoft.Office.Interop.Outlook

''' <summary>
''' Mail from the CRM: CreateEmail hands the mail to the out-of-process sender, which puts it into Outlook
''' (the stand-in keeps it), with the user properties that quick e-mail tagging sets for 010; appointments and
''' tasks get the HTML template as an RTF body (001's format providers).
''' </summary>
Public Class OutlookTests
    Implements IDisposable

    Private ReadOnly _store As String = Path.Combine(Path.GetTempPath(), "weldavan-outlook-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", _store)
    End Sub

    ''' <summary>
    ''' Polls every 250 ms, reading through a new Application each time. After 60 seconds it returns
    ''' whatever is stored even if there are fewer than count items, so the caller's assertions
    ''' report the shortfall instead of hanging.
    ''' </summary>
    Private Function WaitForItems(count As Integer) As IList(Of OutlookStandIn.OutlookItem)
        Dim until = Date.Now.AddSeconds(60)
        Do
            Dim items = New OutlookStandIn.Application().GetStoredItems()
            If items.Count >= count OrElse Date.Now > until Then Return items
            Threading.Thread.Sleep(250)
        Loop
    End Function

    <Fact>
    Public Sub CreateEmail_PutsTheTaggedMailIntoOutlookAndShowsIt()
        ' One tag named MessageID is passed. The assertions expect it back as a text user property
        ' with the value "msg-42".
        Dim tags As New Dictionary(Of String, Outlook.UserProperty) From {
            {"MessageID", New Outlook.UserProperty With {.Name = "MessageID", .Value = "msg-42"}}}

        Outlook.CreateEmail("someone@example.com", "Quote 42", "<p>Your quote</p>", tags)

        Dim mail = Assert.IsType(Of OutlookStandIn.MailItem)(Assert.Single(WaitForItems(1)))
        Assert.Equal("someone@example.com", mail.To)
        Assert.Equal("Quote 42", mail.Subject)
        ' StartsWith rather than Equal, because the stored body continues with "<br/>" and further
        ' content after the given HTML.
        Assert.StartsWith("<p>Your quote</p><br/>", mail.HTMLBody)
        Assert.True(mail.Displayed)
        Assert.Equal("msg-42", CStr(mail.UserProperties.Find("MessageID").Value))
        Assert.Equal(OutlookStandIn.OlUserPropertyType.olText, mail.UserProperties.Find("MessageID").Type)
    End Sub

    <Fact>
    Public Sub CreateAppointmentAndTask_GiveTheItemsTheHtmlTemplateAsRtf()
        ' This test signs in and watches dialogs because it uses an Outlook instance. The mail
        ' test calls the shared CreateEmail without either.
        TestApp.LoggedIn()
        TestApp.WatchDialogs()
        Dim outlook As New Outlook()

        outlook.CreateAppointment("contact", "42", "Call back about the quote", "Ask about the delivery date", "Ann Helper", "Helper Ltd", "Monday")
        outlook.CreateTask("contact", "42", "Send the brochure", "Post it first class", "Ann Helper", "Helper Ltd", "")

        TestApp.AssertNoErrorDialogs()
        Dim items = WaitForItems(2)
        Dim appointment = Assert.IsType(Of OutlookStandIn.AppointmentItem)(items.Single(Function(i) i.Subject = "Call back about the quote"))
        Dim task = Assert.IsType(Of OutlookStandIn.TaskItem)(items.Single(Function(i) i.Subject = "Send the brochure"))
        ' ASCII decoding is enough here, because every phrase searched for, like the "{\rtf"
        ' header, is plain ASCII.
        Dim appointmentRtf = Text.Encoding.ASCII.GetString(appointment.RTFBody)
        Dim taskRtf = Text.Encoding.ASCII.GetString(task.RTFBody)
        Assert.StartsWith("{\rtf", appointmentRtf)
        Assert.Contains("Call back about the quote", appointmentRtf)
        ' "a contact (42)" is built from the first two arguments, object type and id, and is
        ' followed by the contact and company names.
        Assert.Contains("You have been sent an appointment for a contact (42) for Ann Helper, Helper Ltd.", appointmentRtf)
        Assert.Contains("Ask about the delivery date", appointmentRtf)
        Assert.StartsWith("{\rtf", taskRtf)
        Assert.Contains("You have been sent a task for a contact (42) for Ann Helper, Helper Ltd.", taskRtf)
        Assert.Contains("Post it first class", taskRtf)
        Assert.True(appointment.Displayed AndAlso task.Displayed)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", Nothing)
        If Directory.Exists(_store) Then Directory.Delete(_store, True)
    End Sub
End Class
