' UI tests of the CRM shell's detail screens, driven through the live forms. Each test seeds its
' rows with SQL and opens a record or search as a user would. Clicks that open modal dialogs run
' on a Task, so the test thread can find the dialog and answer it on the UI thread through Ui. The
' results are read back from the database or from reopened screens. Seeds use "on conflict do
' nothing" and fixed ids, and the fields a test changes are reset first, so a rerun starts from
' the same state.
Imports System.Threading
Imports Telerik.WinControls.UI

''' <summary>
''' A detail screen's own ribbon tab, as the user works it: the quote's "Recalculate" (BaseDetail's detail-event buttons,
''' found by the tab's context) prices the quote's lines again and the reopened quote shows the new value.
''' </summary>
Partial Public Class ShellTests

    <Fact>
    Public Sub QuoteRibbon_Recalculate_PricesTheLinesAgain_TheReopenedQuoteShowsTheValue()
        ' The quote line has 3 of D2OAK at price 0, and the product's selling price is 1250.
        For Each statement In {
            "insert into dba.division (divno, divname, opcompany) values (7501, 'Detail2 Joinery', 'UK')",
            "insert into dba.proditem (opco_code, prodref, proddesc, prodsell, selldecimals) values ('UK', 'D2OAK', 'Oak newel', 1250, 2)",
            "insert into dba.quotehdr (quoteno, divno, opco_code, customerorderref) values (7501, 7501, 'UK', 'D2-7501')",
            "insert into dba.quotelne (lineid, quoteno, lineno, opco_code, cn_ref, ""desc"", qty, price, selldecimals) values (7501, 7501, 1, 'UK', 'D2OAK', 'Oak newel', 3, 0, 2)"}
            ' Rows left by an earlier run are kept rather than causing a failure.
            Execute(statement & " on conflict do nothing")
        Next
        ' An earlier run will already have recalculated these, so the price and the header value
        ' go back to 0, which the first assert expects.
        Execute("update dba.quotelne set price = 0 where lineid = 7501")
        Execute("update dba.quotehdr set value = 0 where quoteno = 7501")
        Dim sheet = OpenRecord("quote", "7501")
        Assert.Equal("0", ShownFields(sheet)("quotehdr_value"))
        ' The click blocks until the confirmation box is answered, so it runs on a Task while this
        ' thread finds and answers the box.
        Dim click = Tasks.Task.Run(Function() ClickRibbonButton("QUOTERECALCULATE"))
        ' The box is found by its type name among the open forms, and the wait lasts up to 30
        ' seconds.
        Dim box = WaitFor(Function() System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name.Contains("MessageBox")), 30)
        Assert.NotNull(box)
        ' The message text is read from the box's private msgbox_text field through reflection, on
        ' the UI thread.
        Assert.Equal("Are you sure you want to recalculate all the prices on this quote?", Ui(Function() CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))))
        ' "&" is removed because a mnemonic marker may be part of the button text.
        Ui(Sub() FindControls(Of Button)(box).First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick())
        Assert.True(click.Wait(TimeSpan.FromSeconds(30)))
        ' The recalculated line price equals the product's prodsell of 1250.
        Assert.Equal(1250L, Scalar("select price from dba.quotelne where lineid = 7501"))
        Ui(Sub() sheet.Close())
        ' Reopening the quote reads the header again: 3 × 1250 = 3750.
        Assert.Equal("3750", ShownFields(OpenRecord("quote", "7501"))("quotehdr_value"))
    End Sub

    <Fact>
    Public Sub ContactRibbon_ChangeParent_MovesTheContactToTheDivisionPickedInTheSearch()
        For Each statement In {
            "insert into dba.company (compno, compname) values (9310, 'D93 Ashby Stairs Ltd'), (9311, 'D93 Brook Timber Ltd')",
            "insert into dba.division (divno, compno, divname, opcompany) values (9310, 9310, 'D93 Ashby Wakefield', 'UK')",
            "insert into dba.division (divno, compno, divname, opcompany) values (9311, 9311, 'D93 Brook Selby', 'UK')",
            "insert into dba.contact (contno, divno, forename, surname) values (9310, 9310, 'Ruth', 'D93Parent')"}
            Execute(statement & " on conflict do nothing")
        Next
        ' An earlier run may have moved the contact to 9311, so it is put back under 9310.
        Execute("update dba.contact set divno = 9310 where contno = 9310")
        Try
            ChangeParentOfContact9310()
        Finally
            ' The contact is deleted before the divisions, and the divisions before the companies.
            Execute("delete from dba.contact where contno = 9310")
            Execute("delete from dba.division where divno in (9310, 9311)")
            Execute("delete from dba.company where compno in (9310, 9311)")
        End Try
    End Sub

    Private Sub ChangeParentOfContact9310()
        Dim sheet = OpenRecord("contact", "9310")
        ' The user picks the Contact tab and begins to edit a field: the shell enables that tab's buttons.
        Dim button = Ui(Function() _host.Ribbon.CommandTabs.Cast(Of RibbonTab)().SelectMany(Function(t) t.Items.OfType(Of RadRibbonBarGroup)()).SelectMany(Function(g) g.Items.OfType(Of RadButtonElement)()).Single(Function(b) b.Name = "CONTACTCHANGEPARENT"))
        ' The button stays disabled until the Contact tab is selected and editing has begun.
        Assert.False(Ui(Function() button.Enabled))
        Dim grid = Ui(Function() FindControls(Of DataGridView)(sheet).First())
        Ui(Sub()
               CType(_host.Ribbon.CommandTabs.Cast(Of RibbonTab)().Single(Function(t) t.Text = "Contact"), RibbonTab).IsSelected = True
               grid.CurrentCell = grid.Rows(0).Cells("contact_jobtitle")
               grid.BeginEdit(True)
               grid.EditingControl.Text = "Buyer"
               grid.CancelEdit()
           End Sub)
        ' WaitFor waits for a value that is not Nothing, so the enabled state is mapped to "" and
        ' the disabled state to Nothing, for up to 20 seconds.
        Assert.NotNull(WaitFor(Function() If(Ui(Function() button.Enabled), "", Nothing), 20))
        Dim click = Tasks.Task.Run(Function() ClickRibbonButton("CONTACTCHANGEPARENT"))
        ' A contact's only parent type is the division: its search opens at once.
        Dim search = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of WeldaVan.UI.CRM.Search.SearchForm)().FirstOrDefault(Function(f) f.Visible), 30)
        Assert.NotNull(search)
        Dim control = Ui(Function() search.GetSearchControl())
        WaitForSearch(control)
        Ui(Sub()
               ' The division name is unique to this test's seed, so the selected row after the
               ' search is division 9311.
               control.Controls.Find("txtSearch", True).Single().Text = "D93 Brook Selby"
               control.PerformSearch()
           End Sub)
        WaitForSearch(control)
        Settle()
        Ui(Sub() search.ButtonOK.PerformClick())
        Assert.True(click.Wait(TimeSpan.FromSeconds(30)))
        ' After OK, the contact's divno is read straight from the database.
        Assert.Equal(9311, CInt(Scalar("select divno from dba.contact where contno = 9310")))
    End Sub

    <Fact>
    Public Sub DetailTabItems_AreTheUsersTabsOfTheWindow()
        ' Two tabs are added for quote_xtra, one live and one with obsolete = 1.
        Execute("insert into dba.system_usertabs (windowname, tabname, tabposition, reportid, obsolete, dictionary) values ('quote_xtra', 'Detail2 Lines', 1, 'd_list_quotelne', 0, 'default') on conflict do nothing")
        Execute("insert into dba.system_usertabs (windowname, tabname, tabposition, reportid, obsolete, dictionary) values ('quote_xtra', 'Detail2 Old', 2, 'd_list_quotelne', 1, 'default') on conflict do nothing")
        Execute("insert into dba.quotehdr (quoteno, opco_code, customerorderref) values (7502, 'UK', 'D2-7502') on conflict do nothing")
        Dim sheet = OpenRecord("quote", "7502")
        Dim tabs = Ui(Function() sheet.Detail.GetTabItems().Select(Function(t) t.TabName & "=" & t.ReportName).ToList())
        Assert.Contains("Detail2 Lines=d_list_quotelne", tabs)
        ' The obsolete tab must not appear among the window's tab items.
        Assert.DoesNotContain("Detail2 Old=d_list_quotelne", tabs)
    End Sub

    <Fact>
    Public Sub QuoteProductSearch_ASelectedProductShowsItsTabs_StockCatalogueAndPricing()
        For Each statement In {
            "insert into dba.quotehdr (quoteno, opco_code, customerorderref) values (7503, 'H', 'D2-7503')",
            "insert into dba.proditem (opco_code, prodref, proddesc, prodsell, selldecimals, manufacturer) values ('H', 'D2STAIR', 'Detail2 stair string', 4000, 2, 'Hollis Mouldings')",
            "insert into dba.warehouse (opco, warehousecode, warehousename) values ('H', 'D2MAIN', 'Detail2 store')",
            "insert into dba.stockbywarehouse (opco, stockref, warehousecode, physicalstock, availablestock) values ('H', 'D2STAIR', 'D2MAIN', 7, 5)"}
            Execute(statement & " on conflict do nothing")
        Next
        ' The next id is max + 1, or 1 when the table is empty, so the custom search cannot take
        ' an existing id.
        Dim searchId = CInt(Scalar("select coalesce(max(searchid), 0) + 1 from dba.system_customsearch"))
        Execute("insert into dba.system_customsearch (searchid, objecttype, displayname, reportid, argumentsform, querymode, sequence) values (?, 'proditem', 'Detail2 products', 'd_list_proditem_forquote', '', '0', 1)", searchId)
        ' The cache is reloaded so the new custom search is in the list of searches when the
        ' dialog opens.
        App.SharedInstance.GetCacheManager().ReloadCache()
        Dim dialog As WeldaVan.UI.CRM.Search.ReportDialog = Nothing
        Try
            ' The quote's product search, as its order entry opens it.
            _host.BeginInvoke(New Action(Sub()
                                             Dim search = New WeldaVan.CrmCore.Search.ComSearchFactory().GetSearchDialog("proditem")
                                             Dim service As New WeldaVan.CrmCore.Search.MultiLineOrderEntrySearchService()
                                             service.SetQuoteNo(7503)
                                             search.SetService(service)
                                             search.ShowDialog()
                                         End Sub))
            dialog = WaitFor(Function() System.Windows.Forms.Application.OpenForms.OfType(Of WeldaVan.UI.CRM.Search.ReportDialog)().FirstOrDefault(Function(f) f.Visible), 30)
            Assert.NotNull(dialog)
            Dim control = Ui(Function() dialog.GetSearchControl())
            Ui(Sub()
                   Dim searches = CType(control.Controls.Find("cmbSearches", True).Single(), ComboBox)
                   ' The new search is chosen by its display name, which is unique to this test.
                   searches.SelectedIndex = searches.Items.Cast(Of Object)().ToList().FindIndex(Function(i) i.ToString() = "Detail2 products")
               End Sub)
            WaitForSearch(control)
            Ui(Sub()
                   control.Controls.Find("txtSearch", True).Single().Text = "D2STAIR"
                   control.PerformSearch()
               End Sub)
            WaitForSearch(control)
            Settle()
            ' The product's tabs, each showing its report for the selected product.
            Dim tabs = Ui(Function() FindControls(Of WeldaVan.UI.CRM.Detail.DetailTabControl)(dialog).Single())
            ' Selecting a tab and calling DoEvents lets the page show its report. Row numbers
            ' start at 1, and an empty report gives "(none)".
            Dim shown = Function(name As String, column As String) As String
                            Return Ui(Function()
                                          Dim page = tabs.TabPages.Cast(Of TabPage)().Single(Function(t) t.Text = name)
                                          tabs.SelectedTab = page
                                          System.Windows.Forms.Application.DoEvents()
                                          Dim viewer = FindControls(Of WeldaVan.UI.DataWindow.ReportViewer)(page).First()
                                          Return If(viewer.RowCount < 1, "(none)", CStr(viewer.GetItem(1, column)))
                                      End Function)
                        End Function
            ' This is available stock (5), not physical stock (7), for D2STAIR in warehouse
            ' D2MAIN.
            Assert.Equal("5", shown("Available Stock", "stockbywarehouse_availablestock"))
            ' No quote lines or sales name D2STAIR, so both reports are empty.
            Assert.Equal("(none)", shown("Quote History", "quotehdr_quoteno"))
            Assert.Equal("(none)", shown("Sales", "salestrans_invoiceno"))
            Assert.Equal("Detail2 store", shown("Stock Levels", "warehouse_warehousename"))
            Assert.Equal("Hollis Mouldings", shown("Product Catalog", "proditem_manufacturer"))
            Assert.Equal("Detail2 stair string", shown("Special Pricing", "proditem_proddesc"))
        Finally
            ' Only the custom search row is removed. The other seed rows stay, and the next run
            ' skips them through "on conflict do nothing".
            If dialog IsNot Nothing Then Ui(Sub() If Not dialog.IsDisposed AndAlso dialog.Visible Then dialog.Close())
            Execute("delete from dba.system_customsearch where searchid = ?", searchId)
        End Try
    End Sub
End Class
