' Runs the import items that copy customer account data into the CRM, feeding them accounts the
' tests write with WriteFile, and checks the CRM rows that result. The tests belong to one xunit
' collection, so they do not run in parallel with others in it. The constructor makes sure the API
' and company exist and clears leftovers by calling Dispose. It then inserts a division and a
' contact, both numbered DivNo, plus a test company type and role. Dispose deletes the rows tied
' to the operating company, including the division a missing-customer run creates for NEWCO1.
Imports WeldaVan.Database

''' <summary>
''' 011's account-to-CRM syncs: the contact name and e-mail of Exchequer's customer accounts update the CRM contact of
''' the division whose sales ledger is the account; their delivery addresses become the ledgers' default delivery locations;
''' a CRM sales ledger without a division gets one, with the account's contact and delivery address.
''' </summary>
<Collection("Exchequer company")>
Public Class AccountSyncTests
    Implements IDisposable

    ' The contact sync matches contact numbers as text against contacts sorted by number: no smaller number sorts after
    ' this one as text, so other contacts in the database cannot come between.
    Private Const DivNo As Integer = 99999999
    ''' <summary>
    ''' Supplies the connection manager and is passed to the delivery and division imports.
    ''' </summary>
    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        EnsureCompany(_manager)
        ' Clears rows a failed earlier run may have left, so the inserts below do not hit
        ' duplicate keys.
        Dispose()
        ' The division's oprano ACME01 matches the account code in the test data; the contact
        ' reuses DivNo as its contno.
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany, oprano) values (?, 'Acme Ltd', ?, 'ACME01')", DivNo, Opco)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, forename, surname) values (?, ?, 'J', 'Smyth')", DivNo, DivNo)
        _manager.ExecuteNonQuery("insert into dba.comptype (comptypecd, description) values ('T11C', 'Customer (test)')")
        _manager.ExecuteNonQuery("insert into dba.role (rolecd, roledesc) values ('T11R', 'Buyer (test)')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Contacts, locations, companies and addresses are deleted before the divisions, since
        ' their subqueries find the rows through dba.division.
        _manager.ExecuteNonQuery("delete from dba.contact where divno in (select divno from dba.division where opcompany = ?)", Opco)
        _manager.ExecuteNonQuery("delete from dba.deliverylocations where opco = ? or divno in (select divno from dba.division where opcompany = ?)", Opco, Opco)
        _manager.ExecuteNonQuery("delete from dba.company where compno in (select compno from dba.division where opcompany = ? and oprano = 'NEWCO1')", Opco)
        _manager.ExecuteNonQuery("delete from dba.address where addrno in (select addrno from dba.division where opcompany = ? and oprano = 'NEWCO1')", Opco)
        ' AND binds tighter than OR, so this removes the DivNo division or the NEWCO1 division of
        ' this operating company.
        _manager.ExecuteNonQuery("delete from dba.division where divno = ? or opcompany = ? and oprano = 'NEWCO1'", DivNo, Opco)
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = ? and sledgerid = 'NEWCO1'", Opco)
        _manager.ExecuteNonQuery("delete from dba.comptype where comptypecd = 'T11C'")
        _manager.ExecuteNonQuery("delete from dba.role where rolecd = 'T11R'")
    End Sub

    <Fact>
    Public Sub ContactSync_TakesTheAccountsContactNameAndEmail()
        ' NOCRM1 has no matching division, so the sync must pass over it without an error.
        WriteFile("customers", "[{'acCode': 'ACME01', 'acContact': 'Mr John Smith', 'acEmailAddr': 'john@acme.example'}, {'acCode': 'NOCRM1', 'acContact': 'Ms Ann Other'}]")
        Using item As New ContactUpdateImportItem() With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Using reader = _manager.ExecuteReader("select title, forename, surname, salutation, email from dba.contact where contno = ?", DivNo)
            Assert.True(reader.Read())
            Assert.Equal("Mr|John|Smith|Mr John Smith|john@acme.example", String.Join("|", Enumerable.Range(0, 5).Select(Function(i) reader.GetValue(i).ToString())))
        End Using
    End Sub

    <Fact>
    Public Sub DeliveryAddressSync_MakesTheAccountsDeliveryAddressItsDefaultLocationAndALaterRunUpdatesIt()
        ' Of the five address lines, the empty first and last are dropped, and Unit 4, Dock Rd and
        ' Hull become locaddress1 to 3; NODEL1 has no address at all.
        WriteFile("customers", "[{'acCode': 'ACME01', 'acDelAddress': {'Lines': ['', 'Unit 4', 'Dock Rd', 'Hull', '']}, 'acDeliveryPostCode': 'HU1 1AA'}, {'acCode': 'NODEL1'}]")
        ' Ordered by locationid, so a second row made by the rerun would show up after the first.
        Const Locations As String = "select sledgerid, locationname, locaddress1, locaddress2, locaddress3, postcode from dba.deliverylocations where opco = ? order by locationid"
        Using item As New DeliveryAddressUpdateImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        ' An account without a delivery address gets none.
        Assert.Equal({"ACME01|Default Delivery|Unit 4|Dock Rd|Hull|HU1 1AA"}, Rows(_manager, Locations))

        ' Only the second line changes, so a single row afterwards shows the rerun updated the
        ' default location instead of adding one.
        WriteFile("customers", "[{'acCode': 'ACME01', 'acDelAddress': {'Lines': ['', 'Unit 9', 'Dock Rd', 'Hull', '']}, 'acDeliveryPostCode': 'HU1 1AA'}]")
        Using item As New DeliveryAddressUpdateImportItem(_app) With {.OperatingCompany = Opco}
            Dim errors As List(Of String) = RunImport(item)
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
        Assert.Equal({"ACME01|Default Delivery|Unit 9|Dock Rd|Hull|HU1 1AA"}, Rows(_manager, Locations))
    End Sub

    <Fact>
    Public Sub MissingCustomer_GetsADivisionWithTheAccountsContactAndDeliveryAddress()
        WriteFile("customers", "[{'acCode': 'NEWCO1', 'acContact': 'Mr John Smith', 'acEmailAddr': 'john@newco.t11.example', 'acDelAddress': {'Lines': ['', 'Unit 4', 'Dock Rd', 'Hull', '']}, 'acDeliveryPostCode': 'HU1 1AA'}]")
        ' The CRM ledger gives the new division its name and address, 1 High St; the account file
        ' gives the contact and delivery address.
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, postcode) values (?, 'NEWCO1', 'Newco Ltd', '1 High St', 'YO1 1AA')", Opco)
        Dim errors As New List(Of String)
        Using item As New ExchequerDivisionCustomerImport(_app) With {.OperatingCompany = Opco}
            ' Initialise comes before GetIntegrationItemSettings, whose lists the company type,
            ' role and account manager are picked from by key; Single fails if a key is missing or
            ' repeated.
            item.Initialise()
            Dim settings = item.GetIntegrationItemSettings()
            settings.CompanyType = settings.CompanyTypeList.Single(Function(k) k.Key = "T11C")
            settings.RoleCode = settings.RoleCodeList.Single(Function(k) k.Key = "T11R")
            settings.AccountManager = settings.AccountMgrList.Single(Function(k) k.Key = "dba")
            ' This item is run by hand in the order PreStart, Start, PostFinish rather than
            ' through RunImport, so its errors are collected from the event.
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.PreStart()
            item.Start()
            item.PostFinish()
        End Using
        ' The query below uses inner joins, so a missing company, address, contact or default
        ' delivery location gives no row and fails the comparison.
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        ' The CRM ledger's company and division; the account's contact and its delivery address as the default location.
        Assert.Equal({"Newco Ltd|T11C|1 High St|Mr|John|Smith|john@newco.t11.example|T11R|Unit 4|Hull|HU1 1AA"},
                     Rows(_manager, "select d.divname, c.comptypecd, a.address1, n.title, n.forename, n.surname, n.email, n.rolecd, l.locaddress1, l.locaddress3, l.postcode from dba.division d join dba.company c on c.compno = d.compno " &
                                    "join dba.address a on a.addrno = d.addrno join dba.contact n on n.divno = d.divno join dba.deliverylocations l on l.divno = d.divno and l.locationname = 'Default Delivery' where d.opcompany = ? and d.oprano = 'NEWCO1'"))
    End Sub
End Class
