' Runs the XML API's detail and list objects against rows the tests insert themselves, using ids
' from 8300 and codes starting with T29. Run executes a list of SQL statements, each given as text
' followed by its parameters. Each test deletes its rows before it starts, in case an earlier run
' left them, and again in Finally. The tests cover loading and listing on the division, contact
' and contract tables. They also cover the refusal to reactivate a contract schedule while another
' schedule at the same address is active. The last test prices quote lines on a division whose
' ledger has a discount matrix with quantity breaks.
Imports WeldaVan.Database
Imports Xunit

''' <summary>
''' The XML API's division, contact and contract objects whose definitions 026 loads by name (d_detail_divisionbudget,
''' d_list_divcostcentre, d_list_contractschedule_overlinked, d_detail_discmatrix_offline ...), on rows of the tests' own
''' (ids 8300-8399, codes T29...).
''' </summary>
Public Class XmlApiDivisionTests
    ''' <summary>An integration schedule run as 027's ScheduleRun makes it (no 006 class reaches it).</summary>
    Private Class ScheduleRun
        Inherits DetailObject
        ''' <summary>
        ''' Needs the App so the base class can reach the object factory for the late-bound runtime
        ''' object.
        ''' </summary>
        Public Sub New(appObject As App)
            MyBase.New(appObject)
        End Sub
        Public Overloads Function Load(id As Integer) As Integer
            ' Forwards to the internal object's load, which returns 1 when the row is found.
            Return GetInternalObject().load(id)
        End Function
        Public Overrides Function Load(arguments As Object()) As Integer
            ' LoadFromArray unpacks the argument array into the typed Load(Integer) overload.
            Return LoadFromArray(Of Integer)(arguments, AddressOf Load)
        End Function
        Protected Overrides Function GetNewInternalObject() As Object
            ' Called by the base class to create the internal object; the member is resolved
            ' late-bound on the object factory.
            Return GetObjectFactory().getintegrationschedulerun
        End Function
    End Class

    ''' <summary>
    ''' The first element of each statement is the SQL text; the rest are passed as its parameters,
    ''' in order.
    ''' </summary>
    Private Shared Sub Run(manager As ConnectionManager, statements As Object()())
        For Each statement In statements
            manager.ExecuteNonQuery(CStr(statement(0)), statement.Skip(1).ToArray())
        Next
    End Sub

    <Fact>
    Public Sub DivisionAndContactObjects_LoadAndListTheirRows()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        ' The same list runs before the inserts and in Finally, so leftovers from a failed run
        ' cannot break the inserts.
        Dim removal = {New Object() {"delete from dba.divisionbudget where budgetid = ?", 8301}, New Object() {"delete from dba.divcostcentre where divno = ?", 8301},
                       New Object() {"delete from dba.contactauthorisation where limitid = ?", 8301}, New Object() {"delete from dba.contactspendlimit where limitid = ?", 8301},
                       New Object() {"delete from dba.divproditemgrouping where divno = ?", 8301}, New Object() {"delete from dba.inventory where inventoryid = ?", 8301},
                       New Object() {"delete from dba.contractschedule where scheduleid = ?", 8301}, New Object() {"delete from dba.int_schedulerun where runid = ?", 8301}}
        Run(manager, removal)
        Try
            ' Contact numbers 8302 and 8303 and schedule id 8309 differ from the key 8301, so each
            ' GetItem check proves that the right column was read.
            Run(manager, {New Object() {"insert into dba.divisionbudget (budgetid, divno) values (?, ?)", 8301, 8301},
                          New Object() {"insert into dba.divcostcentre (divno, costcentrecode) values (?, ?)", 8301, "T29CC"},
                          New Object() {"insert into dba.contactauthorisation (limitid, contno) values (?, ?)", 8301, 8302},
                          New Object() {"insert into dba.contactspendlimit (limitid, contno) values (?, ?)", 8301, 8303},
                          New Object() {"insert into dba.divproditemgrouping (divno, groupcode, opco_code, prodref) values (?, ?, ?, ?)", 8301, "T29GRP", "UK", "T29PROD"},
                          New Object() {"insert into dba.inventory (inventoryid, divno, description) values (?, ?, ?)", 8301, 8301, "T29 boiler"},
                          New Object() {"insert into dba.contractschedule (scheduleid, mainaddressid, description) values (?, ?, ?)", 8301, 8301, "T29 visits"},
                          New Object() {"insert into dba.int_schedulerun (runid, scheduleid, status) values (?, ?, ?)", 8301, 8309, "A"}})
            Using budget As New XmlApi.DivisionBudget(app)
                Assert.Equal(1, budget.Load(8301))
                ' GetItem returns the value as text, so the expected value is "8301" rather than a
                ' number.
                Assert.Equal("8301", budget.GetItem(1, "divisionbudget_divno"))
            End Using
            Using centre As New XmlApi.DivisionCostCentre(app)
                ' The cost centre's key is made of the division number and the code together.
                Assert.Equal(1, centre.Load(8301, "T29CC"))
            End Using
            Using authorisation As New XmlApi.ContactAuthorisation(app)
                Assert.Equal(1, authorisation.Load(8301))
                Assert.Equal("8302", authorisation.GetItem(1, "contactauthorisation_contno"))
            End Using
            Using limit As New XmlApi.ContactSpendLimit(app)
                Assert.Equal(1, limit.Load(8301))
                Assert.Equal("8303", limit.GetItem(1, "contactspendlimit_contno"))
            End Using
            Using grouping As New XmlApi.DivisionProductGrouping(app)
                ' The grouping's key is made of four parts: division, group, company and product.
                Assert.Equal(1, grouping.Load(8301, "T29GRP", "UK", "T29PROD"))
            End Using
            Using run As New ScheduleRun(app)
                Assert.Equal(1, run.Load(8301))
                ' The schedule id comes from the row's own column, not from the run id used to
                ' load it.
                Assert.Equal("8309", run.GetItem(1, "int_schedulerun_scheduleid"))
            End Using
            ' Each entry holds a list object, the key column to filter on, the value expected in
            ' the single row, and the column to read it from.
            Dim lists As New List(Of Tuple(Of ListObject, String, String, String)) From {
                Tuple.Create(Of ListObject, String, String, String)(New XmlApi.DivisionBudgetList(app), "divisionbudget.budgetid", "8301", "divisionbudget_divno"),
                Tuple.Create(Of ListObject, String, String, String)(New XmlApi.DivisionCostCentreList(app), "divcostcentre.divno", "T29CC", "divcostcentre_costcentrecode"),
                Tuple.Create(Of ListObject, String, String, String)(New XmlApi.ContactAuthorisationList(app), "contactauthorisation.limitid", "8302", "contactauthorisation_contno"),
                Tuple.Create(Of ListObject, String, String, String)(New XmlApi.ContactSpendLimitList(app), "contactspendlimit.limitid", "8303", "contactspendlimit_contno"),
                Tuple.Create(Of ListObject, String, String, String)(New XmlApi.DivisionProductGroupingList(app), "divproditemgrouping.divno", "T29PROD", "divproditemgrouping_prodref"),
                Tuple.Create(Of ListObject, String, String, String)(New XmlApi.InventoryList(app), "inventory.inventoryid", "T29 boiler", "inventory_description"),
                Tuple.Create(Of ListObject, String, String, String)(New XmlApi.ContractScheduleList(app), "contractschedule.scheduleid", "T29 visits", "contractschedule_description")}
            For Each entry In lists
                ' Using disposes each list after its check, even when an assertion fails.
                Using list = entry.Item1
                    list.AddSelectCriteria(entry.Item2, "8301", CriteriaMatchType.Exact)
                    ' The message names the list class, so a failure shows which definition
                    ' returned no row.
                    Assert.True(list.Retrieve() = 1, entry.Item1.GetType().Name & " retrieved no row")
                    Assert.Equal(entry.Item3, list.GetItem(1, entry.Item4))
                End Using
            Next
        Finally
            Run(manager, removal)
        End Try
    End Sub

    <Fact>
    Public Sub ContractSchedule_ReactivatedWhileAnotherScheduleOfItsAddressIsActive_IsRefused()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        Dim removal = {New Object() {"delete from dba.contractschedule where scheduleid in (?, ?)", 8310, 8311},
                       New Object() {"delete from dba.contractschedulestatus where statuscode in (?, ?)", "T29ACTIVE", "T29ENDED"}}
        Run(manager, removal)
        Try
            ' One status has flag "A" and the other "I", so the code can tell an active schedule
            ' from an ended one.
            Run(manager, {New Object() {"insert into dba.contractschedulestatus (statuscode, description, statusflag) values (?, ?, ?), (?, ?, ?)", "T29ACTIVE", "Active", "A", "T29ENDED", "Ended", "I"},
                          New Object() {"insert into dba.contractschedule (scheduleid, mainaddressid, statuscode) values (?, ?, ?), (?, ?, ?)", 8310, 8310, "T29ENDED", 8311, 8310, "T29ACTIVE"}})
            Using schedule As New XmlApi.ContractSchedule(app)
                Assert.Equal(1, schedule.Load(8310))
                ' Reactivating 8310 while 8311 is active at the same address is refused with -100.
                Assert.Equal(-100, schedule.ChangeStatus("T29ACTIVE"))
                ' The stored status is still "T29ENDED", so a refusal writes nothing.
                Assert.Equal("T29ENDED", manager.ExecuteScalar("select statuscode from dba.contractschedule where scheduleid = ?", 8310))
            End Using
        Finally
            Run(manager, removal)
        End Try
    End Sub

    <Fact>
    Public Sub QuoteLine_TakesTheQuantityBreakDiscountOfItsLedgersMatrix()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        ' Set only after each save succeeds; Finally deletes by these numbers.
        Dim divno As Integer, quoteno As Integer
        Run(manager, {New Object() {"insert into dba.sledger (opco, sledgerid, name) values ('UK', ?, ?)", "T29LEDGER", "T29 customer"},
                      New Object() {"insert into dba.proditem (opco_code, prodref, proddesc, prodsell, selldecimals, vatcode, qtydecimal, discmat) values ('UK', ?, ?, 1000, 2, 'S', 0, ?)", "T29PROD", "T29 widget", "T29MAT"},
                      New Object() {"insert into dba.discmatrix (opco, discountgroup, discountmatrix, discounttype, discount, quantity1, qtydiscount1, quantity2, qtydiscount2) values ('UK', ?, ?, 'S', 5, 10, 12.5, 50, 20)", "T29LEDGER", "T29MAT"}})
        Try
            Using division As New XmlApi.Division(app)
                Assert.Equal(1, division.NewRecord())
                division.SetItem(1, "division_divname", "T29 customer")
                division.SetItem(1, "division_opcompany", "UK")
                division.SetItem(1, "division_oprano", "T29LEDGER")
                ' Save(True) returns 1, and the division number is only known after the save.
                Assert.Equal(1, division.Save(True))
                divno = CInt(division.GetItem(1, "division_divno"))
            End Using
            Using quote As New XmlApi.Quote(app)
                Assert.Equal(1, quote.NewRecord())
                quote.SetItem(1, "quotehdr_divno", CStr(divno))
                ' CalculateDefaults fills the header from the division chosen above, so
                ' quotehdr_divno must be set first.
                Assert.Equal(1, quote.CalculateDefaults(1))
                quote.SetItem(1, "quotehdr_compoundoveralldiscount", "0")
                quote.SetItem(1, "quotehdr_overalldiscountpercent", "0")
                Assert.Equal(1, quote.Save(True))
                quoteno = CInt(quote.GetItem(1, "quotehdr_quoteno"))
            End Using
            ' 20 reaches the break at 10 (12.5%), not the one at 50; 5 reaches none (the matrix's flat 5%).
            For Each quantity In {New String() {"20", "1250"}, New String() {"5", "500"}}
                Using line As New XmlApi.QuoteLine(app)
                    Assert.Equal(1, line.NewRecord())
                    line.SetItem(1, "quotelne_quoteno", CStr(quoteno))
                    line.SetItem(1, "quotelne_cn_ref", "T29PROD")
                    line.SetItem(1, "quotelne_qty", quantity(0))
                    ' Defaults are calculated before the discount, after the quote number, product
                    ' and quantity are set on the line.
                    Assert.Equal(1, line.CalculateDefaults(1))
                    Assert.Equal(1, line.CalculateDiscount(1))
                    Assert.Equal(CDbl(quantity(1)), line.GetItemNumber(1, "quotelne_discount"))
                End Using
            Next
        Finally
            ' Rows that depend on others go first: extra rows before their header, quote before
            ' division, and the matrix before its product and ledger.
            Run(manager, {New Object() {"delete from dba.quote_xtra where quoteno = ?", quoteno}, New Object() {"delete from dba.quotehdr where quoteno = ?", quoteno},
                          New Object() {"delete from dba.division_xtra where divno = ?", divno}, New Object() {"delete from dba.division where divno = ?", divno},
                          New Object() {"delete from dba.discmatrix where discountgroup = ?", "T29LEDGER"}, New Object() {"delete from dba.proditem where prodref = ?", "T29PROD"},
                          New Object() {"delete from dba.sledger where sledgerid = ?", "T29LEDGER"}})
        End Try
    End Sub
End Class
