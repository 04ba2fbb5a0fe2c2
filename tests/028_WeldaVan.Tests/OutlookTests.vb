Imports System.IO
Imports WeldaVan.CrmCore.Office
Imports OutlookStandIn = Microsoft.Office.Interop.Outlook

''' <summary>
''' Mail from the CRM: CreateEmail hands the mail to the out-of-process sender, which puts it into Outlook
''' (the stand-in keeps it), with the user properties that quick e-mail tagging sets for 010.
''' </summary>
Public Class OutlookTests
    Implements IDisposable

    Private ReadOnly _store As String = Path.Combine(Path.GetTempPath(), "weldavan-outlook-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", _store)
    End Sub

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
        Dim tags As New Dictionary(Of String, Outlook.UserProperty) From {
            {"MessageID", New Outlook.UserProperty With {.Name = "MessageID", .Value = "msg-42"}}}

        Outlook.CreateEmail("someone@example.com", "Quote 42", "<p>Your quote</p>", tags)

        Dim mail = Assert.IsType(Of OutlookStandIn.MailItem)(Assert.Single(WaitForItems(1)))
        Assert.Equal("someone@example.com", mail.To)
        Assert.Equal("Quote 42", mail.Subject)
        Assert.StartsWith("<p>Your quote</p><br/>", mail.HTMLBody)
        Assert.True(mail.Displayed)
        Assert.Equal("msg-42", CStr(mail.UserProperties.Find("MessageID").Value))
        Assert.Equal(OutlookStandIn.OlUserPropertyType.olText, mail.UserProperties.Find("MessageID").Type)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", Nothing)
        If Directory.Exists(_store) Then Directory.Delete(_store, True)
    End Sub
End Class
