Imports WeldaVan.Database

''' <summary>
''' A CRM sales ledger without a division gets a company, address and division, and the Sage contacts of its account
''' (sage.customer_contact, read through the operating company's Sage connection) become its contacts.
''' </summary>
Public Class MissingCustomerTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.Create()
    Private ReadOnly _manager As ConnectionManager

    Public Sub New()
        ODataApi.EnsureStarted()
        _manager = _app.GetConnectionFactory().GetConnectionManager()
        Dispose()
        ImportTests.EnsureSageConnection(_manager)
        _manager.ExecuteNonQuery("insert into dba.comptype (comptypecd, description) values ('T02C', 'Customer (test)')")
        _manager.ExecuteNonQuery("insert into dba.role (rolecd, roledesc) values ('T02R', 'Buyer (test)')")
        _manager.ExecuteNonQuery("insert into dba.sledger (opco, sledgerid, name, address1, address3, postcode, country) values ('T2M', 'T02NEW', 'Newco Ltd', '1 High St', 'York', 'YO1 1AA', 'United Kingdom')")
        _manager.ExecuteNonQuery("insert into sage.customer_contact (account_ref, contact_name, telephone, e_mail) values ('T02NEW', 'Mrs Ann Baker', '01904 1', 't02.ann@example.com'), ('T02NEW', 'Mr Carl Dean', '01904 2', '')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.contact where divno in (select divno from dba.division where opcompany = 'T2M')")
        _manager.ExecuteNonQuery("delete from dba.company where compno in (select compno from dba.division where opcompany = 'T2M')")
        _manager.ExecuteNonQuery("delete from dba.address where addrno in (select addrno from dba.division where opcompany = 'T2M')")
        _manager.ExecuteNonQuery("delete from dba.division where opcompany = 'T2M'")
        _manager.ExecuteNonQuery("delete from dba.sledger where opco = 'T2M'")
        _manager.ExecuteNonQuery("delete from dba.pledger where opco = 'T2M'")
        _manager.ExecuteNonQuery("delete from sage.customer_contact where account_ref = 'T02NEW'")
        _manager.ExecuteNonQuery("delete from dba.comptype where comptypecd = 'T02C'")
        _manager.ExecuteNonQuery("delete from dba.role where rolecd = 'T02R'")
    End Sub

    <Fact>
    Public Sub MissingCustomer_GetsACompanyDivisionAndTheSageContactsOfItsAccount()
        Dim errors As New List(Of String)
        Using item As New Sage50.MissingCustomerImportItem(_app) With {.OperatingCompany = "T2M"}
            item.Initialise()
            Dim settings = item.GetIntegrationItemSettings()
            settings.CompanyType = settings.CompanyTypeList.Single(Function(k) k.Key = "T02C")
            settings.RoleCode = settings.RoleCodeList.Single(Function(k) k.Key = "T02R")
            settings.AccountManager = settings.AccountMgrList.Single(Function(k) k.Key = "dba")
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.Start()
        End Using
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))

        Dim contacts As New List(Of String)
        Using reader = _manager.ExecuteReader("select c.forename, c.surname, coalesce(c.email, ''), c.rolecd from dba.contact c join dba.division d on d.divno = c.divno where d.opcompany = 'T2M' and d.oprano = 'T02NEW' order by c.surname")
            While reader.Read()
                contacts.Add(String.Join(" ", Enumerable.Range(0, 4).Select(Function(i) reader.GetValue(i).ToString().Trim())))
            End While
        End Using
        Assert.Equal({"Ann Baker t02.ann@example.com T02R", "Carl Dean  T02R"}, contacts)
    End Sub

    <Fact>
    Public Sub MissingSupplier_GetsACompanyAddressAndDivisionForItsLedgerWithoutContacts()
        _manager.ExecuteNonQuery("insert into dba.pledger (opco, pledgerid, name, address1, postcode, closed) values ('T2M', 'T02SUP', 'Supplyco Ltd', '3 Mill Rd', 'HX1 1AA', '0')")
        Dim errors As New List(Of String)
        Using item As New Sage50.MissingSupplierImportItem(_app) With {.OperatingCompany = "T2M"}
            item.Initialise()
            Dim settings = item.GetIntegrationItemSettings()
            settings.CompanyType = settings.CompanyTypeList.Single(Function(k) k.Key = "T02C")
            settings.RoleCode = settings.RoleCodeList.Single(Function(k) k.Key = "T02R")
            settings.AccountManager = settings.AccountMgrList.Single(Function(k) k.Key = "dba")
            AddHandler item.IntegrationError, Sub(s, e) errors.Add(e.ErrorObject.ToString())
            item.Start()
        End Using
        Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        Using reader = _manager.ExecuteReader("select d.divname, a.postcode, (select count(*) from dba.contact c where c.divno = d.divno) from dba.division d join dba.address a on a.addrno = d.addrno where d.opcompany = 'T2M' and d.pledgerno = 'T02SUP'")
            Assert.True(reader.Read())
            Assert.Equal("Supplyco Ltd|HX1 1AA|0", String.Join("|", Enumerable.Range(0, 3).Select(Function(i) reader.GetValue(i).ToString().Trim())))
        End Using
    End Sub
End Class
