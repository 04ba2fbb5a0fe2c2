Imports System.IO
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Plays Outlook for the tests: one Outlook (the stand-in, its store in a folder of its own) that loads the add-in once,
''' as Outlook does at its start, and opens explorer and inspector windows on mails.
''' </summary>
Public Module OutlookHost
    Private _app As Outlook.Application
    Private _addIn As ThisAddIn

    Public Function App() As Outlook.Application
        If _app Is Nothing Then
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", Path.Combine(Path.GetTempPath(), "outlook-010-" & Guid.NewGuid().ToString("N")))
            _app = New Outlook.Application()
            _addIn = New ThisAddIn(New Microsoft.Office.Tools.Outlook.Factory(), _app)
            _addIn.OnStartup()
        End If
        Return _app
    End Function

    Public Function Folder(kind As Outlook.OlDefaultFolders) As Outlook.MAPIFolder
        Return App().GetNamespace("MAPI").GetDefaultFolder(kind)
    End Function

    ''' <summary>A mail delivered into the Inbox.</summary>
    Public Function IncomingMail(subject As String, from As String, body As String) As Outlook.MailItem
        Dim mail = CType(App().CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.Subject = subject
        mail.Body = body
        mail.To = "me@weldavan.test"
        mail.SenderName = from
        mail.SenderEmailAddress = from
        mail.Sent = True
        mail.SentOn = New Date(2026, 12, 1, 9, 30, 0)
        mail.Move(Folder(Outlook.OlDefaultFolders.olFolderInbox))
        Return mail
    End Function

    ''' <summary>Opens an explorer on the Inbox with these mails selected and brings it to the front.</summary>
    Public Function OpenExplorer(ParamArray selected As Outlook.MailItem()) As Outlook.Explorer
        Dim explorer = App().Explorers.Add(Folder(Outlook.OlDefaultFolders.olFolderInbox))
        For Each mail In selected
            explorer.AddToSelection(mail)
        Next
        CType(explorer, Outlook._Explorer).Activate()
        Return explorer
    End Function

    Public Function OpenInspector(mail As Outlook.MailItem) As Outlook.Inspector
        Dim inspector = App().Inspectors.Add(mail)
        CType(inspector, Outlook._Inspector).Activate()
        Return inspector
    End Function

    Public Function Captions(window As Object) As String()
        Dim bar As Microsoft.Office.Core.CommandBar = window.CommandBars("WeldaVan CRM")
        Return Enumerable.Range(1, bar.Controls.Count).Select(Function(i) bar.Controls(i).Caption).ToArray()
    End Function

    ''' <summary>Clicks a button of the window's CRM toolbar.</summary>
    Public Sub Click(window As Object, caption As String)
        Dim bar As Microsoft.Office.Core.CommandBar = window.CommandBars("WeldaVan CRM")
        Enumerable.Range(1, bar.Controls.Count).Select(Function(i) bar.Controls(i)).Single(Function(c) c.Caption = caption).Execute()
    End Sub
End Module
