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
    Private ReadOnly _id As Integer = New Random(Guid.NewGuid().GetHashCode()).Next(100000000, 900000000)

    Public Sub New()
        TestApp.WatchDialogs()
    End Sub

    <Fact>
    Public Sub GetContactAddress_GivesTheContactsAddressNameAndDivision()
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany) values (?, 'Helper division', 'HQ')", _id)
        _manager.ExecuteNonQuery("insert into dba.address (addrno, address1, address2, postcode, country) values (?, '1 High Street', 'Leeds', 'LS1 1AA', 'United Kingdom')", _id)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, addrno, forename, surname) values (?, ?, ?, 'Ann', 'Helper')", _id, _id, _id)

        Dim address = New CrmAddressHelper().GetContactAddress(_id)

        Assert.Equal("Ann Helper", address.ContactName)
        Assert.Equal("1 High Street", address.AddressLine1)
        Assert.Equal("Leeds", address.AddressLine2)
        Assert.Equal("LS1 1AA", address.Postcode)
        Assert.Equal("Helper division", address.DivisionName)
        Assert.Equal("HQ", address.OperatingCompany)
    End Sub

    <Fact>
    Public Sub DocumentBlob_StoredThroughTheHelper_IsReadBack()
        _manager.ExecuteNonQuery("insert into dba.document (documentno, description, statusflag) values (?, 'Helper document', 'A')", _id)
        Dim helper As New BlobHelper()
        Dim content = Text.Encoding.UTF8.GetBytes("the letter's text")

        Assert.Equal(1, helper.SetDocumentBlob(_id, content))
        Assert.Equal(content, helper.GetDocumentBlob(_id))
    End Sub

    <Fact>
    Public Sub HomeCurrency_CreatedAndUpdated()
        Dim opco = "H" & (_id Mod 100000).ToString()
        Dim handler As New SqlExecutionHandler()

        Assert.Equal(1, handler.CreateHomeCurrency(opco, "Helper Ltd", "GBP", "Pound", "£#,##0.00"))
        Assert.Equal(1, handler.UpdateHomeCurrency("Helper plc", "EUR", "Euro", "€#,##0.00", opco))
        Assert.Equal("Helper plc|EUR|1", CStr(_manager.ExecuteScalar("select opco_desc || '|' || currcode || '|' || cast(consolidationrate as integer) from dba.homecurrency where opco_code = ?", opco)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.contact where contno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.address where addrno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.division where divno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.documentblob where documentno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.document where documentno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.homecurrency where opco_code = ?", "H" & (_id Mod 100000).ToString())
        TestApp.AssertNoErrorDialogs()
    End Sub
End Class
