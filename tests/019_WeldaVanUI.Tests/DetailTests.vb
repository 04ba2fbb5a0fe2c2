' Exercises the CRM detail screens against a live database. The constructor logs in and installs
' an event manager that reports no plug-in events. It then inserts one linked chain of rows (user,
' address, company, division, ledger, contact, quote) under random nine-digit keys. Dispose
' deletes them again, removing quotes and contacts before divisions, companies and addresses. Each
' test either opens an existing record with SetObjectId or starts one with CreateNew from an
' ancestor table built by Parents. It then edits cells in the detail report, passes each report's
' full state to Save, and reads the row back through the connection manager.
Imports WeldaVan.UI.CRM.Detail

''' <summary>
''' The record detail screens as the CRM's frame drives them (028 ComDetail): open a record by its
''' id, change the detail report, save the report's state, and the change is in the database.
''' </summary>
Public Class DetailTests
    Implements IDisposable

    Private ReadOnly _app As App
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager
    ''' <summary>
    ''' Seeded from a new Guid's hash, so each instance draws different keys. Field initialisers run
    ''' before the constructor body, so the five ids below exist before any insert uses them. Each
    ''' is in 100000000..899999999, because Next's upper bound is exclusive, so each has nine digits
    ''' and round-trips through CStr and CInt.
    ''' </summary>
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    Private ReadOnly _compno As Integer = _ids.Next(100000000, 900000000)
    Private ReadOnly _divno As Integer = _ids.Next(100000000, 900000000)
    Private ReadOnly _contno As Integer = _ids.Next(100000000, 900000000)
    Private ReadOnly _addrno As Integer = _ids.Next(100000000, 900000000)
    Private ReadOnly _quoteno As Integer = _ids.Next(100000000, 900000000)

    ''' <summary>The CRM's event manager as the frame hands it over, here with no plug-in events registered.</summary>
    Private Class NoPluginEvents
        Inherits WeldaVan.Extensibility.CrmEventManager

        Public Sub New(app As App)
            MyBase.New(app)
        End Sub

        ''' <summary>
        ''' Answers False for any event id, so no event counts as registered. ProcessEvent's 0 is
        ''' what a call would get anyway.
        ''' </summary>
        Public Overrides Function IsRegisteredEvent(eventid As String) As Boolean
            Return False
        End Function

        Public Overrides Function ProcessEvent(eventid As String) As Integer
            Return 0
        End Function

        Public Overrides ReadOnly Property Initialised As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own keys and its own
    ''' fixture rows.
    ''' </summary>
    Public Sub New()
        _app = TestApp.LoggedIn()
        TestApp.WatchDialogs()
        ' Set in Config before any detail screen is constructed, so the screens the tests create
        ' pick up this manager.
        WeldaVan.UI.Config.SetCrmEventManager(New NoPluginEvents(_app))
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' The user code is fixed and shared by every instance, so the insert tolerates a
        ' duplicate. This user is the company's owner and the quote's salesperson below.
        _manager.ExecuteNonQuery("insert into dba.""user"" (usercode, username) values ('UI019AM', 'Account manager') on conflict do nothing")
        ' The address goes in first because the company, the division and the contact all point at
        ' it through addrno.
        _manager.ExecuteNonQuery("insert into dba.address (addrno, address1, postcode) values (?, '1 High Street', 'AB1 2CD')", _addrno)
        _manager.ExecuteNonQuery("insert into dba.company (compno, compname, owner, addrno) values (?, 'Acme Ltd', 'UI019AM', ?)", _compno, _addrno)
        ' opcompany 'UI' and oprano 'UI019L' match the opco and sledgerid of the ledger inserted
        ' below. The new-quote tests accordingly expect 'UI' as operating company and that
        ' ledger's terms, and 'EUR' from fcurrcode as the quote's currency.
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname, compno, addrno, opcompany, oprano, fcurrcode) values (?, 'Acme North', ?, ?, 'UI', 'UI019L', 'EUR')", _divno, _compno, _addrno)
        ' A run that ended without its Dispose leaves the ledgers behind.
        _manager.ExecuteNonQuery("delete from dba.sledger where opco in ('UI', 'UK') and sledgerid = 'UI019L'")
        ' Terms read by the new-quote test: overalldiscount 5 with compoundoveralldiscount -1
        ' shows as 0 on the new quote, while settlementdiscount1 2.5 is carried over unchanged.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, compoundoveralldiscount, overalldiscount, settlementdiscount1, settlementdiscount2, settlementdays1, settlementdays2) values ('UI', 'UI019L', 'Acme North', -1, 5, 2.5, 0, 10, 0)")
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, addrno, forename, surname) values (?, ?, ?, 'Ann', 'Smith')", _contno, _divno, _addrno)
        ' The salesperson ties this quote to the account manager that the restriction test names
        ' in dba.userrestriction.
        _manager.ExecuteNonQuery("insert into dba.quotehdr (quoteno, contno, divno, opco_code, salesperson) values (?, ?, ?, 'UK', 'UI019AM')", _quoteno, _contno, _divno)
    End Sub

    ''' <summary>
    ''' Runs after every test, pass or fail. Quotes go by number or by contact, so quotes saved by
    ''' the new-quote tests go too. Contacts go by division, which covers the new contact. Addresses
    ''' go by number or by the text the new-contact and new-division tests write.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.userrestriction where acctmgr = 'UI019AM'")
        _manager.ExecuteNonQuery("delete from dba.quotehdr where quoteno = ? or contno = ?", _quoteno, _contno)
        _manager.ExecuteNonQuery("delete from dba.contact where divno = ?", _divno)
        _manager.ExecuteNonQuery("delete from dba.division where divno = ?", _divno)
        ' Covers both operating companies because one test adds a second ledger with the same
        ' sledgerid under 'UK'.
        _manager.ExecuteNonQuery("delete from dba.sledger where opco in ('UI', 'UK') and sledgerid = 'UI019L'")
        _manager.ExecuteNonQuery("delete from dba.company where compno = ?", _compno)
        _manager.ExecuteNonQuery("delete from dba.address where addrno = ? or address1 = 'UI019 new address'", _addrno)
        ' Checked after the deletes, so a failed assertion here still leaves the database cleaned
        ' up.
        TestApp.AssertNoErrorDialogs()
    End Sub

    <Fact>
    Public Sub Contact_OpensWithItsAddress_AndSavesAnEditedField()
        Using detail As New ContactDetail()
            ' The id goes in as a string. The test expects the address in the second report and
            ' the company as an ancestor, although the contact row itself holds only its division.
            detail.SetObjectId(CStr(_contno))
            Dim report = detail.GetDetailReport()
            Assert.Equal("Smith", report.GetItem(1, "contact_surname"))
            Assert.Equal("1 High Street", detail.GetDetail2Report().GetItem(1, "address_address1"))
            Assert.Equal(CStr(_compno), detail.GetAncestor().GetAncestorObjectIdByObjectType("company"))
            Assert.False(detail.GetLoadFailed())

            report.SetItem(1, "contact_jobtitle", "Buyer")
            ' Save takes the full states in the order detail, then address, and the test expects
            ' 1. The job title is checked after the Using block, so it is read from the database
            ' and not from the screen.
            Assert.Equal(1, detail.Save({report.GetFullState(), detail.GetDetail2Report().GetFullState()}))
        End Using
        Assert.Equal("Buyer", _manager.ExecuteScalar("select jobtitle from dba.contact where contno = ?", _contno))
    End Sub

    <Fact>
    Public Sub Company_OpensAndSavesAnEditedField()
        Using detail As New CompanyDetail()
            detail.SetObjectId(CStr(_compno))
            Dim report = detail.GetDetailReport()
            Assert.Equal("Acme Ltd", report.GetItem(1, "company_compname"))

            report.SetItem(1, "company_compname", "Acme Holdings Ltd")
            Assert.Equal(1, detail.Save({report.GetFullState()}))
        End Using
        Assert.Equal("Acme Holdings Ltd", _manager.ExecuteScalar("select compname from dba.company where compno = ?", _compno))
    End Sub

    <Fact>
    Public Sub Quote_OpensAndSavesAnEditedField_AnEmptySalespersonIsStoredAsNull()
        Using detail As New QuoteDetail()
            detail.SetObjectId(CStr(_quoteno))
            Dim report = detail.GetDetailReport()
            Assert.Equal(CStr(_contno), report.GetItem(1, "quotehdr_contno"))

            report.SetItem(1, "quotehdr_customerorderref", "PO-4711")
            ' An empty string set into the salesperson cell must reach the database as NULL rather
            ' than as an empty string.
            report.SetItem(1, "quotehdr_salesperson", "")
            Assert.Equal(1, detail.Save({report.GetFullState()}))
        End Using
        Assert.Equal("PO-4711", _manager.ExecuteScalar("select customerorderref from dba.quotehdr where quoteno = ?", _quoteno))
        Assert.Equal(DBNull.Value, _manager.ExecuteScalar("select salesperson from dba.quotehdr where quoteno = ?", _quoteno))
    End Sub

    <Fact>
    Public Sub Open_ARecordThatIsNotThere_OrThatTheUsersRestrictionsDeny_Fails()
        Using detail As New CompanyDetail()
            ' The id is drawn the same way as the fixture's but never inserted, so opening it must
            ' throw KeyNotFoundException.
            Assert.Throws(Of KeyNotFoundException)(Sub() detail.SetObjectId(CStr(_ids.Next(100000000, 900000000))))
        End Using

        ' Restricts the current database user by account manager 'UI019AM', the quote's
        ' salesperson. Opening the quote must then throw UnauthorizedAccessException. Dispose
        ' removes this row.
        _manager.ExecuteNonQuery("insert into dba.userrestriction (usercode, acctmgr, quotestatus) values (current_user, 'UI019AM', 0)")
        Using detail As New QuoteDetail()
            Assert.Throws(Of UnauthorizedAccessException)(Sub() detail.SetObjectId(CStr(_quoteno)))
        End Using
    End Sub

    ''' <summary>The records above a new record, as the frame hands them to ComDetail.CreateNew.</summary>
    Private Function Parents(ParamArray rows As String()()) As WeldaVan.XmlApi.Ancestor
        Dim ancestor As New WeldaVan.XmlApi.Ancestor(_app)
        ' The columns are read positionally from each row array: object type, id, then desc3. The
        ' tests fill desc3 with the owner's user code on company rows and with an empty string
        ' elsewhere.
        Dim table As New DataTable("ancestor")
        table.Columns.Add("objecttype")
        table.Columns.Add("objectid")
        table.Columns.Add("desc3")
        For Each row In rows
            ' Each String() becomes the row's item array, one cell per column in the order above.
            table.Rows.Add(row)
        Next
        ancestor.Load(table)
        Return ancestor
    End Function

    <Fact>
    Public Sub NewContact_UnderItsDivision_GetsNewNumbersForItselfAndItsAddress()
        ' Nearest parent first. The division row supplies the divno that CreateNew puts into the
        ' new contact.
        Dim ancestor = Parents({"division", CStr(_divno), ""}, {"company", CStr(_compno), "UI019AM"})
        Using detail As New ContactDetail()
            detail.CreateNew(ancestor)
            Dim report = detail.GetDetailReport()
            Dim address = detail.GetDetail2Report()
            Assert.Equal(CStr(_divno), report.GetItem(1, "contact_divno"))
            report.SetItem(1, "contact_surname", "Jones")
            ' InsertRow(0) appends a blank row to the address report. Save must insert it as a new
            ' address and link the contact to it, as the join below checks.
            address.InsertRow(0)
            address.SetItem(1, "address_address1", "UI019 new address")

            Assert.Equal(1, detail.Save({report.GetFullState(), address.GetFullState()}))
            ' GetObjectId gives the number assigned on save; an empty string would mean none was
            ' assigned.
            Dim contno = detail.GetObjectId()
            Assert.NotEqual("", contno)
            Assert.Equal("Jones", _manager.ExecuteScalar("select surname from dba.contact where contno = ?", CInt(contno)))
            Assert.Equal("UI019 new address", _manager.ExecuteScalar("select a.address1 from dba.contact c join dba.address a on a.addrno = c.addrno where c.contno = ?", CInt(contno)))
        End Using
    End Sub

    <Fact>
    Public Sub NewQuote_ForAContact_TakesItsDivisionsLedger_AndTheAccountManagerAsSalesperson()
        Dim ancestor = Parents({"contact", CStr(_contno), ""}, {"division", CStr(_divno), ""}, {"company", CStr(_compno), "UI019AM"})
        Using detail As New QuoteDetail()
            detail.CreateNew(ancestor)
            Dim report = detail.GetDetailReport()
            Assert.Equal(CStr(_divno), report.GetItem(1, "quotehdr_divno"))
            ' The expected salesperson equals both the company's owner and the company row's
            ' desc3. Operating company and currency match the division's opcompany and fcurrcode.
            Assert.Equal("UI019AM", report.GetItem(1, "quotehdr_salesperson"))
            Assert.Equal("UI", report.GetItem(1, "quotehdr_opco_code"))
            Assert.Equal("EUR", report.GetItem(1, "quotehdr_fcurr"))
            ' A ledger that compounds its discount off the invoice totals passes no overall discount on.
            Assert.Equal(0D, CDec(report.GetItem(1, "quotehdr_overalldiscountpercent")))
            Assert.Equal(2.5D, CDec(report.GetItem(1, "quotehdr_settlementdiscountpercent1")))

            Assert.Equal(1, detail.Save({report.GetFullState()}))
            ' The saved quote is later removed by Dispose's delete on contno.
            Assert.Equal("UI", _manager.ExecuteScalar("select opco_code from dba.quotehdr where quoteno = ?", CInt(detail.GetObjectId())))
        End Using
    End Sub

    <Fact>
    Public Sub NewQuote_ForADivisionWithLedgersInTwoCompanies_TakesTheLedgerTheUserPicks()
        ' The division's account is in a second operating company's ledger too.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, compoundoveralldiscount, overalldiscount, settlementdiscount1, settlementdiscount2, settlementdays1, settlementdays2) values ('UK', 'UI019L', 'Acme North (UK)', 0, 7.5, 1, 0, 30, 0)")
        Dim ancestor = Parents({"contact", CStr(_contno), ""}, {"division", CStr(_divno), ""}, {"company", CStr(_compno), "UI019AM"})
        Dim offered As String() = Nothing
        ' A WinForms timer plays the user. CreateNew shows the ledger picker modally, and the
        ' modal loop still raises Tick on this thread, so the handler can pick a row and click OK.
        Dim user As New Timer() With {.Interval = 200}
        AddHandler user.Tick, Sub()
                                  Dim dialog = Application.OpenForms.OfType(Of WeldaVan.UI.CrmCore.Dialog.SelectSledgerForQuoteForm)().FirstOrDefault(Function(f) f.Visible)
                                  If dialog Is Nothing Then Return
                                  ' Stopped before the form is worked, so a later tick cannot pick
                                  ' or click a second time.
                                  user.Stop()
                                  Dim ledgers = TestApp.Find(Of WeldaVan.UI.DataWindow.ReportViewer)(dialog, "rvMain")
                                  offered = Enumerable.Range(1, ledgers.RowCount).Select(Function(r) CStr(ledgers.GetItem(r, "opco"))).ToArray()
                                  ' DataWindow rows are 1-based. With offered = {"UI", "UK"}, "UK"
                                  ' is at array index 1, which is row 2.
                                  ledgers.DataWindowControl.SetRow(Array.IndexOf(offered, "UK") + 1)
                                  TestApp.Find(Of System.Windows.Forms.Button)(dialog, "cbOK").PerformClick()
                              End Sub
        user.Start()
        Using detail As New QuoteDetail()
            Try
                detail.CreateNew(ancestor)
            Finally
                user.Dispose()
            End Try
            Dim report = detail.GetDetailReport()
            Assert.Equal({"UI", "UK"}, offered)
            Assert.Equal("UK", report.GetItem(1, "quotehdr_opco_code"))
            ' The sledgerid is the same in both companies, so only opco_code and the 7.5 discount
            ' show which ledger was picked.
            Assert.Equal("UI019L", report.GetItem(1, "quotehdr_targetledger"))
            ' The picked ledger's own discount terms.
            Assert.Equal(7.5D, CDec(report.GetItem(1, "quotehdr_overalldiscountpercent")))
        End Using
    End Sub

    <Fact>
    Public Sub NewDivision_UnderItsCompany_AndNewLead_UnderItsContact_AreSavedWithNewNumbers()
        Using detail As New DivisionDetail()
            detail.CreateNew(Parents({"company", CStr(_compno), "UI019AM"}))
            Dim report = detail.GetDetailReport()
            Dim address = detail.GetDetail2Report()
            Assert.Equal(CStr(_compno), report.GetItem(1, "division_compno"))
            report.SetItem(1, "division_divname", "Acme South")
            ' Unlike the contact's, the new division's address report already has row 1 to fill,
            ' so no InsertRow comes first.
            address.SetItem(1, "address_address1", "UI019 new address")

            Assert.Equal(1, detail.Save({report.GetFullState(), address.GetFullState()}))
            ' The concatenation checks the name and the linked address in one scalar query. The
            ' new address is removed by Dispose's delete on address1.
            Assert.Equal("Acme South|UI019 new address", _manager.ExecuteScalar("select d.divname || '|' || a.address1 from dba.division d join dba.address a on a.addrno = d.addrno where d.divno = ?", CInt(detail.GetObjectId())))
            _manager.ExecuteNonQuery("delete from dba.division where divno = ?", CInt(detail.GetObjectId()))
        End Using
        Using detail As New LeadDetail()
            detail.CreateNew(Parents({"contact", CStr(_contno), ""}, {"division", CStr(_divno), ""}, {"company", CStr(_compno), "UI019AM"}))
            Dim report = detail.GetDetailReport()
            report.SetItem(1, "lead_description", "UI019 new lead")

            Assert.Equal(1, detail.Save({report.GetFullState()}))
            ' Contact and division come from the ancestor rows, not from anything set in the
            ' report.
            Assert.Equal(_contno & "|" & _divno & "|UI019 new lead", _manager.ExecuteScalar("select contno || '|' || divno || '|' || description from dba.lead where leadno = ?", CInt(detail.GetObjectId())))
            _manager.ExecuteNonQuery("delete from dba.lead where leadno = ?", CInt(detail.GetObjectId()))
        End Using
    End Sub

    <Fact>
    Public Sub Job_OpensWithItsOwnFields()
        Dim jobid = _ids.Next(100000000, 900000000)
        _manager.ExecuteNonQuery("insert into dba.job (jobid, contno, description) values (?, ?, 'UI019 job')", jobid, _contno)
        ' The job is not among the fixture rows that Dispose deletes, so it is deleted here even
        ' when an assertion fails.
        Try
            Using detail As New JobDetail()
                detail.SetObjectId(CStr(jobid))
                Assert.Equal("UI019 job", detail.GetDetailReport().GetItem(1, "job_description"))
            End Using
        Finally
            _manager.ExecuteNonQuery("delete from dba.job where jobid = ?", jobid)
        End Try
    End Sub

    <Fact>
    Public Sub NewJob_UnderItsContact_IsSavedWithANewJobNumber()
        Using detail As New JobDetail()
            detail.CreateNew(Parents({"contact", CStr(_contno), ""}, {"division", CStr(_divno), ""}, {"company", CStr(_compno), "UI019AM"}))
            Dim report = detail.GetDetailReport()
            report.SetItem(1, "job_description", "UI019 new job")

            Assert.Equal(1, detail.Save({report.GetFullState()}))
            ' The job is deleted in the test, since Dispose does not delete jobs.
            Assert.Equal(_contno & "|UI019 new job", _manager.ExecuteScalar("select contno || '|' || description from dba.job where jobid = ?", CInt(detail.GetObjectId())))
            _manager.ExecuteNonQuery("delete from dba.job where jobid = ?", CInt(detail.GetObjectId()))
        End Using
    End Sub
    ''' <summary>
    ''' The product search's detail pane (quote lines): a tab that the user's dictionary shows and the
    ''' default one hides is shown, and a user tab that both dictionaries define is shown once.
    ''' </summary>
    <Fact>
    Public Sub ProductSearchDetail_TakesTheUsersDictionaryBeforeTheDefaultOne()
        ' The current user's dictionary is changed in the session's user record, so it is restored
        ' in Finally along with deleting the inserted rows.
        Dim user = _app.GetCurrentUser()
        Dim dictionary = user.GetItem(1, "user_dictionary")
        ' Two rows for the same tab: visible 1 under 'UI019' and visible 0 under 'default'. The
        ' tab must appear in the list.
        _manager.ExecuteNonQuery("insert into dba.reqd_fields (datawindow, field, objecttype, dictionary, visible, obsolete) values " &
                                 "('w_response_select_proditem_forquote', 'tabpage_catalog', 'windowobject', 'UI019', 1, 0), ('w_response_select_proditem_forquote', 'tabpage_catalog', 'windowobject', 'default', 0, 0)")
        ' The same user tab under both dictionaries. The assertion expects its report id as the
        ' tab name tabpage_d_list_quotelne, exactly once.
        _manager.ExecuteNonQuery("insert into dba.system_usertabs (windowname, tabname, tabposition, reportid, obsolete, dictionary) values " &
                                 "('proditem_forquote_xtra', 'UI019 lines', 9, 'd_list_quotelne', 0, 'UI019'), ('proditem_forquote_xtra', 'UI019 lines', 9, 'd_list_quotelne', 0, 'default')")
        Try
            user.SetItem(1, "user_dictionary", "UI019")
            Using detail As New ProditemForSearchDetail()
                Dim tabs = detail.GetTabItems().Select(Function(t) t.PbName).ToList()
                Assert.Contains("tabpage_catalog", tabs)
                Assert.Single(tabs.Where(Function(t) t = "tabpage_d_list_quotelne"))
            End Using
        Finally
            user.SetItem(1, "user_dictionary", dictionary)
            _manager.ExecuteNonQuery("delete from dba.reqd_fields where datawindow = 'w_response_select_proditem_forquote' and field = 'tabpage_catalog'")
            _manager.ExecuteNonQuery("delete from dba.system_usertabs where windowname = 'proditem_forquote_xtra' and tabname = 'UI019 lines'")
        End Try
    End Sub

    <Fact>
    Public Sub SpecialPricingTab_OnceDisposed_GetsNoMoreQuantityChanges()
        ' Both tabs' handlers add to the same list. Only the open tab is fed a change, so {3}
        ' shows that the disposed tab heard nothing and the open one heard exactly once.
        Dim heard As New List(Of Decimal)
        Dim closed As New ProductsSpecialPricingTabItem()
        AddHandler closed.QuantityChanged, Sub(s, e) heard.Add(e.Quantity)
        closed.Dispose()
        Using open As New ProductsSpecialPricingTabItem()
            AddHandler open.QuantityChanged, Sub(s, e) heard.Add(e.Quantity)
            ' The quantity, 3, is the last argument and comes back as e.Quantity.
            open.OnMloeQuantityChanged(Me, New ProductSpecialPricingQuantityChangedEventArgs(1, "U", "T19", 3D))
        End Using
        Assert.Equal({3D}, heard)
    End Sub
End Class
