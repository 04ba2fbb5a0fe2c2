' Checks that eleven XML API list objects and the user detail object retrieve rows the test seeds
' itself. Each list is narrowed by an exact criterion on its key column to one seeded row,
' retrieved, and the matching item of its first row is compared with the criterion value; the user
' detail then loads by user code. Finally deletes every seeded row whether or not an assertion
' failed.
Imports WeldaVan.Database
Imports Xunit

''' <summary>
''' The XML API's list objects whose definitions 026 loads by name (d_list_user, d_list_notepad, d_list_quote ...)
''' retrieve rows through 006, each limited to a row of the tests' own (ids 8100-8999).
''' </summary>
Public Class XmlApiObjectTests
    <Fact>
    Public Sub ListObjects_RetrieveTheirRowsThroughTheirDefinitions()
        Dim app As App = XmlApiSession.Initialised()
        Dim manager As ConnectionManager = app.GetConnectionFactory().GetConnectionManager()
        ' The statements carry no conflict clause; the loop below appends on conflict do nothing
        ' to each, so rows left by an aborted run don't stop the seeding.
        Dim rows = {"insert into dba.""user"" (usercode, username) values ('t27user', 'Shell User')",
                    "insert into dba.notepad (noteid, objecttype, objectid, notetext) values (8101, 'contact', '8101', 'shell note')",
                    "insert into dba.pactnlog (pactionno, probno, tostatus) values (8101, 8101, 'OPEN')",
                    "insert into dba.lactnlog (lactionno, leadno, tostatus) values (8101, 8101, 'OPEN')",
                    "insert into dba.quotehdr (quoteno, opco_code, customerorderref) values (8101, 'UK', 'T27ORDER')",
                    "insert into dba.sledger (opco, sledgerid, name) values ('UK', 'T27SL', 'Shell Ledger')",
                    "insert into dba.pledger (opco, pledgerid, name) values ('UK', 'T27PL', 'Shell Supplier')",
                    "insert into dba.prodcatg (opco_code, prodcateg, categdesc, obsolete) values ('UK', 'T27CAT', 'Shell Category', 0)",
                    "insert into dba.proditem (opco_code, prodref, proddesc, obsolete) values ('UK', 'T27PROD', 'Shell Product', 0)",
                    "insert into dba.stockbywarehouse (opco, stockref, warehousecode, physicalstock) values ('UK', 'T27PROD', 'T27WH', 5)",
                    "insert into dba.deliverylocations (locationid, divno, locationname) values (8101, 8101, 'Shell Yard')"}
        Try
            For Each statement In rows
                manager.ExecuteNonQuery(statement & " on conflict do nothing")
            Next
            ' Each tuple holds the list object, the table-qualified key column to filter on and
            ' the value expected back; user is quoted because it is a reserved word in SQL.
            Dim lists As New List(Of Tuple(Of ListObject, String, String)) From {
                Tuple.Create(Of ListObject, String, String)(New XmlApi.UserList(app), """user"".usercode", "t27user"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.NotepadList(app), "notepad.noteid", "8101"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.ProblemActionLogList(app), "pactnlog.pactionno", "8101"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.LeadActionLogList(app), "lactnlog.lactionno", "8101"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.QuoteList(app), "quotehdr.quoteno", "8101"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.SalesLedgerList(app), "sledger.sledgerid", "T27SL"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.PurchaseLedgerList(app), "pledger.pledgerid", "T27PL"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.ProductCatgList(app), "prodcatg.prodcateg", "T27CAT"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.ProductItemList(app), "proditem.prodref", "T27PROD"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.StockByWarehouseList(app), "stockbywarehouse.stockref", "T27PROD"),
                Tuple.Create(Of ListObject, String, String)(New XmlApi.DeliveryLocationList(app), "deliverylocations.locationid", "8101")}
            For Each entry In lists
                Using list = entry.Item1
                    ' An exact match on the key column should leave exactly the one seeded row,
                    ' whatever else the table holds.
                    list.AddSelectCriteria(entry.Item2, entry.Item3, CriteriaMatchType.Exact)
                    Assert.True(list.Retrieve() = 1, entry.Item1.GetType().Name & " retrieved no row")
                    ' The item name comes from the criteria column by dropping the quotes and
                    ' turning the dot into an underscore: "user".usercode gives user_usercode, and
                    ' notepad.noteid gives notepad_noteid. Values compare as strings, so numeric
                    ' keys are expected as "8101".
                    Assert.Equal(entry.Item3, list.GetItem(1, entry.Item2.Replace("""", "").Replace(".", "_")))
                End Using
            Next
            ' The user's detail object (d_detail_user).
            Using user As New XmlApi.User(app)
                ' Load by user code is expected to return 1, and its item names follow the same
                ' table_column form.
                Assert.Equal(1, user.Load("t27user"))
                Assert.Equal("Shell User", user.GetItem(1, "user_username"))
            End Using
        Finally
            ' Each delete names only a seeded key, so other rows of these tables stay; the stock
            ' by warehouse row goes before the product item whose code it shares.
            For Each statement In {"delete from dba.""user"" where usercode = 't27user'", "delete from dba.notepad where noteid = 8101",
                             "delete from dba.pactnlog where pactionno = 8101", "delete from dba.lactnlog where lactionno = 8101",
                             "delete from dba.quotehdr where quoteno = 8101", "delete from dba.sledger where sledgerid = 'T27SL'",
                             "delete from dba.pledger where pledgerid = 'T27PL'", "delete from dba.prodcatg where prodcateg = 'T27CAT'",
                             "delete from dba.stockbywarehouse where stockref = 'T27PROD'", "delete from dba.proditem where prodref = 'T27PROD'",
                             "delete from dba.deliverylocations where locationid = 8101"}
                manager.ExecuteNonQuery(statement)
            Next
        End Try
    End Sub
End Class
