' Runs the Access missing-customer and missing-supplier imports for operating company T24M and
' reads back the divisions and contacts they create. The constructor clears leftover rows through
' Dispose, then inserts a company type, a role, a sales ledger without a division and three Access
' contacts. Each test sets the item's settings from their lists, collects IntegrationError events,
' starts the item and compares the contact rows field by field. Dispose removes every row the
' tests add or the imports create.
Imports WeldaVan.Database

''' <summary>
''' A CRM sales ledger without a division gets a company, address and division, and the contacts of its Access
''' account (dbo.sl_contacts) become its contacts, with the settings screen's role; one who asked for no e-mail is
''' flagged so.
''' </summary>
Public Class MissingCustomerTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        ' Calling Dispose first clears rows left by an earlier run that stopped part way, so the
        ' inserts below do not collide with old data.
        Dispose()
        PushTests.EnsureAccessConnection(_app)
        ' The settings pick these codes with Single. It throws when a key is missing or appears
        ' twice, so both rows must exist before the items run.
        _manager.ExecuteNonQuery("insert into dba.comptype (comptypecd, description) values ('T24C', 'Customer (test)')")
        _manager.ExecuteNonQuery("insert into dba.role (rolecd, roledesc) values ('T24R', 'Buyer (test)')")
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, address3, postcode, country) values ('T24M', 'T24NEW', 'Accessco Ltd', '2 Low St', 'Leeds', 'LS2 2BB', 'United Kingdom')")
        ' The three contacts are one with an e-mail and do_not_email 0, one with no e-mail and
        ' do_not_email 1, and one whose fields are all empty.
        _manager.ExecuteNonQuery("insert into dbo.sl_contacts (cucode, contact_id, title, forename, surname, salutation, jobtitle, email, mobile, do_not_email) values " &
                                 "('T24NEW', 1, 'Ms', 'Eve', 'Fisher', 'Dear Eve', 'Buyer', 't24.eve@example.com', '07700 1', 0), ('T24NEW', 2, 'Mr', 'Gil', 'Hart', 'Dear Gil', 'Owner', '', '07700 2', 1), ('T24NEW', 3, '', '', '', '', '', '', '', 0)")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Contacts go first. Company and address are found through the division rows, so the
        ' divisions must still exist while those deletes run and are removed last of the four.
        _manager.ExecuteNonQuery("delete from dba.contact where divno in (select divno from dba.division where opcompany = 'T24M')")
        _manager.ExecuteNonQuery("delete from dba.company where compno in (select compno from dba.division where opcompany = 'T24M')")
        _manager.ExecuteNonQuery("delete from dba.address where addrno in (select addrno from dba.division where opcompany = 'T24M')")
        _manager.ExecuteNonQuery("delete from dba.division where opcompany = 'T24M'")
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = 'T24M'")
        _manager.ExecuteNonQuery("delete from dba.pledger where opco = 'T24M'")
        ' The supplier's pledger and pl_contacts rows are inserted by its own test, so they are
        ' cleared here as well.
        _manager.ExecuteNonQuery("delete from dbo.pl_contacts where sucode = 'T24SUP'")
        _manager.ExecuteNonQuery("delete from dbo.sl_contacts where cucode = 'T24NEW'")
        _manager.ExecuteNonQuery("delete from dba.comptype where comptypecd = 'T24C'")
        _manager.ExecuteNonQuery("delete from dba.role where rolecd = 'T24R'")
    End Sub

    <Fact>
    Public Sub MissingCustomer_GetsACompanyDivisionAndTheAccessContactsOfItsAccount()
        Dim errors As New List(Of String)
        Using item As New AccessDimensions.MissingCustomerImportItem(_app) With {.OperatingCompany = "T24M"}
            item.Initialise()
            Dim settings = item.GetIntegrationItemSettings()
            settings.CompanyType = settings.CompanyTypeList.Single(Function(k) k.Key = "T24C")
            settings.RoleCode = settings.RoleCodeList.Single(Function(k) k.Key = "T24R")
            settings.AccountManager = settings.AccountMgrList.Single(Function(k) k.Key = "dba")
            ' The handler is attached before Start, so errors raised during the run are captured
            ' and printed in the assert message.
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.Start()
        End Using
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))

        Dim contacts As New List(Of String)
        ' Ordering by surname puts the first contact before the second, matching the expected
        ' array. coalesce turns a null e-mail into an empty string.
        Using reader = _manager.ExecuteReader("select c.title, c.forename, c.surname, c.salutation, c.jobtitle, coalesce(c.email, ''), c.primephone, c.rolecd, c.emailflag from dba.contact c join dba.division d on d.divno = c.divno where d.opcompany = 'T24M' and d.oprano = 'T24NEW' order by c.surname")
            While reader.Read()
                ' Each value is trimmed before joining, so padding cannot change the comparison.
                contacts.Add(String.Join("|", Enumerable.Range(0, 9).Select(Function(i) reader.GetValue(i).ToString().Trim())))
            End While
        End Using
        ' A contact without a surname is not made.
        Assert.Equal({"Ms|Eve|Fisher|Dear Eve|Buyer|t24.eve@example.com|07700 1|T24R|1", "Mr|Gil|Hart|Dear Gil|Owner||07700 2|T24R|0"}, contacts)
    End Sub

    <Fact>
    Public Sub MissingSupplier_GetsACompanyDivisionAndTheAccessContactsOfItsAccount()
        ' The supplier is inserted with closed '0'; its division is found below through pledgerno.
        _manager.ExecuteNonQuery("insert into dba.pledger (opco, pledgerid, name, address1, postcode, closed) values ('T24M', 'T24SUP', 'Supplyco Ltd', '3 Mill Rd', 'HX1 1AA', '0')")
        _manager.ExecuteNonQuery("insert into dbo.pl_contacts (sucode, contact_id, title, forename, surname, email) values ('T24SUP', 1, 'Mr', 'Ivo', 'Jones', 't24.ivo@example.com')")
        Dim errors As New List(Of String)
        Using item As New AccessDimensions.MissingSupplierImportItem(_app) With {.OperatingCompany = "T24M"}
            item.Initialise()
            Dim settings = item.GetIntegrationItemSettings()
            settings.CompanyType = settings.CompanyTypeList.Single(Function(k) k.Key = "T24C")
            settings.RoleCode = settings.RoleCodeList.Single(Function(k) k.Key = "T24R")
            settings.AccountManager = settings.AccountMgrList.Single(Function(k) k.Key = "dba")
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.Start()
        End Using
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        Dim contacts As New List(Of String)
        Using reader = _manager.ExecuteReader("select d.divname, c.forename, c.surname, c.email from dba.contact c join dba.division d on d.divno = c.divno where d.opcompany = 'T24M' and d.pledgerno = 'T24SUP'")
            While reader.Read()
                contacts.Add(String.Join("|", Enumerable.Range(0, 4).Select(Function(i) reader.GetValue(i).ToString().Trim())))
            End While
        End Using
        ' divname shows that the division takes the ledger's name.
        Assert.Equal({"Supplyco Ltd|Ivo|Jones|t24.ivo@example.com"}, contacts)
    End Sub
End Class
