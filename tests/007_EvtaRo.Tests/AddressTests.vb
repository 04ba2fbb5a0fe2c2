''' <summary>
''' Addresses 026 and 019 ask 007 for: a contact's (its own address, name and division) and a
''' delivery location's (with the contact and division it is for).
''' </summary>
Public Class AddressTests

    <Fact>
    Public Sub ContactAndDeliveryLocationAddressesComeWithTheirNames()
        XmlApiSession.Initialised()
        ' The id falls between 870000000 and 870099998, because Random.Next(99999) gives 0 to
        ' 99998. Every row this test adds therefore sits apart from the delivery test's 860000000
        ' range, and the one id serves as address, division, contact and location number.
        Dim li_id As Integer = 870000000 + New Random().Next(99999)
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        ' Rows go in address first, then the division that names it, then the contact and delivery
        ' location that name the division. The Finally block removes them in the opposite order.
        lo_db.ExecuteNonQuery("insert into dba.address (addrno, address1, address2, postcode, country) values (?, '1 High Street', 'Leeds', 'LS1 1AA', 'United Kingdom')", li_id)
        lo_db.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany, addrno) values (?, 'Northern Works', 'UK', ?)", li_id, li_id)
        lo_db.ExecuteNonQuery("insert into dba.contact (contno, divno, addrno, forename, surname) values (?, ?, ?, 'Ann', 'Page')", li_id, li_id, li_id)
        lo_db.ExecuteNonQuery("insert into dba.deliverylocations (locationid, divno, locationname, locaddress1, postcode) values (?, ?, 'Goods in', 'Dock 4', 'LS2 2BB')", li_id, li_id)
        Try
            Dim lo_helper As New EvtaRo.CrmAddressHelper()
            ' The contact's name comes back as forename and surname joined by a space. The
            ' division name and operating company are read from the contact's division row.
            Dim lo_contact = lo_helper.GetContactAddress(li_id)
            Assert.Equal("Ann Page", lo_contact.ContactName)
            Assert.Equal("Northern Works", lo_contact.DivisionName)
            Assert.Equal("UK", lo_contact.OperatingCompany)
            Assert.Equal({"1 High Street", "Leeds", "LS1 1AA"}, {lo_contact.AddressLine1, lo_contact.AddressLine2, lo_contact.Postcode})

            ' The shared id goes in as both arguments. The location's own name and lines come from
            ' its deliverylocations row, while the contact and division names come from the
            ' contact and division rows.
            Dim lo_location = lo_helper.GetDeliveryLocationAddress(li_id, li_id)
            Assert.Equal({"Goods in", "Dock 4", "LS2 2BB"}, {lo_location.LocationName, lo_location.AddressLine1, lo_location.Postcode})
            Assert.Equal("Ann Page", lo_location.ContactName)
            Assert.Equal("Northern Works", lo_location.DivisionName)

            ' A contact number with no row gives Nothing rather than an empty address object.
            Assert.Null(lo_helper.GetContactAddress(-1))
        Finally
            lo_db.ExecuteNonQuery("delete from dba.deliverylocations where locationid = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.contact where contno = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.division where divno = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.address where addrno = ?", li_id)
        End Try
    End Sub

    <Fact>
    Public Sub ALineWhoseAlternativesAreAllBlankIsLeftEmpty()
        Dim lo_address As New EvtaRo.CrmAddress() With {.ContactName = "", .DivisionName = "", .AddressLine1 = "1 High Street"}
        ' Both alternatives on the template's first line are blank, so that line comes out as an
        ' empty string instead of being dropped. The address line still lands second.
        Assert.Equal({"", "1 High Street"}, lo_address.GetFormattedLinesByOption("[CN][#XOR][DN][#NL][A1]"))
    End Sub

    <Fact>
    Public Sub DeliveryAddressDialogFillsABlankQuoteAddressFromTheDivisionAndSavesIt()
        XmlApiSession.Initialised()
        Dim li_id As Integer = 860000000 + New Random().Next(99999)
        Dim lo_db = App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        lo_db.ExecuteNonQuery("insert into dba.address (addrno, address1, address2, postcode, country) values (?, '1 High Street', 'Leeds', 'LS1 1AA', 'United Kingdom')", li_id)
        ' An operating company of the test's own, whose "Deliver to" template lays out the lines.
        Dim ls_opco As String = "T" & CStr(li_id).Substring(4)
        ' The code built above keeps the id's last five digits, e.g. 860000042 gives "T00042", so
        ' each run gets its own template row and its own operating company.
        lo_db.ExecuteNonQuery("insert into dba.options_homecurrency (""option"", opco_code, ""value"") values ('Deliver to', ?, '[DN][#NL][A1][#NL][A2]')", ls_opco)
        lo_db.ExecuteNonQuery("insert into dba.division (divno, divname, opcompany, addrno) values (?, 'Northern Works', ?, ?)", li_id, ls_opco, li_id)
        lo_db.ExecuteNonQuery("insert into dba.contact (contno, divno, addrno, forename, surname) values (?, ?, ?, 'Ann', 'Page')", li_id, li_id, li_id)
        lo_db.ExecuteNonQuery("insert into dba.quotehdr (quoteno, contno, opco_code) values (?, ?, ?)", li_id, li_id, ls_opco)
        ' The client sees the new option once its cache summary is reloaded (the refresh thread does it every minute).
        App.SharedInstance.GetCacheManager().ReloadCache()
        Dim lo_user As New System.Windows.Forms.Timer With {.Interval = 100}
        ' The Windows Forms timer ticks on the UI thread inside the dialog's modal loop. Once the
        ' dialog is visible the timer stops, so the OK click is queued only once, and BeginInvoke
        ' lets the click run after this tick handler has returned.
        AddHandler lo_user.Tick, Sub()
                                     Dim lo_dialog = System.Windows.Forms.Application.OpenForms.OfType(Of EvtaRo.DeliveryAddressForm)().FirstOrDefault(Function(f) f.Visible)
                                     If lo_dialog Is Nothing Then Return
                                     lo_user.Stop()
                                     lo_dialog.BeginInvoke(New Action(AddressOf CType(lo_dialog.Controls.Find("cbOK", True).Single(), System.Windows.Forms.Button).PerformClick))
                                 End Sub
        lo_user.Start()
        Try
            Using lo_owner As New System.Windows.Forms.Form()
                ' Creating the control gives the owner a window handle to pass as the dialog's
                ' parent without showing the form.
                lo_owner.CreateControl()
                ' No "auto populate delivery details" option: a blank address is taken from the contact's division.
                Assert.Equal(System.Windows.Forms.DialogResult.OK, New EvtaRo.CrmAddressHelper().ShowAddressDialog(li_id, lo_owner.Handle.ToInt64()))
            End Using
            ' The saved delivery lines follow the test's template: division name, then address
            ' lines one and two. The fourth field is left blank.
            Assert.Equal("LS1 1AA", CStr(lo_db.ExecuteScalar("select deliverypostcode from dba.quotehdr where quoteno = ?", li_id)))
            Assert.Equal("Northern Works|1 High Street|Leeds|", CStr(lo_db.ExecuteScalar("select concat_ws('|', deliveryaddress1, deliveryaddress2, deliveryaddress3, deliveryaddress4) from dba.quotehdr where quoteno = ?", li_id)))
        Finally
            lo_user.Dispose()
            ' Removal runs in reverse of the inserts, with the template row last, so each row goes
            ' before the row it names.
            lo_db.ExecuteNonQuery("delete from dba.quotehdr where quoteno = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.contact where contno = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.division where divno = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.address where addrno = ?", li_id)
            lo_db.ExecuteNonQuery("delete from dba.options_homecurrency where opco_code = ?", ls_opco)
        End Try
    End Sub

End Class
