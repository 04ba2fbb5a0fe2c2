' Tests that a record's detail screen shows, saves and checks its data, driving the shell's UI
' thread through the helpers that ShellTests defines and using rows written straight to the
' database. InsertDetailRows seeds one record of each type. OpenRecord opens a record the way a
' link does and returns the active sheet. ShownFields waits for that sheet's grid to fill, then
' reads it back as a column-to-text map. The rows stay in the database between tests, so each test
' resets any field it depends on before it opens a record.
Imports System.Threading
Imports WeldaVan.UI

''' <summary>
''' A record's detail screen in the start, as the user sees it: a record opened through WindowAction "openwindow"
''' (a mibelor:// link, a list row's drill-down) shows its detail report's fields with the record's values in the
''' sheet's body; the shell's Save keeps an edit; a required field left empty gives the screen's message.
''' </summary>
Partial Public Class ShellTests

    ''' <summary>The detail tests' own rows (ids 7001; the product, category and ledgers of operating company H, whose object ids are the company's letter and the code, in lower case as a mibelor:// link hands them on).</summary>
    Private Shared Sub InsertDetailRows()
        ' Every record shares id 7001 so that address, company, division and contact link to one
        ' another, and each row comes after the rows whose ids it names.
        For Each statement In {
            "insert into dba.address (addrno, compno, address1, address3, postcode) values (7001, 7001, '12 Mill Lane', 'Leeds', 'LS11 5AB')",
            "insert into dba.company (compno, compname, addrno) values (7001, 'Hollis Joinery Ltd', 7001)",
            "insert into dba.division (divno, divname, opcompany, compno, addrno) values (7001, 'Hollis Joinery Leeds', 'UK', 7001, 7001)",
            "insert into dba.contact (contno, divno, addrno, title, forename, surname) values (7001, 7001, 7001, 'Mrs', 'Margaret', 'Hollis')",
            "insert into dba.lead (leadno, contno, divno, description) values (7001, 7001, 7001, 'Oak staircase')",
            "insert into dba.problem (probno, contno, divno, description) values (7001, 7001, 7001, 'Sticking door')",
            "insert into dba.quotehdr (quoteno, contno, divno, opco_code, customerorderref) values (7001, 7001, 7001, 'UK', 'HJ-7001')",
            "insert into dba.quotelne (lineid, quoteno, lineno, opco_code, ""desc"", qty) values (7001, 7001, 1, 'UK', 'Oak spindles', 12)",
            "insert into dba.campaign (campaignid, description) values (7001, 'Spring mailing')",
            "insert into dba.campaignactivity (campaignactivityid, campaignid, description) values (7001, 7001, 'First letter')",
            "insert into dba.mailmerge (mailmergeid, description) values (7001, 'Spring letter')",
            "insert into dba.contract (contractid, contno, compno, description) values (7001, 7001, 7001, 'Maintenance 2027')",
            "insert into dba.contractschedule (scheduleid, contractid, mainaddressid, description) values (7001, 7001, 7001, 'Quarterly visit')",
            "insert into dba.document (documentno, contno, divno, description) values (7001, 7001, 7001, 'Survey report')",
            "insert into dba.job (jobid, contno, description) values (7001, 7001, 'Fit staircase')",
            "insert into dba.inventory (inventoryid, divno, description, serialno) values (7001, 7001, 'Spindle moulder', 'SM-7001')",
            "insert into dba.proditem (opco_code, prodref, proddesc) values ('H', 'OAK1', 'Oak spindle')",
            "insert into dba.prodcatg (opco_code, prodcateg, categdesc) values ('H', 'STAIR', 'Staircase parts')",
            "insert into dba.sledger (opco, sledgerid, name) values ('H', 'HOL001', 'Hollis Joinery Ltd')",
            "insert into dba.pledger (opco, pledgerid, name) values ('H', 'TIM001', 'Leeds Timber Supplies')"}
            ' Adding "on conflict do nothing" lets every test and every theory case call this
            ' again. A row left by an earlier run keeps its values, which is why tests that edit a
            ' field set it back first.
            Execute(statement & " on conflict do nothing")
        Next
    End Sub

    ''' <summary>What the sheet's body shows: the viewer's visible columns with the text of the record's row.</summary>
    Private Function ShownFields(sheet As WeldaVanCrm.Sheet) As Dictionary(Of String, String)
        ' The viewer fills its rows once the retrieve has run: wait for them.
        WaitFor(Function() If(FindControls(Of DataGridView)(sheet).First().RowCount > 0, "", Nothing), 20)
        ' WaitFor treats "" as found and Nothing as not yet. If the 20 seconds run out it returns
        ' Nothing and goes on, and the row-count assertion below then fails. A detail sheet must
        ' hold exactly one row. Hidden columns are dropped, so looking up a field that is not
        ' visible throws.
        Return Ui(Function()
                      Dim grid = FindControls(Of DataGridView)(sheet).First()
                      Assert.Equal(1, grid.RowCount)
                      Return grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).ToDictionary(Function(c) c.Name, Function(c) CStr(grid.Rows(0).Cells(c.Index).FormattedValue))
                  End Function)
    End Function

    ''' <summary>
    ''' The load is called from the test thread, and Settle then pumps the UI thread's queue so that
    ''' the posted open runs. The result assumes that the sheet just opened has become the active
    ''' one.
    ''' </summary>
    Private Function OpenRecord(objectType As String, objectId As String) As WeldaVanCrm.Sheet
        WindowAction.LoadRecordInWeldaVanCRM(objectType, objectId)
        Settle()
        Return Ui(Function() _frame.ActiveSheet)
    End Function

    ''' <summary>
    ''' There is one case per object type: the sheet's name is "w_sheet_detail_" plus the type, and
    ''' each field is named table_column. The quote case reads from quotehdr, so its field is
    ''' quotehdr_customerorderref rather than one prefixed with the object type.
    ''' </summary>
    <Theory>
    <InlineData("contact", "7001", "contact_surname", "Hollis")>
    <InlineData("company", "7001", "company_compname", "Hollis Joinery Ltd")>
    <InlineData("division", "7001", "division_divname", "Hollis Joinery Leeds")>
    <InlineData("lead", "7001", "lead_description", "Oak staircase")>
    <InlineData("problem", "7001", "problem_description", "Sticking door")>
    <InlineData("quote", "7001", "quotehdr_customerorderref", "HJ-7001")>
    <InlineData("campaign", "7001", "campaign_description", "Spring mailing")>
    <InlineData("campaignactivity", "7001", "campaignactivity_description", "First letter")>
    <InlineData("mailmerge", "7001", "mailmerge_description", "Spring letter")>
    <InlineData("contract", "7001", "contract_description", "Maintenance 2027")>
    <InlineData("contractschedule", "7001", "contractschedule_description", "Quarterly visit")>
    <InlineData("document", "7001", "document_description", "Survey report")>
    <InlineData("job", "7001", "job_description", "Fit staircase")>
    <InlineData("inventory", "7001", "inventory_description", "Spindle moulder")>
    <InlineData("proditem", "hoak1", "proditem_proddesc", "Oak spindle")>
    <InlineData("prodcatg", "hstair", "prodcatg_categdesc", "Staircase parts")>
    <InlineData("sledger", "hhol001", "sledger_name", "Hollis Joinery Ltd")>
    <InlineData("pledger", "htim001", "pledger_name", "Leeds Timber Supplies")>
    Public Sub Link_OpensTheRecordsDetailScreen_ShowingItsFieldsAndValues(objectType As String, objectId As String, field As String, value As String)
        InsertDetailRows()
        Dim sheet = OpenRecord(objectType, objectId)
        Assert.Equal("w_sheet_detail_" & objectType, Ui(Function() sheet.Name))
        ' GetObjectId must return the id exactly as it was passed in, so a lower-case id such as
        ' "hoak1" comes back lower-case.
        Assert.Equal(objectId, Ui(Function() sheet.Detail.GetObjectId()))
        Assert.Equal(value, ShownFields(sheet)(field))
    End Sub

    <Fact>
    Public Sub TypesWithoutADetailScreenOfTheirOwn_EndInNoCastError()
        ' The dashboard's detail has no report of its own: its window closes. ComDocumentDetail is no detail screen: the web detail opens.
        Dim sheets = Ui(Function() _frame.Sheets.Count(Function(s) Not s.IsDisposed))
        ' Only sheets that are not disposed are counted. The dashboard's window opens and closes
        ' again, so the count must match the one taken before and no cast error may be thrown.
        Ui(Sub() _frame.OpenDetail("dashboard", "1"))
        Settle()
        Assert.Equal(sheets, Ui(Function() _frame.Sheets.Count(Function(s) Not s.IsDisposed)))
        ' OpenDetail returns the sheet it opened. A comdocument sheet must hold exactly one web
        ' detail control.
        Dim web = Ui(Function() _frame.OpenDetail("comdocument", "7001"))
        Assert.Single(Ui(Function() FindControls(Of HtmlDetailControl)(web)))
    End Sub

    <Fact>
    Public Sub ListRow_DrillsDownToItsRecord_TheListIsNotEdited()
        InsertDetailRows()
        Assert.True(ClickRibbonButton("CONTACTS"))
        Settle()
        Dim list = Ui(Function() _frame.ActiveSheet)
        Dim grid = Ui(Function() FindControls(Of DataGridView)(list).Single())
        ' FindRow takes a filter expression and a 1-based range and returns 0 when nothing
        ' matches. Hence the row > 0 check, and row - 1 for the grid's 0-based index.
        Dim row = Ui(Function() list.Viewer.DataWindowControl.FindRow("contact_contno = 7001", 1, list.Viewer.RowCount))
        Assert.True(row > 0)
        Ui(Sub()
               grid.Focus()
               grid.CurrentCell = grid.Rows(row - 1).Cells(0)
           End Sub)
        ' PressKey posts a real key-down message to the window queue so that the application's
        ' message filters see it. Setting the cell or calling a handler directly would skip them.
        PressKey(grid, Keys.Enter)
        Settle()
        ' Enter must drill down rather than put the list's current cell into edit mode.
        Assert.False(Ui(Function() grid.IsCurrentCellInEditMode))
        Dim detail = Ui(Function() _frame.ActiveSheet)
        Assert.Equal("w_sheet_detail_contact", Ui(Function() detail.Name))
        Assert.Equal("7001", Ui(Function() detail.Detail.GetObjectId()))
    End Sub

    <Fact>
    Public Sub DetailSave_KeepsAnEdit_ARequiredFieldLeftEmptyGivesTheScreensMessage()
        InsertDetailRows()
        ' An earlier run of this test leaves "Director" and may leave the surname changed, so both
        ' are reset before the screen opens.
        Execute("update dba.contact set jobtitle = null, surname = 'Hollis' where contno = 7001")
        Dim sheet = OpenRecord("contact", "7001")
        Dim grid = Ui(Function() FindControls(Of DataGridView)(sheet).First())
        ' Typed into the field.
        Ui(Sub() grid.Rows(0).Cells("contact_jobtitle").Value = "Director")
        Assert.True(ClickRibbonButton("SAVERECORD"))
        Settle()
        Assert.Equal("Director", CStr(Scalar("select jobtitle from dba.contact where contno = 7001")))
        ' Closing and reopening makes the shown value come from the database rather than from the
        ' edited grid.
        Ui(Sub() sheet.Close())
        Assert.Equal("Director", ShownFields(OpenRecord("contact", "7001"))("contact_jobtitle"))

        sheet = Ui(Function() _frame.ActiveSheet)
        grid = Ui(Function() FindControls(Of DataGridView)(sheet).First())
        Ui(Sub() grid.Rows(0).Cells("contact_surname").Value = "")
        ' The save raises a modal message box that blocks the UI call until the box closes.
        ' Running the click on a pool thread frees this thread to find and close it.
        Dim click = Tasks.Task.Run(Function() ClickRibbonButton("SAVERECORD"))
        Dim box = WaitFor(Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox")), 30)
        Assert.NotNull(box)
        ' Mono's message box paints its text, so the text it was given is read from its private
        ' msgbox_text field.
        Dim text = Ui(Function() CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
        Ui(Sub() box.Close())
        ' Waiting on the click proves that the ribbon call returned once the box was closed.
        Assert.True(click.Wait(TimeSpan.FromSeconds(30)))
        Assert.Equal("Please fill in the required fields:" & vbCrLf & "contact_surname", text)
        ' The rejected save must leave the stored surname untouched.
        Assert.Equal("Hollis", CStr(Scalar("select surname from dba.contact where contno = 7001")))
    End Sub
    ''' <summary>The contact's screen fills the Record tab's Call and E-mail drop-downs (and the Home tab's Call, after its dialler) with the contact's numbers and addresses (database/rows/106_shell2.sql).</summary>
    <Fact>
    Public Sub ContactScreen_CallAndEmailDropDownsListTheContactsNumbersAndAddresses()
        ' These ids lie apart from the 7001 rows, so the division 9400 holds only these two
        ' contacts and the drop-downs list nothing else.
        For Each statement In {
            "insert into dba.division (divno, divname, phone) values (9400, 'Pryce Glazing Bristol', '0117 496 0500')",
            "insert into dba.contact (contno, divno, forename, surname, primephone, email) values (9400, 9400, 'Owen', 'Pryce', '0117 496 0501', 'owen@pryce.example')",
            "insert into dba.contact (contno, divno, forename, surname, email) values (9401, 9400, 'Ann', 'Pryce', 'ann@pryce.example')",
            "insert into dba.addphone (addphoneid, contno, typecd, description, phone) values (9400, 9400, 'MOB', 'Mobile', '07700 900500')"}
            Execute(statement & " on conflict do nothing")
        Next
        ' The Finally removes the rows even when an assertion fails, deleting phones, then
        ' contacts, then the division, so that children go before the rows they point to.
        Try
            ContactScreenDropDowns()
        Finally
            Execute("delete from dba.addphone where addphoneid = 9400")
            Execute("delete from dba.contact where contno in (9400, 9401)")
            Execute("delete from dba.division where divno = 9400")
        End Try
    End Sub

    Private Sub ContactScreenDropDowns()
        OpenRecord("contact", "9400")
        ' The look-up searches every command tab's groups for the single drop-down with this name.
        ' It waits until the list holds more than one item, because the fixed first entry is there
        ' before the contact's entries load. Carriage returns are stripped so that items compare
        ' with vbLf.
        Dim entries = Function(code As String) WaitFor(Function()
                                                           Dim texts = _host.Ribbon.CommandTabs.Cast(Of Telerik.WinControls.UI.RibbonTab)().SelectMany(Function(t) t.Items.Cast(Of Telerik.WinControls.UI.RadRibbonBarGroup)()).SelectMany(Function(g) g.Items.OfType(Of Telerik.WinControls.UI.RadDropDownButtonElement)()).Single(Function(b) b.Name = code).Items.Select(Function(i) i.Text.Replace(vbCr, "")).ToList()
                                                           Return If(texts.Count > 1, texts, Nothing)
                                                       End Function, 30)
        ' Three numbers are expected, in this order: the contact's prime phone under their name,
        ' the extra phone with its description in brackets, and the division's phone labelled
        ' "Main number".
        Dim numbers = {"Owen Pryce" & vbLf & "0117 496 0501", "Owen Pryce (Mobile)" & vbLf & "07700 900500", "Pryce Glazing Bristol" & vbLf & "Main number" & vbLf & "0117 496 0500"}
        Assert.Equal({"Open Dialler"}.Concat(numbers), entries("RECORD TELEPHONY PHONE NUMBERS"))
        ' The Home tab's Call list must match the Record tab's list entry for entry.
        Assert.Equal({"Open Dialler"}.Concat(numbers), entries("TELEPHONY PHONE NUMBERS"))
        ' Each contact of the division that has an e-mail address is listed under the division's
        ' name, after the fixed "New Blank Email" entry.
        Assert.Equal({"New Blank Email", "Pryce Glazing Bristol" & vbLf & "Ann Pryce" & vbLf & "ann@pryce.example", "Pryce Glazing Bristol" & vbLf & "Owen Pryce" & vbLf & "owen@pryce.example"}, entries("QUICK EMAIL LIST"))
    End Sub
End Class
