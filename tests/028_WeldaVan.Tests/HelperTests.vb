' Tests for the address, blob, SQL-execution, ledger-notes and credit-check helpers, run against a
' logged-in application and its database. Each test inserts rows keyed by a random per-instance
' id, calls a helper or a stored procedure, and compares the result with what it inserted. xUnit
' creates a fresh instance for each test, so every test gets its own id, its own constructor setup
' and its own Dispose. The constructor adds shared connection rows for operating company S28
' before any test body runs. Dispose deletes the id-keyed rows and then checks that no error
' dialog was raised.
Imports WeldaVan.CrmCore
Imports WeldaVan.CrmCore.AddressUtilities
Imports WeldaVan.CrmCore.Application

''' <summary>
''' The shell's helpers for the frame program, on the logged-in API and the CRM database: a contact's address (address
''' utilities), a document's stored file (BlobHelper) and the installation's SQL (SqlExecutionHandler).
''' </summary>
Public Class HelperTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.LoggedIn()
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
    ''' <summary>
    ''' The id falls between 100000000 and 899999999, because Next excludes its upper bound. Seeding
    ''' from a new GUID's hash keeps instances created in the same clock tick from drawing the same
    ''' id. The tests derive other keys from it: for id 123456789, "H" &amp; id Mod 100000 gives
    ''' "H56789" and "H" &amp; id Mod 1000000 gives "H456789".
    ''' </summary>
    Private ReadOnly _id As Integer = New Random(Guid.NewGuid().GetHashCode()).Next(100000000, 900000000)

    ''' <summary>
    ''' The same id goes into both the database-system row and the extension registration, which is
    ''' what ties the system to its extension.
    ''' </summary>
    Private Const OdbcExtensionId As String = "WELDAVAN.INTEGRATION.ODBCCOMPAT.INTEGRATIONEXTENSION"

    Public Sub New()
        TestApp.WatchDialogs()
        ' Operating company S28's accounts connection (the CRM module's connection: module '') and its system's
        ' extension, made before this process first reads the connection rows (006 keeps them once read).
        _manager.ExecuteNonQuery("insert into dba.system_dbsystem (systemcode, description, extensionid) values ('S28ODBC', 'ODBC accounts (shell tests)', ?) on conflict do nothing", OdbcExtensionId)
        ' These rows use fixed names rather than the id, so "on conflict do nothing" lets every
        ' instance run the same inserts. Dispose never deletes them, so they stay in place for
        ' later tests and runs.
        _manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters, dbsystem) values ('S28ACCOUNTS', 'DSN=WeldaVanCRM;UID=dba;PWD=sql', 'S28ODBC') on conflict do nothing")
        ' Together the rows form a chain: company S28's module connection names S28ACCOUNTS, which
        ' names system S28ODBC, which names the extension.
        _manager.ExecuteNonQuery("insert into dba.system_moduleconnections (module, opco, connection_name) values ('', 'S28', 'S28ACCOUNTS') on conflict do nothing")
    End Sub

    <Fact>
    Public Sub GetContactAddress_GivesTheContactsAddressNameAndDivision()
        ' Division, address and contact all use the same id as their key, and the contact row
        ' points at both the division and the address.
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany) values (?, 'Helper division', 'HQ')", _id)
        _manager.ExecuteNonQuery("insert into dba.address (addrno, address1, address2, postcode, country) values (?, '1 High Street', 'Leeds', 'LS1 1AA', 'United Kingdom')", _id)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, addrno, forename, surname) values (?, ?, ?, 'Ann', 'Helper')", _id, _id, _id)

        ' The expected ContactName shows the result joins forename and surname with one space.
        Dim address = New CrmAddressHelper().GetContactAddress(_id)

        Assert.Equal("Ann Helper", address.ContactName)
        Assert.Equal("1 High Street", address.AddressLine1)
        Assert.Equal("Leeds", address.AddressLine2)
        Assert.Equal("LS1 1AA", address.Postcode)
        Assert.Equal("Helper division", address.DivisionName)
        Assert.Equal("HQ", address.OperatingCompany)
    End Sub

    <Fact>
    Public Sub DivisionAndDeliveryLocationAddresses_ComeWithTheContactsNameAndDivision_AnUnknownLocationGivesAnEmptyAddress()
        ' No address2 or country is given. The division points at this address, while the contact
        ' has no address of its own.
        _manager.ExecuteNonQuery("insert into dba.address (addrno, address1, postcode) values (?, '3 Works Road', 'HD1 1AA')", _id)
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany, addrno) values (?, 'Helper works', 'UK', ?)", _id, _id)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, forename, surname) values (?, ?, 'Bo', 'Helper')", _id, _id)
        ' The location's opco 'XX' differs from the division's 'UK', so the assertion can show
        ' which company the helper reports.
        _manager.ExecuteNonQuery("insert into dba.deliverylocations (locationid, divno, locationname, locaddress1, postcode, opco) values (?, ?, 'Goods in', 'Dock 4', 'HD2 2BB', 'XX')", _id, _id)
        Dim helper As New CrmAddressHelper()

        ' Both arguments are the same id, so the test does not depend on which argument is the
        ' contact and which is the division.
        Dim division = helper.GetDivisionAddressByDivision(_id, _id)
        ' Joining the fields with "|" checks them all in one assertion, and a failure shows every
        ' field at once.
        Assert.Equal("3 Works Road|HD1 1AA|Helper works|UK|Bo Helper", String.Join("|", division.AddressLine1, division.Postcode, division.DivisionName, division.OperatingCompany, division.ContactName))
        ' The location's company gives way to the contact's division's.
        Dim location = helper.GetDeliveryLocationAddress(_id, _id)
        Assert.Equal("Goods in|Dock 4|HD2 2BB|Helper works|UK|Bo Helper", String.Join("|", location.LocationName, location.AddressLine1, location.Postcode, location.DivisionName, location.OperatingCompany, location.ContactName))
        ' No location exists with id + 1. The helper still returns an address object, just with
        ' its AddressLine1 empty (Nothing).
        Assert.Null(helper.GetDeliveryLocationAddress(_id + 1, _id).AddressLine1)
    End Sub

    <Fact>
    Public Sub DocumentBlob_StoredThroughTheHelper_IsReadBack()
        _manager.ExecuteNonQuery("insert into dba.document (documentno, description, statusflag) values (?, 'Helper document', 'A')", _id)
        Dim helper As New BlobHelper()
        Dim content = Text.Encoding.UTF8.GetBytes("the letter's text")

        ' The expected 1 is the helper's return value for a single stored blob.
        Assert.Equal(1, helper.SetDocumentBlob(_id, content))
        ' xUnit compares the two byte arrays element by element.
        Assert.Equal(content, helper.GetDocumentBlob(_id))
    End Sub

    <Fact>
    Public Sub MailmergeBlob_StoredThroughTheHelper_IsReadBackAndReplaced_AnUnknownMailMergeGivesNothing()
        _manager.ExecuteNonQuery("insert into dba.mailmerge (mailmergeid, description) values (?, 'Helper mail merge')", _id)
        Dim helper As New BlobHelper()

        Assert.Equal(1, helper.SetMailmergeBlob(_id, Text.Encoding.UTF8.GetBytes("Dear <<forename>>")))
        ' The second store replaces the first and again returns 1; the read-back on the next line
        ' gives only the second text.
        Assert.Equal(1, helper.SetMailmergeBlob(_id, Text.Encoding.UTF8.GetBytes("Dear <<title>> <<surname>>")))
        Assert.Equal("Dear <<title>> <<surname>>", Text.Encoding.UTF8.GetString(helper.GetMailmergeBlob(_id)))
        ' An unknown mail merge yields Nothing, not an empty array.
        Assert.Null(helper.GetMailmergeBlob(_id + 1))
    End Sub

    <Fact>
    Public Sub HomeCurrency_CreatedUpdatedAndCounted()
        ' The operating company code is "H" plus at most five digits, so it is never more than six
        ' characters long.
        Dim opco = "H" & (_id Mod 100000).ToString()
        Dim handler As New SqlExecutionHandler()

        Assert.Equal(1, handler.CreateHomeCurrency(opco, "Helper Ltd", "GBP", "Pound", "£#,##0.00"))
        ' The update takes the operating company as its last argument, whereas the create takes it
        ' first.
        Assert.Equal(1, handler.UpdateHomeCurrency("Helper plc", "EUR", "Euro", "€#,##0.00", opco))
        ' Neither call passes a consolidation rate, yet the row is expected to hold 1.
        Assert.Equal("Helper plc|EUR|1", CStr(_manager.ExecuteScalar("select opco_desc || '|' || currcode || '|' || cast(consolidationrate as integer) from dba.homecurrency where opco_code = ?", opco)))
        ' The installation's count of home currencies takes in the one just made.
        Dim count As Integer = -1
        ' The count comes back through the ByRef argument, while the return value of 1 is checked
        ' separately. Starting from -1 shows the count was actually written. Other companies' rows
        ' may exist, so only a lower bound is checked.
        Assert.Equal(1, handler.GetHomeCurrencyCount(count))
        Assert.True(count >= 1)
    End Sub

    <Fact>
    Public Sub SalesLedgerNotes_AreReadFromTheOperaLedgerThroughItsConnection()
        ' A named connection is looked up among the registered extensions (through the OData API) first.
        ODataApi.EnsureStarted()
        ' The Opera company's connection: its tables are the stand-in's schema opera.
        _manager.ExecuteNonQuery("insert into dba.system_dbconnections (connection_name, parameters) values ('S28OPERA', 'DSN=WeldaVanCRM;UID=dba;PWD=sql;ConnSettings={set search_path to opera,dba,public}') on conflict do nothing")
        Dim account = "H" & (_id Mod 1000000).ToString()
        ' The second account has the same "H" prefix plus an "N" suffix and a null memo.
        _manager.ExecuteNonQuery("insert into opera.sname (sn_account, sn_name, sn_memo) values (?, 'Helper Ltd', 'Pays on the 30th'), (?, 'No notes', null)", account, account & "N")

        Dim helper As New OperaHelper()
        Assert.Equal("Pays on the 30th", helper.GetSalesLedgerNotes("S28OPERA", account))
        ' A null memo comes back as an empty string, not Nothing.
        Assert.Equal("", helper.GetSalesLedgerNotes("S28OPERA", account & "N"))
    End Sub

    ''' <summary>
    ''' What the message box the code shows says (Mono's message box paints its text; the text it was given is in its
    ''' msgbox_text field); the box is closed as the user's OK.
    ''' </summary>
    Private Shared Function MessagesDuring(work As Action) As List(Of String)
        Dim told As New List(Of String)
        ' Registering the application title as an expected dialog for the length of the work keeps
        ' this box from counting as an error dialog. The Finally block removes it again so later
        ' dialogs are judged as before.
        TestApp.ExpectedDialogs.TryAdd(WeldaVan.UI.Config.ApplicationTitle, True)
        Dim watcher As New System.Windows.Forms.Timer() With {.Interval = 200}
        ' A Windows Forms timer ticks on the UI thread only while a message loop runs. A modal
        ' message box runs its own loop, so the box gets read and closed from inside that loop
        ' while work is still blocked in it.
        AddHandler watcher.Tick, Sub()
                                     ' A box is recognised as a visible open form whose type name
                                     ' contains "MessageBox".
                                     Dim box = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name.Contains("MessageBox"))
                                     If box Is Nothing Then Return
                                     told.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                                     ' Closing the box lets work carry on as if the user had
                                     ' pressed OK.
                                     box.Close()
                                 End Sub
        watcher.Start()
        Try
            work()
        Finally
            ' Disposing the timer in Finally stops it even when work throws.
            watcher.Dispose()
            Dim ignored As Boolean
            TestApp.ExpectedDialogs.TryRemove(WeldaVan.UI.Config.ApplicationTitle, ignored)
        End Try
        ' Messages are listed in the order the boxes appeared.
        Return told
    End Function

    <Fact>
    Public Sub CreditCheck_ThroughTheCompanysAccountsExtension_WarnsForAnAccountOnStop_RefusesAnUnknownAccountOrACompanyWithoutOne()
        ODataApi.EnsureStarted()
        ' The accounts extension (020's ODBC one) registered and placed where 006's loader finds it.
        _manager.ExecuteNonQuery("insert into dba.system_extensions (extensionid, applicationname, initialisationobject, obsolete) values (?, 'Integration:IntegrationExtension', 'WeldaVan.Integration.OdbcCompat.IntegrationExtension', 0) on conflict do nothing", OdbcExtensionId)
        Dim folder As String = WeldaVan.Extensibility.StandardRetrievalEngine.GetExtensionsFolderLocation()
        IO.Directory.CreateDirectory(folder)
        ' The extension's assembly is copied into the extensions folder, overwriting any earlier
        ' copy.
        IO.File.Copy(GetType(WeldaVan.Integration.OdbcCompat.IntegrationExtension).Assembly.Location, IO.Path.Combine(folder, "WeldaVan.Integration.OdbcCompat.dll"), True)
        ' The account is on stop, but its balance of 5000 is well within the 100000 limit, so the
        ' on-stop warning is the only message expected.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, onstop, closed, balance, creditlimit) values ('S28', ?, 'Helper Ltd', '1', '0', 5000, 100000)", "H" & (_id Mod 1000000).ToString())
        Dim helper As New QuoteHelper()
        Dim result As Boolean

        ' xUnit compares the array and the list as sequences. The check still passes (result True)
        ' after the warning.
        Assert.Equal({"This account is currently on stop"}, MessagesDuring(Sub() result = helper.PerformCreditCheckForQuoteCreation("S28", "H" & (_id Mod 1000000).ToString(), 1)))
        Assert.True(result)
        Assert.Equal({"The sales ledger NOSUCH in operating company S28 cannot be loaded."}, MessagesDuring(Sub() result = helper.PerformCreditCheckForQuoteCreation("S28", "NOSUCH", 1)))
        Assert.False(result)
        ' S28NONE has no module connection row, so no extension can be found for it.
        Assert.Equal({"Failed to load extension to perform credit checks."}, MessagesDuring(Sub() result = helper.PerformCreditCheckForQuoteCreation("S28NONE", "ACC1", 1)))
        Assert.False(result)
    End Sub

    <Fact>
    Public Sub QuoteAddLines_AGivenPriceAndDescriptionReplaceTheProducts_AnUnknownProductIsRefused()
        ' Multi-line order entry's call (MultiLineOrderEntrySearchService): each line takes its product's description and
        ' price unless the user gave one; the lines follow the quote's last one.
        Dim product = "Q" & _id
        _manager.ExecuteNonQuery("insert into dba.quotehdr (quoteno, opco_code) values (?, 'UK')", _id)
        ' The sell price is held as 1250 with 2 decimals.
        _manager.ExecuteNonQuery("insert into dba.proditem (opco_code, prodref, proddesc, prodsell, selldecimals, prodcost, costdecimals) values ('UK', ?, 'Helper widget', 1250, 2, 500, 2)", product)
        Dim sql = "CALL dba.api_business_quotehdr_addlines(?, ?)"
        ' The first line has no price or description, so it takes the product's values. The second
        ' line gives 9.5, which is stored as 950. "&amp;" is how XML encodes "&".
        Dim lines = "<addlines><line><prodref>" & product & "</prodref><qty>3</qty></line><line><prodref>" & product & "</prodref><price>9.5</price><desc>Fitted &amp; tested</desc><qty>2</qty></line></addlines>"
        ' The call returns the number of lines it added.
        Assert.Equal(2, CInt(_manager.ExecuteScalar(sql, _id, lines)))
        Dim quote = "select string_agg(cast(lineno as integer) || ':' || ""desc"" || ':' || price, '|' order by lineno) from dba.quotelne where quoteno = ?"
        Assert.Equal("1:Helper widget:1250|2:Fitted & tested:950", CStr(_manager.ExecuteScalar(quote, _id)))
        Assert.ThrowsAny(Of Exception)(Function() _manager.ExecuteScalar(sql, _id, "<addlines><line><prodref>NOSUCH</prodref><qty>1</qty></line></addlines>"))
        ' After the failed call the lines are unchanged, so a refused batch adds nothing.
        Assert.Equal("1:Helper widget:1250|2:Fitted & tested:950", CStr(_manager.ExecuteScalar(quote, _id)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Child rows are deleted before their parents: quote lines before the header, the contact
        ' before its address and division, and blobs before their mail merge or document.
        _manager.ExecuteNonQuery("delete from dba.deliverylocations where locationid = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.quotelne where quoteno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.quotehdr where quoteno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.proditem where prodref = ?", "Q" & _id)
        _manager.ExecuteNonQuery("delete from dba.contact where contno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.address where addrno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.division where divno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.mailmergeblob where mailmergeid = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.mailmerge where mailmergeid = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.documentblob where documentno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.document where documentno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.homecurrency where opco_code = ?", "H" & (_id Mod 100000).ToString())
        ' The LIKE prefix removes both the account and its "N" companion.
        _manager.ExecuteNonQuery("delete from opera.sname where sn_account like ?", "H" & (_id Mod 1000000).ToString() & "%")
        ' This removes every sales ledger row for S28, not just the ones keyed by this id.
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = 'S28'")
        ' The error-dialog check runs only after cleanup.
        TestApp.AssertNoErrorDialogs()
    End Sub
End Class
