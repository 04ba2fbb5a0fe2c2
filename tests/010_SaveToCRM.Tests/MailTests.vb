' Drives the add-in's mail wrapper and its option, attachment and new-record forms against mails
' in Outlook, and checks how saved options and the user's dialog answers change what happens to a
' mail. Each test queues its scripted dialog steps on the shared DialogDriver before the call that
' opens the dialog. It then asserts that no step is left over. The constructor starts the shared
' Outlook host and resets the CRM settings, and Dispose resets them again so one test's option
' choices do not carry into the next.
Imports System.IO
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>What the user chooses changes what the add-in does with a mail: the options and the attachments.</summary>
Public Class MailTests
    Implements IDisposable

    ''' <summary>
    ''' Scripted answers for modal forms, registered per form type with On; PendingSteps counts
    ''' those never used.
    ''' </summary>
    Private ReadOnly _dialogs As New DialogDriver()

    Public Sub New()
        ' Called for its side effect: the first call creates the Outlook application and starts
        ' the add-in, and later calls reuse it.
        OutlookHost.App()
        Crm.ResetSettings()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _dialogs.Dispose()
        Crm.ResetSettings()
    End Sub

    <Fact>
    Public Sub Options_MarkingWithAFlagInsteadOfACategoryTakesEffect()
        ' Queued before ShowDialog, which blocks until the step presses OK.
        _dialogs.On(Of OptionsForm)(Function(dialog)
                                        Crm.Find(Of CheckBox)(dialog, "chkMarkSavedMessages").Checked = True
                                        Crm.Find(Of CheckBox)(dialog, "chkOverrideMark").Checked = True
                                        Return DialogDriver.Click(dialog, "OK_Button")
                                    End Function)
        ' The DialogResult is discarded; only the settings the form leaves behind matter here.
        Call New OptionsForm().ShowDialog()
        Dim mail = OutlookHost.IncomingMail("Flag me", "ann@example.com", "Hello")
        Dim wrapper As New MailItem()
        wrapper.initialise(mail)

        ' With both options set, the mail is marked with a yellow flag and Categories stays empty,
        ' as the asserts check.
        wrapper.flagMessage()

        ' Zero means the options form really appeared and its step ran.
        Assert.Equal(0, _dialogs.PendingSteps)
        Assert.Equal(Outlook.OlFlagStatus.olFlagMarked, mail.FlagStatus)
        Assert.Equal(Outlook.OlFlagIcon.olYellowFlagIcon, mail.FlagIcon)
        Assert.Null(mail.Categories)
    End Sub

    <Fact>
    Public Sub Attachments_TheChosenOnesAreLeftOutOfTheSavedFileOnly()
        ' Zero-filled files of 1000 bytes (New Byte(999)) and 204801 bytes (New Byte(204800)), one
        ' each side of the 100 KB limit.
        Dim small = Path.GetTempFileName()
        Dim large = Path.GetTempFileName()
        File.WriteAllBytes(small, New Byte(999) {})
        File.WriteAllBytes(large, New Byte(200 * 1024) {})
        Dim mail = OutlookHost.IncomingMail("Two files", "ann@example.com", "See attached.")
        mail.Attachments.Add(small)
        mail.Attachments.Add(large)
        mail.Save()
        Dim wrapper As New MailItem()
        wrapper.initialise(mail)
        ' The wrapper's list is read from index 1 here, in the order the files were attached: the
        ' small one first, the large one second.
        wrapper.loadData()
        ' Over 100 KB: removed unless the user keeps it.
        Assert.Equal({False, True}, {wrapper.attachments(1).remove, wrapper.attachments(2).remove})

        ' The user keeps the large one and removes the small one.
        _dialogs.On(Of Attachments)(Function(dialog)
                                        ' The list shows the attachments in the same order, and a
                                        ' checked item is removed: index 0 (small) is removed and
                                        ' index 1 (large) is kept.
                                        Dim list = Crm.Find(Of CheckedListBox)(dialog, "clbAttachments")
                                        list.SetItemChecked(0, True)
                                        list.SetItemChecked(1, False)
                                        Return DialogDriver.Click(dialog, "btnOK")
                                    End Function)
        Dim form As New Attachments()
        form.initialise(wrapper)
        Assert.Equal(DialogResult.OK, form.ShowDialog())
        Dim saved = Path.GetTempFileName()
        wrapper.saveToDisk(saved)

        ' Removal reaches only the saved XML, which names just the large file, while the Outlook
        ' mail keeps both attachments.
        Assert.True(wrapper.attachmentsModified)
        Dim names = XElement.Load(saved).Element("attachments").Elements().Select(Function(a) CStr(a.Attribute("fileName"))).ToArray()
        Assert.Equal({Path.GetFileName(large)}, names)
        Assert.Equal(2, mail.Attachments.Count)
        Assert.Equal(saved, wrapper.savedName)
        For Each file In {small, large, saved}
            IO.File.Delete(file)
        Next
    End Sub

    <Fact>
    Public Sub Addresses_AnOutgoingMailLoadedAgainStillSuggestsItsRecipient()
        Dim mail = CType(OutlookHost.App().CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.To = "bob@example.com"
        Dim wrapper As New MailItem()
        wrapper.initialise(mail)
        wrapper.loadData()
        ' Loading a second time must not lose the To address of a mail that has no sender.
        wrapper.loadData()

        Assert.Equal("bob@example.com", wrapper.getPrimaryEmail())
        Assert.Equal("bob@example.com", wrapper.getSearchAddressList())
    End Sub

    <Fact>
    Public Sub NewRecordPrompt_ClosesWhenTheCrmTellsOfTheNewRecordOfItsType()
        Dim prompt As New NewRecordPrompt()
        prompt.initialise("contact")
        prompt.Show()
        ' Lets the shown form finish creating its handle and store it in the registry before it is
        ' read.
        Application.DoEvents()
        Dim handle = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\WeldaVanCRM\Events", "STCRMNewRecordHandle", ""))
        Assert.Equal(CStr(CInt(prompt.Handle)), handle)

        ' The CRM posts WM_USER + n to the stored handle: 1 (lead) leaves a contact prompt open, 0 (contact) closes it.
        Dim post = Type.GetType("System.Windows.Forms.XplatUI, System.Windows.Forms").GetMethods(Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Single(Function(m) m.Name = "PostMessage" AndAlso m.GetParameters().Length = 4)
        post.Invoke(Nothing, {New IntPtr(CLng(handle)), CType(1025, Object), IntPtr.Zero, IntPtr.Zero})
        ' Posted messages are handled later, so messages are pumped ten times with 20 ms pauses,
        ' about 200 ms, before the check.
        For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(20) : Next
        Assert.True(prompt.Visible)
        post.Invoke(Nothing, {New IntPtr(CLng(handle)), CType(1024, Object), IntPtr.Zero, IntPtr.Zero})
        For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(20) : Next

        Assert.True(prompt.IsDisposed)
        ' Once closed, the prompt has emptied the stored handle.
        Assert.Equal("", CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\WeldaVanCRM\Events", "STCRMNewRecordHandle", "")))
    End Sub
End Class
