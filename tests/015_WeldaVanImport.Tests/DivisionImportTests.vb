' Runs a missing-customer or missing-supplier division import against seeded rows for operating
' company T15. The test item fixes the ledger type and, instead of importing contacts, records the
' ledger id of each row that reaches ImportContacts. Import picks the seeded company type and role
' plus the dba account manager from the item's settings lists, then drives the item through
' PreStart, Start and PostFinish. It gathers IntegrationError messages instead of letting them
' stop the run. The tests then query division, company and address rows. The constructor calls
' Dispose before seeding, so rows left by an aborted run can't break the next one.
Imports WeldaVan.Database

''' <summary>
''' A missing-customer or missing-supplier import as the integrations write one on 015's DivisionImportItem (cf. 002's
''' and 024's): each CRM sales (purchase) ledger account without a division gets a company, an address and a division
''' linked to the ledger. The item reads only its operating company's ledgers.
''' </summary>
Public Class TestDivisionImportItem
    Inherits Common.DivisionImportItem

    ''' <summary>
    ''' Chooses customer or supplier for GetLedgerType, and so which ledger table the base item
    ''' reads.
    ''' </summary>
    Private ReadOnly _ledger As Common.DivisionImportLedger
    ''' <summary>
    ''' Ledger ids in the order the base item asked for contacts; read by the test once the run
    ''' ends.
    ''' </summary>
    Public ReadOnly ContactLedgers As New List(Of String)

    Public Sub New(app As App, ledger As Common.DivisionImportLedger)
        MyBase.New(app)
        _ledger = ledger
    End Sub

    Public Overrides Function GetLedgerType() As Common.DivisionImportLedger
        Return _ledger
    End Function

    Public Overrides Function ImportContacts(ai_row As Integer) As Long
        ' Records the row's ledgerid and reports 1 without writing any contact, so a test can see
        ' which ledgers the import passed on to contacts.
        ContactLedgers.Add(SourceReport.GetItem(ai_row, "ledgerid"))
        Return 1
    End Function
End Class

Public Class DivisionImportTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Dispose()
        ' The T15C type and T15R role must exist, because Import picks them from the settings
        ' lists with Single.
        _manager.ExecuteNonQuery("insert into dba.comptype (comptypecd, description) values ('T15C', 'Customer (test)')")
        _manager.ExecuteNonQuery("insert into dba.role (rolecd, roledesc) values ('T15R', 'Buyer (test)')")
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, address3, postcode, country) values ('T15', 'T15NEW', 'Newco Ltd', '1 High St', 'York', 'YO1 1AA', 'United Kingdom')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Company and address go first because their subqueries find rows through dba.division;
        ' deleting divisions first would leave those rows behind.
        _manager.ExecuteNonQuery("delete from dba.company where compno in (select compno from dba.division where opcompany = 'T15')")
        _manager.ExecuteNonQuery("delete from dba.address where addrno in (select addrno from dba.division where opcompany = 'T15')")
        _manager.ExecuteNonQuery("delete from dba.division where opcompany = 'T15'")
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = 'T15'")
        _manager.ExecuteNonQuery("delete from dba.pledger where opco = 'T15'")
        _manager.ExecuteNonQuery("delete from dba.comptype where comptypecd = 'T15C'")
        _manager.ExecuteNonQuery("delete from dba.role where rolecd = 'T15R'")
    End Sub

    Private Function Import(ledger As Common.DivisionImportLedger, Optional contactLedgers As List(Of String) = Nothing) As List(Of String)
        Dim errors As New List(Of String)
        ' OperatingCompany T15 limits the item to the seeded ledgers, so other data in the
        ' database isn't imported.
        Using item As New TestDivisionImportItem(_app, ledger) With {.OperatingCompany = "T15"}
            item.Initialise()
            Dim settings = item.GetIntegrationItemSettings()
            ' Single throws if the seeded code is missing or appears twice, so a seeding fault
            ' fails the test here.
            settings.CompanyType = settings.CompanyTypeList.Single(Function(k) k.Key = "T15C")
            settings.RoleCode = settings.RoleCodeList.Single(Function(k) k.Key = "T15R")
            settings.AccountManager = settings.AccountMgrList.Single(Function(k) k.Key = "dba")
            ' The handler is attached before the run, so each error is listed rather than lost.
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            ' As a schedule runs it: its finish marks a new division that is its company's only one.
            item.PreStart()
            item.Start()
            item.PostFinish()
            ' The ?. operator copies the recorded ledgers only when the caller passed a list.
            contactLedgers?.AddRange(item.ContactLedgers)
        End Using
        Return errors
    End Function

    <Fact>
    Public Sub MissingCustomer_GetsACompanyAddressAndDivisionForItsLedger()
        Dim errors As List(Of String) = Import(Common.DivisionImportLedger.Customer)
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        Using reader = _manager.ExecuteReader("select c.compname, c.comptypecd, a.address1, a.postcode, d.divname, d.account_mgr, d.combinedentity, c.combinedentity from dba.division d join dba.company c on c.compno = d.compno join dba.address a on a.addrno = d.addrno where d.opcompany = 'T15' and d.oprano = 'T15NEW'")
            Assert.True(reader.Read(), "No division was made for the ledger")
            ' All eight columns are compared as strings. The division takes the ledger's name, and
            ' both combinedentity values read SingleCompany because the new division is its
            ' company's only one.
            Assert.Equal({"Newco Ltd", "T15C", "1 High St", "YO1 1AA", "Newco Ltd", "dba", "SingleCompany", "SingleCompany"}, Enumerable.Range(0, 8).Select(Function(i) reader.GetValue(i).ToString()).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub MissingSupplier_GetsADivisionLinkedToItsPurchaseLedgerUnlessItsCurrencyIsUnknown()
        ' T15SUP has an empty currency and must still import, while T15XYZ names the unknown
        ' currency XYZ and must give exactly one error and no division.
        _manager.ExecuteNonQuery("insert into dba.pledger (opco, pledgerid, name, address1, postcode, currencycode) values ('T15', 'T15SUP', 'Supplyco Ltd', '2 Mill Lane', 'LS1 2BB', ''), ('T15', 'T15XYZ', 'Faraway Ltd', '', '', 'XYZ')")
        Dim errors As List(Of String) = Import(Common.DivisionImportLedger.Supplier)
        Assert.Contains("The currency 'XYZ' doesn't exist", errors.Single())
        Assert.Equal(0, CInt(_manager.ExecuteScalar("select count(*) from dba.division where pledgerno = 'T15XYZ'")))
        Using reader = _manager.ExecuteReader("select d.divname, d.oprano, a.postcode from dba.division d join dba.address a on a.addrno = d.addrno where d.opcompany = 'T15' and d.pledgerno = 'T15SUP'")
            Assert.True(reader.Read(), "No division was made for the supplier")
            ' oprano is empty because a supplier's division is linked only through pledgerno, not
            ' to a sales ledger.
            Assert.Equal({"Supplyco Ltd", "", "LS1 2BB"}, Enumerable.Range(0, 3).Select(Function(i) reader.GetValue(i).ToString()).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub SupplierWithUnknownCurrency_GetsNoContactsAndTheNextSupplierIsStillImported()
        _manager.ExecuteNonQuery("insert into dba.pledger (opco, pledgerid, name, currencycode) values ('T15', 'T15XYZ', 'Faraway Ltd', 'XYZ'), ('T15', 'T15ZED', 'Zedco Ltd', '')")
        Dim contactLedgers As New List(Of String)
        Import(Common.DivisionImportLedger.Supplier, contactLedgers)
        ' T15XYZ fails on its currency and never reaches ImportContacts, yet T15ZED after it does,
        ' so one bad row doesn't stop the run.
        Assert.Equal({"T15ZED"}, contactLedgers)
    End Sub
End Class
