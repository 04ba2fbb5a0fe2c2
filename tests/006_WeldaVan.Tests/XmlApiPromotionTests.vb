' Exercises quote promotions, the required-field admin and per-user system options through the XML
' API. The promotion test seeds a ledger, two products and four promotions, makes a division and a
' contact, builds two quotes through NewQuote, runs CalculatePromotions twice on each and checks
' the header value and the saved promotion lines. The admin test saves a required field and reads
' it back with a fresh object. The options test checks that saves after SetUser land in that
' user's settings and leave the general option as it was. Run feeds the parameterised SQL for
' seeding and cleanup.
Imports WeldaVan.Database
Imports Xunit

''' <summary>
''' The XML API's quote promotions (d_list_quotehdr_promos, _promosoverall), the customiser admin
''' (d_admin_required_fields) and a user's own system options (SetUser) through 006, on rows of the tests' own
''' (codes T111..., number 8401). They run alone: 026's calls from the other classes' threads would share its session.
''' </summary>
<Collection("Runs alone")>
Public Class XmlApiPromotionTests
    ''' <summary>
    ''' Each inner array holds the SQL in element 0 and its parameters after it, bound in order to
    ''' the ? placeholders, as in {"delete from dba.contact where contno = ?", 8401}.
    ''' </summary>
    Private Shared Sub Run(manager As ConnectionManager, statements As Object()())
        For Each statement In statements
            manager.ExecuteNonQuery(CStr(statement(0)), statement.Skip(1).ToArray())
        Next
    End Sub

    ''' <summary>
    ''' Builds a saved quote for the division, with contact 8401 and one line of T111X in the given
    ''' quantity, and returns its quote number; the contact row must exist before this is called.
    ''' </summary>
    Private Shared Function NewQuote(app As App, divno As Integer, quantity As String) As Integer
        Dim quoteno As Integer
        Using quote As New XmlApi.Quote(app)
            Assert.Equal(1, quote.NewRecord())
            quote.SetItem(1, "quotehdr_divno", CStr(divno))
            ' The contact and the zero overall discounts are set after CalculateDefaults, so
            ' defaulting cannot replace them before the save.
            Assert.Equal(1, quote.CalculateDefaults(1))
            quote.SetItem(1, "quotehdr_contno", "8401")
            quote.SetItem(1, "quotehdr_compoundoveralldiscount", "0")
            quote.SetItem(1, "quotehdr_overalldiscountpercent", "0")
            Assert.Equal(1, quote.Save(True))
            ' The number is read after Save because the line below must point at the saved header.
            quoteno = CInt(quote.GetItem(1, "quotehdr_quoteno"))
        End Using
        Using line As New XmlApi.QuoteLine(app)
            Assert.Equal(1, line.NewRecord())
            line.SetItem(1, "quotelne_quoteno", CStr(quoteno))
            line.SetItem(1, "quotelne_cn_ref", "T111X")
            line.SetItem(1, "quotelne_qty", quantity)
            ' Defaults run after the product and quantity are set; the totals the test expects
            ' rest on T111X's price of 2500 with two decimals, that is 25.00.
            Assert.Equal(1, line.CalculateDefaults(1))
            Assert.Equal(1, line.Save(True))
        End Using
        Return quoteno
    End Function

    <Fact>
    Public Sub Quote_CalculatePromotions_AddsTheLineAndOverallPromotionsItQualifiesFor()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        Dim divno As Integer
        Dim quotes As New List(Of Integer)
        ' The expected lines below hold only T111LINE (at least 3 of T111X, 10% off) and T111SPEND
        ' (from a value of 80, 5.00 off). They leave out T111PRIVATE, which is limited to customer
        ' type 2, and T111ENDED, whose end date was yesterday.
        Run(manager, {New Object() {"insert into dba.sledger (opco, sledgerid, name) values ('UK', ?, ?)", "T111LEDGER", "T111 customer"},
                      New Object() {"insert into dba.proditem (opco_code, prodref, proddesc, prodsell, selldecimals, vatcode, qtydecimal) values ('UK', ?, ?, 2500, 2, 'S', 0), ('UK', ?, ?, 0, 2, 'S', 0)", "T111X", "T111 widget", "T111PROMO", "T111 promotion"},
                      New Object() {"insert into dba.promotion (promotionid, opco_code, prodref, minqty, discpercentage, discountproditem) values (?, 'UK', ?, 3, 10, ?)", "T111LINE", "T111X", "T111PROMO"},
                      New Object() {"insert into dba.promotion (promotionid, opco_code, prodref, customertype, discountvalue, discountproditem) values (?, 'UK', ?, '2', 3, ?)", "T111PRIVATE", "T111X", "T111PROMO"},
                      New Object() {"insert into dba.promotion (promotionid, opco_code, minvalue, discountvalue, discountproditem, overwritedesc) values (?, 'UK', 80, 5, ?, ?)", "T111SPEND", "T111PROMO", "Spend over 80"},
                      New Object() {"insert into dba.promotion (promotionid, opco_code, enddate, discountvalue, discountproditem) values (?, 'UK', current_date - 1, 7, ?)", "T111ENDED", "T111PROMO"}})
        Try
            ' The division is made through the API on ledger T111LEDGER in opco UK, and its
            ' generated number ties the contact and the quotes to it.
            Using division As New XmlApi.Division(app)
                Assert.Equal(1, division.NewRecord())
                division.SetItem(1, "division_divname", "T111 customer")
                division.SetItem(1, "division_opcompany", "UK")
                division.SetItem(1, "division_oprano", "T111LEDGER")
                Assert.Equal(1, division.Save(True))
                divno = CInt(division.GetItem(1, "division_divno"))
            End Using
            ' Contact 8401 is inserted directly because NewQuote sets it on every quote header.
            manager.ExecuteNonQuery("insert into dba.contact (contno, divno, surname) values (8401, ?, 'T111')", divno)
            ' 4 at 25.00 reach the line promotion (10% of 100.00), and 90.00 the spend over 80 (5.00 off); 2 reach none.
            quotes.Add(NewQuote(app, divno, "4"))
            quotes.Add(NewQuote(app, divno, "2"))
            ' Each entry holds the quote number, the expected promotion lines and the expected
            ' header value in hundredths. 4 × 2500 = 10000, less 1000 and 500, gives 8500. 2 ×
            ' 2500 = 5000, with no promotion.
            For Each expected In {New Object() {quotes(0), "T111LINE:1:-1000 T111SPEND:1:-500 Spend over 80", 8500.0}, New Object() {quotes(1), "", 5000.0}}
                Using quote As New XmlApi.Quote(app)
                    Assert.Equal(1, quote.Load(CInt(expected(0))))
                    ' A second run applies them anew in place of the first run's lines.
                    Assert.Equal(1, quote.CalculatePromotions())
                    Assert.Equal(1, quote.CalculatePromotions())
                    ' Checked after the second run, so 8500 holds only if the first run's
                    ' promotion lines were not counted again.
                    Assert.Equal(CDbl(expected(2)), quote.GetItemNumber(1, "quotehdr_value"))
                End Using
                ' Lists each active promotion line as promotionid:qty:price, sorted by id and
                ' separated by spaces. The description is added only where it differs from the
                ' promotion product's own, so T111SPEND shows its overwrite text. Coalesce turns
                ' no lines into an empty string.
                Assert.Equal(CStr(expected(1)), CStr(manager.ExecuteScalar("select coalesce(string_agg(promotionid || ':' || qty::int || ':' || price || coalesce(' ' || nullif(""desc"", 'T111 promotion'), ''), ' ' order by promotionid), '') from dba.quotelne where quoteno = ? and statusflag = 'A' and promotionid is not null", expected(0))))
            Next
        Finally
            ' Lines and the quote's extra row are deleted before their header, and only for quotes
            ' NewQuote returned.
            For Each quoteno In quotes
                Run(manager, {New Object() {"delete from dba.quotelne where quoteno = ?", quoteno}, New Object() {"delete from dba.quote_xtra where quoteno = ?", quoteno},
                              New Object() {"delete from dba.quotehdr where quoteno = ?", quoteno}})
            Next
            ' Promotions and products go by their T111 prefix, which catches every seeded row of
            ' those tables.
            Run(manager, {New Object() {"delete from dba.contact where contno = ?", 8401}, New Object() {"delete from dba.division_xtra where divno = ?", divno},
                          New Object() {"delete from dba.division where divno = ?", divno}, New Object() {"delete from dba.promotion where promotionid like ?", "T111%"},
                          New Object() {"delete from dba.proditem where prodref like ?", "T111%"}, New Object() {"delete from dba.sledger where sledgerid = ?", "T111LEDGER"}})
        End Try
    End Sub

    <Fact>
    Public Sub CustomiserAdmin_NewRequiredFieldIsSavedAndRetrieved()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        ' Clears any leftover row of an aborted run first, so the saved field is the only one the
        ' later retrieve can find.
        manager.ExecuteNonQuery("delete from dba.system_requiredfields where tablename = ?", "t111table")
        Try
            Using admin As New XmlApi.CustomiserAdmin(app)
                Assert.Equal(1, admin.NewRecord())
                admin.SetItem(1, "tablename", "t111table")
                admin.SetItem(1, "columnname", "phone")
                Assert.Equal(1, admin.Save(True))
            End Using
            ' A new object retrieves from the database rather than from the first object's rows,
            ' filtering on the table-qualified column.
            Using admin As New XmlApi.CustomiserAdmin(app)
                admin.AddSelectCriteria("system_requiredfields.tablename", "t111table", CriteriaMatchType.Exact)
                Assert.Equal(1, admin.Retrieve())
                Assert.Equal("phone", admin.GetItem(1, "columnname"))
            End Using
        Finally
            manager.ExecuteNonQuery("delete from dba.system_requiredfields where tablename = ?", "t111table")
        End Try
    End Sub

    <Fact>
    Public Sub SystemOptionsAdmin_SetUser_WorksOnThatUsersOwnValues()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        ' The same removal runs before and after the test, covering every user code starting t111
        ' and the seeded option.
        Dim removal = {New Object() {"delete from dba.system_usersettings where usercode like ?", "t111%"}, New Object() {"delete from dba.options where ""option"" = ?", "t111 option"}}
        Run(manager, removal)
        Try
            ' The general option holds 'general', and only t111other has its own setting for it.
            Run(manager, {New Object() {"insert into dba.options (""option"", ""value"") values (?, ?)", "t111 option", "general"},
                          New Object() {"insert into dba.system_usersettings (publisher, usercode, sectionname, settingname, settingvalue) values ('%', ?, 'options', ?, ?)", "t111other", "t111 option", "other's"}})
            Using options As New XmlApi.SystemOptionsAdmin(app)
                options.SetUser("t111user")
                ' t111user has no setting of its own, so Retrieve finds 0 rows even though the
                ' general option row exists: after SetUser the object shows only that user's
                ' values.
                Assert.Equal(0, options.Retrieve())
                Assert.Equal(1, options.NewRecord())
                options.SetItem(1, "options_option", "t111 option")
                options.SetItem(1, "options_value", "mine")
                Assert.Equal(1, options.Save(True))
                ' Switching user on the same object retrieves t111other's one seeded row, which is
                ' then changed and saved.
                options.SetUser("t111other")
                Assert.Equal(1, options.Retrieve())
                options.SetItem(1, "options_value", "changed")
                Assert.Equal(1, options.Save(True))
            End Using
            ' Read straight from the database: t111user's saved value, then t111other's changed
            ' one, and finally the general option still 'general', showing that neither save wrote
            ' to dba.options.
            Assert.Equal("mine", CStr(manager.ExecuteScalar("select dba.system_getusersetting('any', ?, 'options', ?)", "t111user", "t111 option")))
            Assert.Equal("changed", CStr(manager.ExecuteScalar("select settingvalue from dba.system_usersettings where usercode = ?", "t111other")))
            Assert.Equal("general", CStr(manager.ExecuteScalar("select ""value"" from dba.options where ""option"" = ?", "t111 option")))
        Finally
            Run(manager, removal)
        End Try
    End Sub
End Class
