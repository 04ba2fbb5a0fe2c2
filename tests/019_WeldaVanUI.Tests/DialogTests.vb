' Drives the general dialogs the way a user would, with no person at the screen. Some tests give
' TestApp.ShowDialogAndClick a callback that works the shown dialog, plus the name of the button
' that should end it. Others start a 200 ms WinForms timer that waits until the dialog is visible,
' works its controls and clicks its button. Rows in ReportViewer lists are located by value and
' selected by 1-based row number. Database rows that a test needs are inserted with conflicts
' ignored and deleted in Finally.
Imports WeldaVan.UI.CRM.General
Imports WeldaVan.UI.Forms

''' <summary>
''' The general dialogs open and hand back what the user chose: the text editor, the operating
''' company choice, the progress form and the wizard.
''' </summary>
Public Class DialogTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes an instance per test, so watching starts anew for each test and Dispose checks
    ''' for error dialogs from that test alone.
    ''' </summary>
    Public Sub New()
        TestApp.WatchDialogs()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestApp.AssertNoErrorDialogs()
    End Sub

    <Fact>
    Public Sub TextEditDialog_ReturnsTheEditedText()
        Using dialog As New TextEditDialog()
            dialog.Notepad = "first line"
            ' Notepad is set before the dialog shows, and the callback appends to the textbox.
            ' After OK, Notepad must read back the textbox's combined text.
            Dim result = TestApp.ShowDialogAndClick(dialog, "btnOK", Sub() TestApp.Find(Of System.Windows.Forms.TextBox)(dialog, "txtNotepad").AppendText(" and more"))

            Assert.Equal(DialogResult.OK, result)
            Assert.Equal("first line and more", dialog.Notepad)
        End Using
    End Sub

    <Fact>
    Public Sub SelectOperatingCompany_ReturnsTheCompanyThePickedRowHolds()
        Dim app = TestApp.LoggedIn()
        Dim manager = app.GetConnectionFactory().GetConnectionManager()
        ' The code is fixed, so a leftover row from an earlier run is reused rather than failing
        ' the insert. Finally deletes it.
        manager.ExecuteNonQuery("insert into dba.homecurrency (opco_code, opco_desc) values ('ZZ', 'Test company') on conflict do nothing")
        Dim picker As New Timer() With {.Interval = 200}
        AddHandler picker.Tick, Sub()
                                    Dim form = Application.OpenForms.OfType(Of SelectOperatingCompanyForm).FirstOrDefault()
                                    ' The form can be in OpenForms before it is shown, so the tick
                                    ' returns until it is visible.
                                    If form Is Nothing OrElse Not form.Visible Then Return
                                    picker.Stop()
                                    Dim viewer = TestApp.Find(Of WeldaVan.UI.DataWindow.ReportViewer)(form, "rvMain")
                                    ' The row is located by its opco_code, since the list holds
                                    ' every operating company in the table in an order the test
                                    ' does not fix.
                                    viewer.DataWindowControl.SetRow(Enumerable.Range(1, viewer.RowCount).First(Function(r) viewer.GetItem(r, "opco_code") = "ZZ"))
                                    TestApp.Find(Of System.Windows.Forms.Button)(form, "cbOK").PerformClick()
                                End Sub
        Try
            picker.Start()
            ' The call stays in the dialog's modal loop while the timer ticks. It returns the
            ' opco_code of the row selected when OK is clicked.
            Assert.Equal("ZZ", DialogFactory.SelectOperatingCompany())
        Finally
            picker.Dispose()
            manager.ExecuteNonQuery("delete from dba.homecurrency where opco_code = 'ZZ'")
        End Try
    End Sub

    <Fact>
    Public Sub DocumentTypeSelection_OffersTheEmailTypesAndReturnsThePickedOne()
        Dim app = TestApp.LoggedIn()
        Dim manager = app.GetConnectionFactory().GetConnectionManager()
        ' One type has email 1 and one has email 0. With DocumentType set to Email, the list must
        ' offer the first and not the second.
        manager.ExecuteNonQuery("insert into dba.doctype (doctypecd, typedesc, email) values ('UI019MAIL', 'Welcome e-mail', 1), ('UI019FAX', 'Welcome fax', 0) on conflict do nothing")
        Try
            Using dialog As New DocumentTypeSelection(app) With {.DocumentType = WeldaVan.Messaging.MessageType.Email}
                Dim offered As String() = Nothing
                Dim result = TestApp.ShowDialogAndClick(dialog, "btnOK", Sub()
                                                                             Dim viewer = TestApp.Find(Of WeldaVan.UI.DataWindow.ReportViewer)(dialog, "rvDocType")
                                                                             offered = Enumerable.Range(1, viewer.RowCount).Select(Function(r) viewer.GetItem(r, "doctypecd")).ToArray()
                                                                             ' The array index plus one gives the 1-based row to
                                                                             ' select.
                                                                             viewer.DataWindowControl.SetRow(Array.IndexOf(offered, "UI019MAIL") + 1)
                                                                         End Sub)
                Assert.Equal(DialogResult.OK, result)
                Assert.Contains("UI019MAIL", offered)
                Assert.DoesNotContain("UI019FAX", offered)
                Assert.Equal("UI019MAIL", dialog.TypeCode)
                Assert.Equal("Welcome e-mail", dialog.TypeDesc)
            End Using
        Finally
            manager.ExecuteNonQuery("delete from dba.doctype where doctypecd like 'UI019%'")
        End Try
    End Sub

    <Fact>
    Public Sub DocumentTypeSelection_NarrowsTheListToTheGroupPicked_WhoseNameHoldsAnApostrophe()
        Dim app = TestApp.LoggedIn()
        Dim manager = app.GetConnectionFactory().GetConnectionManager()
        ' The doubled quote is SQL escaping, so the stored description holds one apostrophe. The
        ' callback then selects that exact text in the group combo.
        manager.ExecuteNonQuery("insert into dba.doctypegroup (docgroupcd, docgroupdesc) values ('UI019G', 'UI019 customer''s letters') on conflict do nothing")
        ' The fax type has no group, so narrowing to the group must leave only the letter.
        manager.ExecuteNonQuery("insert into dba.doctype (doctypecd, typedesc, docgroupcd) values ('UI019LET', 'Welcome letter', 'UI019G'), ('UI019FAX', 'Welcome fax', null) on conflict do nothing")
        Try
            Using dialog As New DocumentTypeSelection(app)
                Dim offered As String() = Nothing
                ' Cancel ends the dialog because only the offered list matters here, not a
                ' returned choice.
                TestApp.ShowDialogAndClick(dialog, "btnCancel", Sub()
                                                                    Dim groups = TestApp.Find(Of System.Windows.Forms.ComboBox)(dialog, "cboGroups")
                                                                    Dim viewer = TestApp.Find(Of WeldaVan.UI.DataWindow.ReportViewer)(dialog, "rvDocType")
                                                                    groups.SelectedItem = "UI019 customer's letters"
                                                                    offered = Enumerable.Range(1, viewer.RowCount).Select(Function(r) CStr(viewer.GetItem(r, "doctypecd"))).ToArray()
                                                                    groups.SelectedItem = "All Documents"
                                                                End Sub)
                Assert.Equal({"UI019LET"}, offered)
            End Using
        Finally
            manager.ExecuteNonQuery("delete from dba.doctype where doctypecd like 'UI019%'")
            manager.ExecuteNonQuery("delete from dba.doctypegroup where docgroupcd = 'UI019G'")
        End Try
    End Sub

    <Fact>
    Public Sub ProgressForm_RunsTheActionAndCloses()
        ' No managed thread id is -1, so any value written by the action proves it ran.
        Dim ranOn As Integer = -1
        ' The Nothing owner is cast to IWin32Window to choose the overload that takes an owner.
        ProgressForm.Run(Sub() ranOn = Threading.Thread.CurrentThread.ManagedThreadId, "Working", CType(Nothing, IWin32Window))

        Assert.NotEqual(-1, ranOn)
        Assert.Empty(Application.OpenForms.OfType(Of ProgressForm))
    End Sub

    <Fact>
    Public Sub MessageDialog_WithAnEmptyText_OpensAndReturnsTheButtonClicked()
        Dim user As New Timer() With {.Interval = 200}
        AddHandler user.Tick, Sub()
                                  Dim dialog = Application.OpenForms.OfType(Of MessageDialog)().FirstOrDefault(Function(f) f.Visible)
                                  If dialog Is Nothing Then Return
                                  user.Stop()
                                  ' The buttons are found by caption. Clicking "No", the second of
                                  ' {"Yes", "No"}, makes Show return 1, its 0-based index.
                                  TestApp.Find(Of FlowLayoutPanel)(dialog, "flpButtons").Controls.OfType(Of System.Windows.Forms.Button)().Single(Function(b) b.Text = "No").PerformClick()
                              End Sub
        Try
            user.Start()
            Assert.Equal(1, MessageDialog.Show(CType(Nothing, IWin32Window), "", "Empty", {"Yes", "No"}))
        Finally
            user.Dispose()
        End Try
    End Sub
End Class

''' <summary>The wizard steps from page to page with Next and ends with Finish.</summary>
Public Class WizardTests
    Private Class NamePage
        Inherits InteriorWizardPage
        Public ReadOnly Box As New System.Windows.Forms.TextBox()
        Public Sub New()
            Controls.Add(Box)
        End Sub
        ''' <summary>
        ''' Enables Back and Next when the page becomes active, so the Next click can move on to the
        ''' following page.
        ''' </summary>
        Protected Overrides Function OnSetActive() As Boolean
            WizardForm.SetWizardButtons(WizardButton.BackAndNext)
            Return MyBase.OnSetActive()
        End Function
    End Class

    Private Class DonePage
        Inherits ExteriorWizardPage
        Public Shown As Boolean
        ''' <summary>
        ''' Records that it was reached and enables Back and Finish, which the first wizard test
        ''' relies on to end with m_finishButton.
        ''' </summary>
        Protected Overrides Function OnSetActive() As Boolean
            Shown = True
            WizardForm.SetWizardButtons(WizardButton.Back Or WizardButton.FinishButton)
            Return MyBase.OnSetActive()
        End Function
    End Class

    <Fact>
    Public Sub Wizard_NextThenFinish_ClosesWithOkAndThePagesValues()
        Dim first As New NamePage()
        Dim last As New DonePage()
        Using wizard As New WizardForm()
            ' Added in the order stepped through: Next on the name page must reach the done page,
            ' as the Shown check confirms.
            wizard.Controls.Add(first)
            wizard.Controls.Add(last)
            Dim result = TestApp.ShowDialogAndClick(wizard, "m_finishButton", Sub()
                                                                                   first.Box.Text = "Acme"
                                                                                   TestApp.Find(Of System.Windows.Forms.Button)(wizard, "m_nextButton").PerformClick()
                                                                               End Sub)
            Assert.Equal(DialogResult.OK, result)
            Assert.True(last.Shown)
            Assert.Equal("Acme", first.Box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Wizard_FinishThatThePageRefuses_KeepsTheWizardOpen()
        Dim page As New DonePage()
        ' refuse starts True, so the first Finish click is cancelled through FinishClicked's
        ' e.Cancel.
        Dim refuse As Boolean = True
        AddHandler page.FinishClicked, Sub(sender, e) e.Cancel = refuse
        Using wizard As New WizardForm()
            wizard.Controls.Add(page)
            Dim afterRefusal As DialogResult = DialogResult.Abort
            Dim result = TestApp.ShowDialogAndClick(wizard, "m_finishButton", Sub()
                                                                                   TestApp.Find(Of System.Windows.Forms.Button)(wizard, "m_finishButton").PerformClick()
                                                                                   ' Read straight after the refused click: None means
                                                                                   ' the wizard set no result and stayed open. Clearing
                                                                                   ' refuse then lets the closing Finish end it with
                                                                                   ' OK.
                                                                                   afterRefusal = wizard.DialogResult
                                                                                   refuse = False
                                                                               End Sub)
            Assert.Equal(DialogResult.None, afterRefusal)
            Assert.Equal(DialogResult.OK, result)
        End Using
    End Sub
End Class
