' Drives the shell's dialogs as a user would, against rows each fact seeds itself. Dialogs that a
' DialogFactory or helper call shows modally are answered by Answer: its timer ticks on the UI
' thread inside the modal loop, finds the visible form of the wanted type and runs the user's part
' there once. Dialogs the fact constructs itself go through TestApp.ShowDialogAndClick instead.
' Rows are keyed by a random _id or an S028 prefix. Dispose deletes them and then asserts that no
' error dialog appeared, using the watch that the constructor starts.
Imports WeldaVan.UI.CRM.General
Imports WeldaVan.UI.DataWindow

''' <summary>
''' The dialogs the shell offers the frame program (DialogFactory), as the user answers them.
''' </summary>
Public Class DialogTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.LoggedIn()
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()

    Public Sub New()
        ' The watch is started before any dialog opens. Its captured texts are read back through
        ' TestApp.UnexpectedDialogs.
        TestApp.WatchDialogs()
    End Sub

    ''' <summary>
    ''' When the dialog of type T opens (inside the call that shows it), runs the user's part on it.
    ''' </summary>
    Private Shared Function Answer(Of T As Form)(userPart As Action(Of T)) As Timer
        ' Polls every 200 ms. The ticks keep coming while the shell's modal call blocks, because
        ' the dialog's message loop runs the timer.
        Dim driver As New Timer() With {.Interval = 200}
        AddHandler driver.Tick, Sub()
                                    Dim dialog = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                    If dialog Is Nothing Then Return
                                    ' The timer stops before the user's part runs. That part may
                                    ' pump messages, for example by raising a message box, and
                                    ' another tick would run it a second time.
                                    driver.Stop()
                                    userPart(dialog)
                                End Sub
        ' The caller disposes the returned timer with Using, which also ends polling if the dialog
        ' never appears.
        driver.Start()
        Return driver
    End Function

    <Fact>
    Public Sub DocTypeSelect_ReturnsTheDocumentTypeTheUserPicks()
        ' "on conflict do nothing" lets the insert pass when a row from an earlier run is still
        ' there.
        _manager.ExecuteNonQuery("insert into dba.doctype (doctypecd, typedesc, email) values ('S028MAIL', 'Shell letter', 1) on conflict do nothing")
        Dim select1 = New WeldaVan.CrmCore.Dialog.DialogFactory().GetDocTypeSelect()
        Using Answer(Of DocumentTypeSelection)(Sub(dialog)
                                                   Dim viewer = TestApp.Find(Of ReportViewer)(dialog, "rvDocType")
                                                   ' Viewer rows are numbered from 1 to RowCount. First
                                                   ' throws if S028MAIL is not listed, which fails the
                                                   ' fact.
                                                   Dim row = Enumerable.Range(1, viewer.RowCount).First(Function(r) viewer.GetItem(r, "doctypecd") = "S028MAIL")
                                                   viewer.DataWindowControl.SetRow(row)
                                                   TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnOK").PerformClick()
                                               End Sub)
            ' ShowDocTypeSelect blocks until the user's part clicks OK. The same object then still
            ' answers with the picked type's description and e-mail flag.
            Assert.Equal("S028MAIL", select1.ShowDocTypeSelect())
        End Using
        Assert.Equal("Shell letter", select1.GetTypeDesc())
        Assert.Equal("1", select1.GetIsEmail())
    End Sub


    ''' <summary>
    ''' Random is seeded from a new GUID's hash, so each test instance draws its own id between
    ''' 100000000 and 899999999, and rows of different runs do not share keys.
    ''' </summary>
    Private ReadOnly _id As Integer = New Random(Guid.NewGuid().GetHashCode()).Next(100000000, 900000000)

    Private Shared Sub PickRow(viewer As ReportViewer, column As String, value As String)
        ' Picks the first row, counted from 1, whose value in the column equals the text. First
        ' throws when no row matches.
        Dim row = Enumerable.Range(1, viewer.RowCount).First(Function(r) viewer.GetItem(r, column) = value)
        viewer.DataWindowControl.SetRow(row)
    End Sub

    Private Shared Function Values(viewer As ReportViewer, column As String) As List(Of String)
        ' Returns every row's value in display order, so a fact can check what the dialog offered
        ' and not only what was picked.
        Return Enumerable.Range(1, viewer.RowCount).Select(Function(r) CStr(viewer.GetItem(r, column))).ToList()
    End Function

    ''' <summary>
    ''' Empties the queue of captured dialog texts and returns them joined by line feeds, or "" when
    ''' there were none.
    ''' </summary>
    Private Shared Function TakeDialogTexts() As String
        Dim texts As New List(Of String)
        Dim text As String = Nothing
        While TestApp.UnexpectedDialogs.TryDequeue(text)
            texts.Add(text)
        End While
        Return String.Join(vbLf, texts)
    End Function

    <Fact>
    Public Sub ProblemStatusChange_LogsTheStatusTheUserPicks_AnOriginatorsStatusOnlyForTheOriginator()
        _manager.ExecuteNonQuery("insert into dba.probstts (probsttscd, description) values ('S028OPEN', 'Open'), ('S028FIXED', 'Fixed'), ('S028CLOSED', 'Closed') on conflict do nothing")
        ' From S028OPEN there are two moves: to S028FIXED with hook "none", and to S028CLOSED with
        ' hook "closebyoriginator". Only S028FIXED and S028CLOSED have details.
        _manager.ExecuteNonQuery("insert into dba.psttsseq (fromsttscd, tosttscd, hook) values ('S028OPEN', 'S028FIXED', 'none'), ('S028OPEN', 'S028CLOSED', 'closebyoriginator') on conflict do nothing")
        _manager.ExecuteNonQuery("insert into dba.psttsdtl (probsttscd, psttsdtlcd, description) values ('S028FIXED', 'S028PATCH', 'Patched'), ('S028FIXED', 'S028WORK', 'Worked round'), ('S028CLOSED', 'S028DONE', 'Done') on conflict do nothing")
        _manager.ExecuteNonQuery("insert into dba.problem (probno, description, probsttscd) values (?, 'Shell problem', 'S028OPEN')", _id)
        ' Values seen inside the timer callback are kept here and asserted after the dialog call
        ' has returned.
        Dim stillOpen As Boolean
        Dim details As List(Of String) = Nothing
        Dim refusal As String = Nothing

        Using Answer(Of ProblemStatusChange)(Sub(dialog)
                                                 Dim statuses = TestApp.Find(Of ReportViewer)(dialog, "rvProbStts")
                                                 Dim detail = TestApp.Find(Of ReportViewer)(dialog, "rvProbSttsDtl")
                                                 ' The problem was raised by someone else: closing it is the originator's.
                                                 PickRow(statuses, "psttsseq_tosttscd", "S028CLOSED")
                                                 ' The refused OK leaves the dialog open with no
                                                 ' result. By the time PerformClick returns, the
                                                 ' refusal's text is in the queue.
                                                 TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnOK").PerformClick()
                                                 refusal = TakeDialogTexts()
                                                 stillOpen = dialog.Visible AndAlso dialog.DialogResult = DialogResult.None
                                                 ' Picking S028FIXED fills the detail viewer with
                                                 ' that status's two details, read back before one is
                                                 ' chosen.
                                                 PickRow(statuses, "psttsseq_tosttscd", "S028FIXED")
                                                 details = Values(detail, "psttsdtlcd")
                                                 PickRow(detail, "psttsdtlcd", "S028WORK")
                                                 TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnOK").PerformClick()
                                             End Sub)
            ' The arguments are the problem, its current status and its originator.
            Dim result = New WeldaVan.CrmCore.Dialog.DialogFactory().ChangeProblemStatus(_id, "S028OPEN", "someoneelse")
            ' The hook comes from the psttsseq row of the chosen move.
            Assert.Equal("S028FIXED|S028WORK|none", result.GetStatusCode() & "|" & result.GetDetailCode() & "|" & result.GetHookUsed())
        End Using
        ' The refusal is a message box over the dialog (Mono's message box paints its text: only its title is readable).
        Assert.StartsWith(WeldaVan.UI.Config.ApplicationTitle & ":", refusal)
        Assert.True(stillOpen)
        Assert.Equal({"S028PATCH", "S028WORK"}, details)
        ' The log records the logged-in dba as the user, not the originator.
        Assert.Equal("S028OPEN>S028FIXED/S028WORK by dba", CStr(_manager.ExecuteScalar("select fromstatus || '>' || tostatus || '/' || tosttsdtl || ' by ' || ""user"" from dba.pactnlog where probno = ?", _id)))
    End Sub

    <Fact>
    Public Sub LeadStatusChange_LogsTheStatusTheUserPicks()
        _manager.ExecuteNonQuery("insert into dba.leadstts (leadsttscd, description) values ('S028NEW', 'New'), ('S028WON', 'Won'), ('S028LOST', 'Lost') on conflict do nothing")
        ' The move to S028WON carries an empty hook; the result checks only the status and detail
        ' codes.
        _manager.ExecuteNonQuery("insert into dba.lsttsseq (fromsttscd, tosttscd, hook) values ('S028NEW', 'S028WON', ''), ('S028NEW', 'S028LOST', 'none') on conflict do nothing")
        _manager.ExecuteNonQuery("insert into dba.lsttsdtl (leadsttscd, lsttsdtlcd, description) values ('S028WON', 'S028PRICE', 'On price'), ('S028LOST', 'S028LATE', 'Too late') on conflict do nothing")
        _manager.ExecuteNonQuery("insert into dba.lead (leadno, description, leadsttscd) values (?, 'Shell lead', 'S028NEW')", _id)

        Using Answer(Of LeadStatusChange)(Sub(dialog)
                                              ' No detail is picked here; the S028PRICE expected
                                              ' below is the only detail seeded for S028WON.
                                              PickRow(TestApp.Find(Of ReportViewer)(dialog, "rvLeadStts"), "lsttsseq_tosttscd", "S028WON")
                                              TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnOK").PerformClick()
                                          End Sub)
            Dim result = New WeldaVan.CrmCore.Dialog.DialogFactory().ChangeLeadStatus(_id, "S028NEW")
            Assert.Equal("S028WON|S028PRICE", result.GetStatusCode() & "|" & result.GetDetailCode())
        End Using
        Assert.Equal("S028NEW>S028WON/S028PRICE by dba", CStr(_manager.ExecuteScalar("select fromstatus || '>' || tostatus || '/' || tosttsdtl || ' by ' || ""user"" from dba.lactnlog where leadno = ?", _id)))
    End Sub

    <Fact>
    Public Sub VatCode_ReturnsTheCodeTheUserPicksFromTheOperatingCompanysCodes()
        ' S028X belongs to another company and must not be offered for UK.
        _manager.ExecuteNonQuery("insert into dba.vatrate (opco_code, taxcode, description, rate) values ('UK', 'S028', 'Shell rate', 5), ('S028', 'S028X', 'Other company', 7) on conflict do nothing")
        Dim codes As List(Of String) = Nothing
        Using Answer(Of WeldaVan.CrmCore.Dialog.SelectVATCOdeOffline)(Sub(dialog)
                                                                         Dim viewer = TestApp.Find(Of ReportViewer)(dialog, "rvOfflineVATCodes")
                                                                         codes = Values(viewer, "vatrate_taxcode")
                                                                         PickRow(viewer, "vatrate_taxcode", "S028")
                                                                         TestApp.Find(Of System.Windows.Forms.Button)(dialog, "btnOK").PerformClick()
                                                                     End Sub)
            ' The picked code comes back as the call's return value once OK is clicked.
            Assert.Equal("S028", New WeldaVan.CrmCore.Dialog.DialogFactory().GetVatCode("UK", 0))
        End Using
        Assert.DoesNotContain("S028X", codes)
    End Sub

    <Fact>
    Public Sub Warehouse_ReturnsTheOperatingCompanysWarehouseTheUserPicks()
        ' The obsolete S028OLD must not be listed. This insert has no conflict clause: it relies
        ' on Dispose having removed S028 warehouses.
        _manager.ExecuteNonQuery("insert into dba.warehouse (opco, warehousecode, warehousename, obsolete) values ('UK', 'S028WH', 'Shell store', 0), ('UK', 'S028OLD', 'Closed store', 1)")
        ' The list is captured before the dialog opens so the fact can check afterwards that it is
        ' unchanged.
        Dim libraries = _app.GetInstallation().GetCrmLibraryList()
        Using dialog As New SelectWarehouseOffline("UK")
            Dim codes As List(Of String) = Nothing
            ' The lambda reads the viewer and picks a row. The expected result is OK, the result
            ' given by btnOK, after which the dialog exposes the pick.
            Assert.Equal(DialogResult.OK, TestApp.ShowDialogAndClick(dialog, "btnOK", Sub()
                                                                                      Dim viewer = TestApp.Find(Of ReportViewer)(dialog, "rvOfflineWarehouse")
                                                                                      codes = Values(viewer, "warehousecode")
                                                                                      PickRow(viewer, "warehousecode", "S028WH")
                                                                                  End Sub))
            Assert.Equal("S028WH", dialog.WarehouseCode)
            Assert.DoesNotContain("S028OLD", codes)
        End Using
        ' The dialog leaves the installation's library list as it found it.
        Assert.Equal(libraries, _app.GetInstallation().GetCrmLibraryList())
    End Sub

    <Fact>
    Public Sub Model_ReturnsTheModelAccountTheUserPicks_OnlyTheCompanysModelAccountsListed()
        ' Only S028MODEL is both a model account and the UK company's; S028PLAIN is not a model
        ' account and S028ELSE belongs to another company.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, ismodelaccount) values ('UK', 'S028MODEL', 'Shell model', '1'), ('UK', 'S028PLAIN', 'Shell customer', '0'), ('S028', 'S028ELSE', 'Other model', '1')")
        Dim libraries = _app.GetInstallation().GetCrmLibraryList()
        Using dialog As New SelectModelOffline("UK")
            Dim accounts As List(Of String) = Nothing
            Assert.Equal(DialogResult.OK, TestApp.ShowDialogAndClick(dialog, "btnOK", Sub()
                                                                                      Dim viewer = TestApp.Find(Of ReportViewer)(dialog, "rvModelAccount")
                                                                                      accounts = Values(viewer, "sledger_sledgerid")
                                                                                      PickRow(viewer, "sledger_sledgerid", "S028MODEL")
                                                                                  End Sub))
            Assert.Equal("S028MODEL", dialog.SledgerID)
            Assert.DoesNotContain("S028PLAIN", accounts)
            Assert.DoesNotContain("S028ELSE", accounts)
        End Using
        ' The dialog leaves the installation's library list as it found it.
        Assert.Equal(libraries, _app.GetInstallation().GetCrmLibraryList())
    End Sub

    <Fact>
    Public Sub RelationshipType_ReturnsTheTypeTheUserPicks_FromTheRecordsTypes()
        ' Only S028WORKS starts from a contact, the record type the dialog is opened for.
        _manager.ExecuteNonQuery("insert into dba.relationshiptype (relationship_code, from_object_type, to_object_type, description) values ('S028WORKS', 'contact', 'company', 'Works for'), ('S028OWNS', 'company', 'company', 'Owns') on conflict do nothing")
        Dim libraries = _app.GetInstallation().GetCrmLibraryList()
        Using dialog As New SelectRelationshipType("contact")
            Dim types As List(Of String) = Nothing
            Assert.Equal(DialogResult.OK, TestApp.ShowDialogAndClick(dialog, "btnOK", Sub()
                                                                                      Dim viewer = TestApp.Find(Of ReportViewer)(dialog, "rvRelationshipType")
                                                                                      types = Values(viewer, "relationship_code")
                                                                                      PickRow(viewer, "relationship_code", "S028WORKS")
                                                                                  End Sub))
            Assert.Equal("S028WORKS", dialog.RelationshipTypeCode)
            Assert.DoesNotContain("S028OWNS", types)
        End Using
        ' The dialog leaves the installation's library list as it found it.
        Assert.Equal(libraries, _app.GetInstallation().GetCrmLibraryList())
    End Sub

    Private Shared Function AddressBox(dialog As Form, side As String, field As String) As TextBox
        ' Finds the text box by name inside the group box with the given caption. Single throws
        ' unless exactly one of each matches.
        Return dialog.Controls.OfType(Of GroupBox)().Single(Function(g) g.Text = side).Controls.OfType(Of TextBox)().Single(Function(t) t.Name = field)
    End Function

    Private Shared Sub ClickButton(dialog As Form, text As String)
        ' Finds the button by caption in the dialog's only FlowLayoutPanel; Single throws if there
        ' are none or several.
        dialog.Controls.OfType(Of FlowLayoutPanel)().Single().Controls.OfType(Of Button)().Single(Function(b) b.Text = text).PerformClick()
    End Sub

    <Fact>
    Public Sub AddressChange_ForADivision_CopiesTheEditedCrmAddressToTheLedgerAccount_AndSavesBoth_OtherRecordTypesRefused()
        ' The last five digits of _id make the account id. For example, _id 123456789 gives
        ' "S02856789", which Dispose's S028 prefix removes.
        Dim account = "S028" & (_id Mod 100000).ToString()
        _manager.ExecuteNonQuery("insert into dba.address (addrno, address1, postcode, country) values (?, '1 Old Road', 'LS1 1AA', 'United Kingdom')", _id)
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany, addrno) values (?, 'Old Name Ltd', 'UK', ?)", _id, _id)
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, postcode, country, countrycode, tempaccount) values ('UK', ?, 'Ledger Name Ltd', '9 Ledger Street', 'M1 1AA', 'United Kingdom', 'GB', 1)", account)
        ' The details carry the country as "GB" and a phone that no seeded row holds. The saved
        ' rows show which values come from the details and which from the dialog.
        Dim details As New WeldaVan.CrmCore.AddressUtilities.AddressDetails() With {.AddressNo = _id, .Name = "Old Name Ltd", .SLAccount = account, .Address1 = "1 Old Road", .Postcode = "LS1 1AA", .Country = "GB", .Phone = "0113 000000"}
        Dim factory As New WeldaVan.CrmCore.Dialog.DialogFactory()
        Dim ledgerShown As String = Nothing

        Using Answer(Of WeldaVan.CrmCore.AddressUtilities.AddressChangeForm)(Sub(dialog)
                                                                                ' Read before any edit, this shows that the account
                                                                                ' side starts with the ledger's own address, not the
                                                                                ' CRM's.
                                                                                ledgerShown = AddressBox(dialog, "Account address", "Address1").Text
                                                                                AddressBox(dialog, "CRM address", "Address1").Text = "5 New Road"
                                                                                AddressBox(dialog, "CRM address", "Name").Text = "New Name Ltd"
                                                                                ' Copy comes before Save, so the saved ledger row
                                                                                ' takes the edited CRM name and address.
                                                                                ClickButton(dialog, "Copy to account >>")
                                                                                ClickButton(dialog, "Save")
                                                                            End Sub)
            Assert.Equal(1, factory.LoadAddressChange("division", _id, "UK", details))
        End Using

        Assert.Equal("9 Ledger Street", ledgerShown)
        ' Only address1 changed on the CRM side; the stored country stays "United Kingdom".
        Assert.Equal("5 New Road|United Kingdom", CStr(_manager.ExecuteScalar("select address1 || '|' || country from dba.address where addrno = ?", _id)))
        Assert.Equal("New Name Ltd|0113 000000", CStr(_manager.ExecuteScalar("select divname || '|' || phone from dba.division where divno = ?", _id)))
        ' The account takes the copied address; a temporary account stays temporary.
        Assert.Equal("New Name Ltd|5 New Road|GB|1", CStr(_manager.ExecuteScalar("select name || '|' || address1 || '|' || countrycode || '|' || tempaccount from dba.sledger where opco = 'UK' and sledgerid = ?", account)))
        ' The same call for a company record returns -1.
        Assert.Equal(-1, factory.LoadAddressChange("company", _id, "UK", details))
    End Sub

    <Fact>
    Public Sub AddressChange_ForAConsumer_SplitsTheNameIntoTitleForenamesAndSurname()
        Dim account = "S028" & (_id Mod 100000).ToString()
        _manager.ExecuteNonQuery("insert into dba.address (addrno, address1, postcode) values (?, '2 Home Lane', 'YO1 1AA')", _id)
        ' A contact with divno 0 is the consumer record that "b2c" edits.
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, addrno, forename, surname) values (?, 0, ?, 'J', 'Smith')", _id, _id)
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, postcode, tempaccount) values ('UK', ?, 'J Smith', '2 Home Lane', 'YO1 1AA', 0)", account)
        Dim details As New WeldaVan.CrmCore.AddressUtilities.AddressDetails() With {.AddressNo = _id, .Name = "J Smith", .SLAccount = account, .Address1 = "2 Home Lane", .Postcode = "YO1 1AA"}

        Using Answer(Of WeldaVan.CrmCore.AddressUtilities.AddressChangeForm)(Sub(dialog)
                                                                                ' Saved as title "Mrs", forenames "Jane Ann" and
                                                                                ' surname "Smith": the first word, the middle words
                                                                                ' and the last word.
                                                                                AddressBox(dialog, "CRM address", "Name").Text = "Mrs Jane Ann Smith"
                                                                                ClickButton(dialog, "Save")
                                                                            End Sub)
            Assert.Equal(1, New WeldaVan.CrmCore.Dialog.DialogFactory().LoadAddressChange("b2c", _id, "UK", details))
        End Using

        Assert.Equal("Mrs|Jane Ann|Smith", CStr(_manager.ExecuteScalar("select title || '|' || forename || '|' || surname from dba.contact where contno = ?", _id)))
        ' Without a copy, the ledger keeps its name "J Smith"; its tempaccount reads 2 after the
        ' save where it was inserted as 0.
        Assert.Equal("J Smith|2", CStr(_manager.ExecuteScalar("select name || '|' || tempaccount from dba.sledger where opco = 'UK' and sledgerid = ?", account)))
    End Sub

    <Fact>
    Public Sub AddressChange_ForAConsumerOrDivisionWithNoLedgerAccountYet_SavesAndOpensTheAccount()
        Dim account = "S028" & (_id Mod 100000).ToString()
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, forename, surname) values (?, 0, 'J', 'Smith')", _id)
        Dim details As New WeldaVan.CrmCore.AddressUtilities.AddressDetails() With {.AddressNo = _id, .Name = "Mr J Smith", .SLAccount = account, .Address1 = "2 Home Lane", .Postcode = "YO1 1AA"}

        ' The controllers are called directly, with no dialog. "" is the success answer, and a
        ' ledger row that did not exist is created from the details with tempaccount 2.
        Assert.Equal("", New WeldaVan.CrmCore.AddressUtilities.Controllers.B2CAddressChangeController().SaveAddressDetails(CStr(_id), "UK", details, details))
        Assert.Equal("Mr J Smith|2", CStr(_manager.ExecuteScalar("select name || '|' || tempaccount from dba.sledger where opco = 'UK' and sledgerid = ?", account)))

        ' A second account id, with the suffix D, keeps the division controller's new row apart
        ' from the consumer's.
        details.SLAccount = account & "D"
        Assert.Equal("", New WeldaVan.CrmCore.AddressUtilities.Controllers.DivisionAddressChangeController().SaveAddressDetails(CStr(_id), "UK", details, details))
        Assert.Equal("Mr J Smith|2", CStr(_manager.ExecuteScalar("select name || '|' || tempaccount from dba.sledger where opco = 'UK' and sledgerid = ?", account & "D")))
    End Sub

    <Fact>
    Public Sub DeliveryAddress_ForAQuote_FillsTheBlankAddressFromTheDivision_AndSavesIt()
        ' A new company code, "D" plus five digits of _id, gives the option row a company no other
        ' data uses.
        Dim opco = "D" & (_id Mod 100000).ToString()
        _manager.ExecuteNonQuery("insert into dba.address (addrno, address1, address2, postcode) values (?, '1 High Street', 'Leeds', 'LS1 1AA')", _id)
        ' The operating company's "Deliver to" template lays out the lines.
        _manager.ExecuteNonQuery("insert into dba.options_homecurrency (""option"", opco_code, ""value"") values ('Deliver to', ?, '[DN][#NL][A1][#NL][A2]')", opco)
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany, addrno) values (?, 'Northern Works', ?, ?)", _id, opco, _id)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, addrno, forename, surname) values (?, ?, ?, 'Ann', 'Page')", _id, _id, _id)
        _manager.ExecuteNonQuery("insert into dba.quotehdr (quoteno, contno, opco_code) values (?, ?, ?)", _id, _id, opco)
        ' A client reads the system options once, when it starts; one started now sees the new option. (An earlier
        ' test in this process may have read them already.) Starting, it reads the cache sections' hashes afresh.
        App.SharedInstance.GetCacheManager().ReloadCache()
        ' Clears PsSystem's private options report through reflection so that the options are read
        ' again. If the field name stopped matching, GetField would return Nothing and SetValue
        ' would throw.
        GetType(PsSystem).GetField("_systemOptionsReport", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(App.SharedInstance.GetPsSystem(), Nothing)
        Try
            ' The click is posted with BeginInvoke, so it runs after the timer callback has
            ' returned, from the dialog's own message loop.
            Using Answer(Of EvtaRo.DeliveryAddressForm)(Sub(dialog) dialog.BeginInvoke(New Action(AddressOf TestApp.Find(Of Button)(dialog, "cbOK").PerformClick)))
                ' The frame program's window owns the dialog.
                Using owner As New Form()
                    ' The owner's window handle, passed as a 64-bit number, is what the helper
                    ' takes as the dialog's owner.
                    owner.CreateControl()
                    Assert.Equal(DialogResult.OK, New WeldaVan.CrmCore.AddressUtilities.CrmAddressHelper().ShowAddressDialog(_id, owner.Handle.ToInt64()))
                End Using
            End Using
            Assert.Equal("Northern Works|1 High Street|Leeds|LS1 1AA", CStr(_manager.ExecuteScalar("select concat_ws('|', deliveryaddress1, deliveryaddress2, deliveryaddress3, deliverypostcode) from dba.quotehdr where quoteno = ?", _id)))
        Finally
            ' Dispose deletes neither quotes nor options, so this Finally removes them even when
            ' an assertion fails.
            _manager.ExecuteNonQuery("delete from dba.quotehdr where quoteno = ?", _id)
            _manager.ExecuteNonQuery("delete from dba.options_homecurrency where opco_code = ?", opco)
        End Try
    End Sub

    ''' <summary>
    ''' Log rows go before their problem and lead, and the contact and division go before the
    ''' address they point to. The error-dialog check runs last, after the rows are gone.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.doctype where doctypecd like 'S028%'")
        _manager.ExecuteNonQuery("delete from dba.pactnlog where probno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.problem where probno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.lactnlog where leadno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.lead where leadno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.vatrate where taxcode like 'S028%'")
        _manager.ExecuteNonQuery("delete from dba.warehouse where warehousecode like 'S028%'")
        _manager.ExecuteNonQuery("delete from dba.sledger where sledgerid like 'S028%'")
        _manager.ExecuteNonQuery("delete from dba.contact where contno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.division where divno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.address where addrno = ?", _id)
        TestApp.AssertNoErrorDialogs()
    End Sub
End Class
