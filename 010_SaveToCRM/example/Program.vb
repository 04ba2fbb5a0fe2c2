Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Plays Outlook's part for the Save to CRM add-in, and no more: Outlook (the stand-in) gets a mail in its Inbox, loads
''' the add-in, opens an explorer on the Inbox with the mail selected and an inspector on the mail, and clicks the
''' add-in's buttons: "Save to CRM" in the explorer, then "CRM Contact Lookup" in the inspector. What the add-in does
''' from there (its CRM login, its dialogs) is the add-in's own.
''' </summary>
Module Program
    Sub Main()
        Dim app As New Outlook.Application()
        Dim mail = CType(app.CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.Subject = "RE: Order 1001"
        mail.Body = "Please send the order."
        mail.To = "me@example.com"
        mail.SenderName = "Ann Tester"
        mail.SenderEmailAddress = "ann.tester@example.com"
        mail.Sent = True
        mail.SentOn = Date.Now
        mail.Move(app.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox))

        Dim addIn As New SaveToCRM.ThisAddIn(New Microsoft.Office.Tools.Outlook.Factory(), app)
        addIn.OnStartup()

        Dim explorer = app.Explorers.Add(app.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox))
        explorer.AddToSelection(mail)
        CType(explorer, Outlook._Explorer).Activate()
        Dim inspector = app.Inspectors.Add(mail)
        CType(inspector, Outlook._Inspector).Activate()

        For Each window As Object In {explorer, inspector}
            Dim bar As Microsoft.Office.Core.CommandBar = window.CommandBars("WeldaVan CRM")
            For i = 1 To bar.Controls.Count
                Console.WriteLine(window.GetType().Name & ": " & bar.Controls(i).Caption)
            Next
        Next
        Click(explorer, "Save to CRM")
        Click(inspector, "CRM Contact Lookup")
    End Sub

    Private Sub Click(window As Object, caption As String)
        Dim bar As Microsoft.Office.Core.CommandBar = window.CommandBars("WeldaVan CRM")
        For i = 1 To bar.Controls.Count
            If bar.Controls(i).Caption = caption Then bar.Controls(i).Execute()
        Next
    End Sub
End Module
