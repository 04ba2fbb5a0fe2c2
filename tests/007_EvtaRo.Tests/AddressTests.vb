''' <summary>
''' Addresses 026 and 019 ask 007 for: a contact's (its own address, name and division) and a
''' delivery location's (with the contact and division it is for).
''' </summary>
Public Class AddressTests

    <Fact>
    Public Sub ContactAndDeliveryLocationAddressesComeWithTheirNames()
        TestApp.Create()
        Dim li_id As Integer = 870000000 + New Random().Next(99999)
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        lo_db.ExecuteNonQuery("insert into dba.address (addrno, address1, address2, postcode, country) values (?, '1 High Street', 'Leeds', 'LS1 1AA', 'United Kingdom')", li_id)
        lo_db.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany, addrno) values (?, 'Northern Works', 'UK', ?)", li_id, li_id)
        lo_db.ExecuteNonQuery("insert into dba.contact (contno, divno, addrno, forename, surname) values (?, ?, ?, 'Ann', 'Page')", li_id, li_id, li_id)
        lo_db.ExecuteNonQuery("insert into dba.deliverylocations (locationid, divno, locationname, locaddress1, postcode) values (?, ?, 'Goods in', 'Dock 4', 'LS2 2BB')", li_id, li_id)
        Try
            Dim lo_helper As New EvtaRo.CrmAddressHelper()
            Dim lo_contact = lo_helper.GetContactAddress(li_id)
            Assert.Equal("Ann Page", lo_contact.ContactName)
            Assert.Equal("Northern Works", lo_contact.DivisionName)
            Assert.Equal("UK", lo_contact.OperatingCompany)
            Assert.Equal({"1 High Street", "Leeds", "LS1 1AA"}, {lo_contact.AddressLine1, lo_contact.AddressLine2, lo_contact.Postcode})

            Dim lo_location = lo_helper.GetDeliveryLocationAddress(li_id, li_id)
            Assert.Equal({"Goods in", "Dock 4", "LS2 2BB"}, {lo_location.LocationName, lo_location.AddressLine1, lo_location.Postcode})
            Assert.Equal("Ann Page", lo_location.ContactName)
            Assert.Equal("Northern Works", lo_location.DivisionName)

            Assert.Null(lo_helper.GetContactAddress(-1))
        Finally
            lo_db.ExecuteNonQuery("delete from dba.deliverylocations where locationid = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.contact where contno = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.division where divno = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.address where addrno = ?", li_id)
        End Try
    End Sub

End Class
