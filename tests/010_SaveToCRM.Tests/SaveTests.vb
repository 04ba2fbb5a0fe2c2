' Runs the add-in's Save to CRM flows end to end: a toolbar click in an explorer or inspector, and
' the save that sending a CRM-made mail triggers. Results are checked through the CRM database
' rows, the dialogs and messages seen, and the actions sent to the CRM frame. Each instance makes
' its own random contact, division and document type in the constructor, and Dispose deletes them
' with their documents and blobs, so runs do not share rows. Dialog steps are queued, through
' ChooseDocumentType, ChooseContact or inline, before the action that raises the dialogs. Each
' test then asserts that no errors were recorded and, in most cases, that no step is left.
Imports System.IO
Imports WeldaVan.UI.CRM.General
Imports WeldaVan.UI.CRM.Search.Controls
Imports WeldaVan.UI.DataWindow
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Save to CRM: the add-in asks for the document type and the record, saves each mail as a document of that record with
''' the mail file as its blob, marks the mail, and opens the record in the CRM.
''' </summary>
Public Class SaveTests
    Implements IDisposable

    ''' <summary>
    ''' Seeded from a new GUID's hash so instances created in quick succession still draw different
    ''' numbers.
    ''' </summary>
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    ''' <summary>
    ''' Builds 'stcrm' plus the first 8 hex digits of a GUID, for example stcrm3f9a1c2b, which tags
    ''' this test's names, mail domain and search text.
    ''' </summary>
    Private ReadOnly _prefix As String = "stcrm" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Nine-digit numbers from 100000000 up to 899999999, since the upper bound of Next is
    ''' exclusive.
    ''' </summary>
    Private ReadOnly _contno As Integer = _ids.Next(100000000, 900000000)
    Private ReadOnly _divno As Integer = _ids.Next(100000000, 900000000)
    ''' <summary>
    ''' Substring(5) drops 'stcrm', so stcrm3f9a1c2b gives the type code ST3F9A1C2B.
    ''' </summary>
    Private ReadOnly _docType As String = "ST" & _prefix.Substring(5).ToUpper()
    Private ReadOnly _dialogs As New DialogDriver()
    ''' <summary>
    ''' Records the commands the add-in sends to the CRM in Actions, which tests compare exactly.
    ''' </summary>
    Private ReadOnly _crm As New CrmFrame()
    ''' <summary>
    ''' Filled once, by the first ChooseContact step to run, with the record-type node texts the
    ''' dialog offers.
    ''' </summary>
    Private _recordTypes As String()

    Public Sub New()
        OutlookHost.App()
        Crm.LogIn()
        Crm.ResetSettings()
        Crm.Execute("insert into dba.doctype (doctypecd, typedesc, email) values (?, 'Saved e-mail', 1)", _docType)
        Crm.Execute("insert into dba.contact (contno, divno, forename, surname) values (?, ?, 'Ann', ?)", _contno, _divno, _prefix & "Tester")
        ' Empties the add-in's default document type, so the type dialog is asked; one SaveOnSend
        ' test sets it to _docType instead.
        Crm.AddInField("defaultDocType").SetValue(Nothing, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _dialogs.Dispose()
        _crm.Dispose()
        ' Blobs go first, since they are found through the document rows of this contact, which
        ' are deleted next.
        Crm.Execute("delete from dba.documentblob where documentno in (select documentno from dba.document where contno = ?)", _contno)
        Crm.Execute("delete from dba.document where contno = ?", _contno)
        Crm.Execute("delete from dba.contact where contno = ?", _contno)
        Crm.Execute("delete from dba.doctype where doctypecd = ?", _docType)
        Crm.ResetSettings()
    End Sub

    ''' <summary>Picks the document type offered by the type dialog.</summary>
    Private Sub ChooseDocumentType()
        ' Rows are numbered from 1, so FirstOrDefault returning 0 means this type is not listed
        ' yet, and the step returns False without pressing OK.
        _dialogs.On(Of DocumentTypeSelection)(Function(dialog)
                                                  Dim viewer = Crm.Find(Of ReportViewer)(dialog, "rvDocType")
                                                  Dim row = Enumerable.Range(1, viewer.RowCount).FirstOrDefault(Function(r) viewer.GetItem(r, "doctypecd") = _docType)
                                                  If row = 0 Then Return False
                                                  viewer.DataWindowControl.SetRow(row)
                                                  Return DialogDriver.Click(dialog, "btnOK")
                                              End Function)
    End Sub

    ''' <summary>Picks the contact on the record dialog's tab, searching it first when the tab is not the suggested one.</summary>
    Private Sub ChooseContact(tab As String, description As String)
        ' Captured by the lambda, so it persists across runs of the step: the first run on the
        ' Contact tab only starts a search and returns False, and a later run picks the found row.
        Dim searched = False
        _dialogs.On(Of RecordSelect)(Function(dialog)
                                         Dim tree = Crm.Find(Of TreeView)(dialog, "tvType")
                                         ' Taken only from the first dialog, before any node is
                                         ' selected.
                                         If _recordTypes Is Nothing Then _recordTypes = tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
                                         tree.SelectedNode = tree.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = tab)
                                         ' Any tab but 'Contact' means the suggested tab and its
                                         ' search control, whose rows are keyed by objectid
                                         ' instead of contact_contno.
                                         Crm.Find(Of TabControl)(dialog, "TabControl").SelectedTab = Crm.Find(Of TabPage)(dialog, If(tab = "Contact", "tabContact", "tabSuggested"))
                                         Dim search = Crm.Find(Of SearchControl)(dialog, If(tab = "Contact", "ContactSearchReportControl", "SuggestedSearchReportControl"))
                                         If tab = "Contact" AndAlso Not searched Then
                                             searched = True
                                             search.SetSearchText(_prefix)
                                             search.PerformSearch()
                                             Return False
                                         End If
                                         ' Returns False without pressing OK while the contact's
                                         ' row is not listed.
                                         If Not Crm.PickRow(search, If(tab = "Contact", "contact_contno", "objectid"), CStr(_contno)) Then Return False
                                         ' Nothing keeps the description the dialog proposes; the
                                         ' SaveOnSend test passes 'Quote sent' and checks it was
                                         ' stored.
                                         If description IsNot Nothing Then Crm.Find(Of TextBox)(dialog, "txtDescription").Text = description
                                         Return DialogDriver.Click(dialog, "btnOK")
                                     End Function)
    End Sub

    <Fact>
    Public Sub SaveToCrm_TheSelectedMailBecomesADocumentOfTheChosenContact()
        ' The contact was inserted without an e-mail, so this sender address is the one the add-in
        ' offers to store on it.
        Dim mail = OutlookHost.IncomingMail("RE: Order " & _prefix, "ann.tester@" & _prefix & ".example", "Please send the order.")
        Dim explorer = OutlookHost.OpenExplorer(mail)
        ' Marking is switched on here and checked below through the mail's category.
        SaveSetting(Crm.SettingsApp, "Settings", "MarkSavedMessages", "1")

        ' The type, then the contact found on the contact tab, keeping the description the subject gives; the contact
        ' has no e-mail address, so the add-in offers the sender's.
        ChooseDocumentType()
        ChooseContact("Contact", Nothing)
        _dialogs.On(Of SubjectUnchanged)(Function(dialog) DialogDriver.Click(dialog, "OK_Button"))
        ' Yes writes the sender's address onto the contact, checked by the first query below.
        _dialogs.On(Of UpdateAddress)(Function(dialog) DialogDriver.Click(dialog, "Yes_Button"))
        _dialogs.On(Of SaveConfirm)(Function(dialog) DialogDriver.Click(dialog, "OK_Button"))

        OutlookHost.Click(explorer, "Save to CRM")

        Assert.Empty(_dialogs.Errors)
        Assert.Equal(0, _dialogs.PendingSteps)
        Assert.Equal("ann.tester@" & _prefix & ".example", CStr(Crm.Scalar("select email from dba.contact where contno = ?", _contno)))
        ' The description drops the 'RE: ' prefix of the subject, so 'RE: Order stcrm3f9a1c2b'
        ' gives 'Order stcrm3f9a1c2b'.
        Assert.Equal("Order " & _prefix, CStr(Crm.Scalar("select description from dba.document where contno = ? and divno = ? and doctypecd = ? and storagetype = 4 and emailsubject = ? and fromaddress = ?", _contno, _divno, _docType, mail.Subject, "ann.tester@" & _prefix & ".example")))
        Dim blob = CType(Crm.Scalar("select b.documentblob from dba.documentblob b join dba.document d on d.documentno = b.documentno where d.contno = ?", _contno), Byte())
        ' The blob is kept compressed: the mail file as the add-in saved it.
        Using unzip As New Compression.GZipStream(New MemoryStream(blob), Compression.CompressionMode.Decompress), reader As New StreamReader(unzip)
            Assert.Contains("Please send the order.", reader.ReadToEnd())
        End Using
        ' Re-read by EntryID so the category check sees the item as stored.
        Dim kept = OutlookHost.App().GetNamespace("MAPI").GetItemFromID(mail.EntryID)
        Assert.Contains("Yellow Category", CType(kept, Outlook.MailItem).Categories)
        ' Exactly one action: opening the chosen contact's window by its contno.
        Assert.Equal({"openwindow contact " & _contno}, _crm.Actions)
        ' The problem, lead and quote modules are not licensed here: the dialog offers no records of them.
        Assert.Equal({"Suggested", "Contact"}, _recordTypes)
    End Sub

    <Fact>
    Public Sub SaveToCrm_AnOpenMailOfACrmDocumentUpdatesThatDocumentWhenConfirmedAndIsSent()
        ' The document starts with no blob and no e-mail fields; the add-in must add them.
        Dim documentno = _ids.Next(100000000, 900000000)
        Crm.Execute("insert into dba.document (documentno, contno, divno, description) values (?, ?, ?, 'Offer')", documentno, _contno, _divno)
        ' A draft the CRM made for that document, open in its own window.
        Dim messageId = Guid.NewGuid().ToString()
        Dim mail = CType(OutlookHost.App().CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.To = "ann.tester@" & _prefix & ".example"
        mail.Subject = "Your offer"
        mail.Body = "Here is the offer."
        ' The MessageID property plus the settings in the section named by that ID link the draft
        ' to the document: suffix 01 holds the first linked object's ID and type.
        mail.UserProperties.Add("MessageID", Outlook.OlUserPropertyType.olText).Value = messageId
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectID01", CStr(documentno))
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectType01", "document")
        Dim inspector = OutlookHost.OpenInspector(mail)
        ' Answers the message box whose text contains this fragment; with Yes the existing
        ' document is updated and no type or record dialog is queued.
        _dialogs.Answers("already associated with a CRM document") = "Yes"
        _dialogs.On(Of SaveConfirm)(Function(dialog) DialogDriver.Click(dialog, "OK_Button"))

        OutlookHost.Click(inspector, "Save to CRM")

        Assert.Empty(_dialogs.Errors)
        Assert.Equal(0, _dialogs.PendingSteps)
        ' The confirmation names the updated document as '(id N)'.
        Assert.Contains(_dialogs.Messages, Function(m) m.Contains("(id " & documentno & ")"))
        ' That document took the mail (outgoing, with the mail file as its blob); no other was made, also not by the send.
        Assert.Equal("Offer|Your offer|2|4", CStr(Crm.Scalar("select d.description || '|' || d.emailsubject || '|' || d.direction || '|' || d.storagetype from dba.document d join dba.documentblob b on b.documentno = d.documentno where d.documentno = ?", documentno)))
        ' Only the inserted document belongs to the contact, so neither the click nor the send
        ' added one.
        Assert.Equal(1, CInt(Crm.Scalar("select count(*) from dba.document where contno = ?", _contno)))
        Assert.Equal("Outbox", mail.Folder)
    End Sub

    <Fact>
    Public Sub SaveOnSend_AMailTheCrmMadeIsSavedToItsContactWhenSent()
        Dim address = "ann.tester@" & _prefix & ".example"
        ' The contact already has the mail's address and a default type is set, so only the record
        ' choice and the confirmation are queued.
        Crm.Execute("update dba.contact set email = ? where contno = ?", address, _contno)
        Crm.AddInField("defaultDocType").SetValue(Nothing, _docType)
        ' The mail as the CRM's quick e-mail makes it: a MessageID property, and the CRM records it belongs to.
        Dim messageId = Guid.NewGuid().ToString()
        Dim mail = CType(OutlookHost.App().CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.To = address
        mail.Subject = "Your quote"
        mail.Body = "Thank you for asking."
        mail.UserProperties.Add("MessageID", Outlook.OlUserPropertyType.olText).Value = messageId
        ' Object 01 is a document with ID 0 and object 02 is this contact, which the record dialog
        ' offers on its suggested tab.
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectID01", "0")
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectType01", "document")
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectID02", CStr(_contno))
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectType02", "contact")
        OutlookHost.OpenInspector(mail)

        ' Yes to the prompt about where the mail came from lets the save go ahead.
        _dialogs.Answers("created from Prospect 365 CRM") = "Yes"
        ChooseContact("Suggested", "Quote sent")
        _dialogs.On(Of SaveConfirm)(Function(dialog) DialogDriver.Click(dialog, "OK_Button"))
        ' The queued dialogs run inside this call, as the send triggers the save.
        CType(mail, Outlook._MailItem).Send()

        Assert.Empty(_dialogs.Errors)
        Assert.Equal(0, _dialogs.PendingSteps)
        Assert.Contains(_dialogs.Messages, Function(m) m.Contains("created from Prospect 365 CRM"))
        ' Saved as outgoing (direction 2), and sent.
        Assert.Equal("Quote sent|2|" & address & ";", CStr(Crm.Scalar("select description || '|' || coalesce(cast(direction as varchar), '') || '|' || coalesce(toaddress, '') from dba.document where contno = ? and emailsubject = 'Your quote'", _contno)))
        Assert.Equal("Outbox", mail.Folder)
    End Sub

    <Fact>
    Public Sub SaveOnSend_AMailOfAnOpenCrmDocumentUpdatesThatDocumentWithoutAsking()
        Dim documentno = _ids.Next(100000000, 900000000)
        Crm.Execute("insert into dba.document (documentno, contno, divno, description) values (?, ?, ?, 'Reply')", documentno, _contno, _divno)
        ' The CRM's document window (handle 4242) made the mail for that document.
        Dim messageId = Guid.NewGuid().ToString()
        Dim mail = CType(OutlookHost.App().CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.To = "ann.tester@" & _prefix & ".example"
        mail.Subject = "Your reply"
        mail.Body = "As discussed."
        mail.UserProperties.Add("MessageID", Outlook.OlUserPropertyType.olText).Value = messageId
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectID01", CStr(documentno))
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectType01", "document")
        ' With a handle stored for the document, the send saves without any dialog and asks that
        ' CRM window to refresh, the one action asserted.
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectHandle01", "4242")
        OutlookHost.OpenInspector(mail)

        CType(mail, Outlook._MailItem).Send()

        Assert.Empty(_dialogs.Errors)
        ' No prompt naming the CRM was shown, so the add-in did not ask before saving.
        Assert.DoesNotContain(_dialogs.Messages, Function(m) m.Contains("Prospect 365 CRM"))
        Assert.Equal("Reply|Your reply|2|4", CStr(Crm.Scalar("select d.description || '|' || d.emailsubject || '|' || d.direction || '|' || d.storagetype from dba.document d join dba.documentblob b on b.documentno = d.documentno where d.documentno = ?", documentno)))
        ' Compared exactly, trailing spaces included.
        Assert.Equal({"w_sheet_detail_document.refreshfromdb  "}, _crm.Actions)
        Assert.Equal("Outbox", mail.Folder)
    End Sub

    <Fact>
    Public Sub SaveOnSend_StillSavesAfterAnotherMailWindowInTheBackIsClosed()
        Dim documentno = _ids.Next(100000000, 900000000)
        Crm.Execute("insert into dba.document (documentno, contno, divno, description) values (?, ?, ?, 'Reply')", documentno, _contno, _divno)
        Dim messageId = Guid.NewGuid().ToString()
        Dim mail = CType(OutlookHost.App().CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.To = "ann.tester@" & _prefix & ".example"
        mail.Subject = "Your answer"
        mail.UserProperties.Add("MessageID", Outlook.OlUserPropertyType.olText).Value = messageId
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectID01", CStr(documentno))
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectType01", "document")
        SaveSetting(Crm.SettingsApp, messageId, "PSCRMObjectHandle01", "4242")
        ' A second inspector is opened before the CRM mail's and closed, discarding its changes,
        ' just before the send.
        Dim other = OutlookHost.OpenInspector(OutlookHost.IncomingMail("Other", "ann@example.com", "Hello"))
        OutlookHost.OpenInspector(mail)

        CType(other, Outlook._Inspector).Close(Outlook.OlInspectorClose.olDiscard)
        CType(mail, Outlook._MailItem).Send()

        Assert.Empty(_dialogs.Errors)
        ' coalesce makes a document the save missed read as '' rather than null.
        Assert.Equal("Your answer", CStr(Crm.Scalar("select coalesce(emailsubject, '') from dba.document where documentno = ?", documentno)))
    End Sub
End Class
