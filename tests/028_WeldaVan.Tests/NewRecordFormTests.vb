' Drives the new record form end to end and checks what it saved. A WindowAction receiver is
' registered first and records the object type and id it is asked to open. Inside the dialog
' callback the test picks the business radio button, fills the two ReportViewer grids and lets
' TestApp click OK. Afterwards it reads the saved division through the new contact and compares
' the opened object with that contact's number. Dispose finds every row the form wrote through
' this instance's unique surname.
Imports WeldaVan.CrmCore.UI.General
Imports WeldaVan.UI.DataWindow

''' <summary>
''' The new record form (NewRecordForm): a business, its contact and their address saved with one OK, then the contact
''' opened through the frame (here a WindowAction receiver).
''' </summary>
Public Class NewRecordFormTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.LoggedIn()
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
    ''' <summary>
    ''' Eight hex characters from a fresh GUID make the surname unique for each instance, so the
    ''' queries here and the deletes in Dispose touch only this run's rows.
    ''' </summary>
    Private ReadOnly _surname As String = "Newrec" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        TestApp.WatchDialogs()
    End Sub

    <Fact>
    Public Sub ABusiness_IsSavedWithItsDivisionNamedAfterTheCompany_AndManagedByTheCompanysOwner()
        Dim opened As String = Nothing
        ' The receiver overwrites opened with "objecttype:objectid" each time it is called, so
        ' only the last action is compared, e.g. "contact:123456".
        WeldaVan.UI.WindowAction.RegisterReceiver(Nothing, Function(action)
                                                               opened = action.GetParameterValue("objecttype") & ":" & action.GetParameterValue("objectid")
                                                               Return WeldaVan.UI.WindowAction.RESULT_OK
                                                           End Function)
        Using form As New NewRecordForm()
            ' Behind the licence (module crm_account), which the shipped tables leave closed.
            Assert.Equal(DialogResult.OK, TestApp.ShowDialogAndClick(form, "cbOK", Sub()
                                                                                   TestApp.Find(Of RadioButton)(form, "rbBusiness").Checked = True
                                                                                   Dim main = TestApp.Find(Of ReportViewer)(form, "rvMain")
                                                                                   main.SetItem(1, "contact_forename", "Nora")
                                                                                   main.SetItem(1, "contact_surname", _surname)
                                                                                   main.SetItem(1, "company_compname", "Newrec Ltd")
                                                                                   main.SetItem(1, "company_owner", "dba")
                                                                                   Dim address = TestApp.Find(Of ReportViewer)(form, "rvAddress")
                                                                                   address.SetItem(1, "address_address1", "2 Mill Lane")
                                                                                   address.SetItem(1, "address_postcode", "LS2 2BB")
                                                                               End Sub))
        End Using
        ' concat_ws joins the division name and account manager with a pipe, so one scalar checks
        ' both values: "Newrec Ltd|dba".
        Assert.Equal("Newrec Ltd|dba", CStr(_manager.ExecuteScalar("select concat_ws('|', d.divname, d.account_mgr) from dba.contact c join dba.division d on d.divno = c.divno where c.surname = ?", _surname)))
        Assert.Equal("contact:" & CStr(_manager.ExecuteScalar("select contno from dba.contact where surname = ?", _surname)), opened)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        WeldaVan.UI.WindowAction.UnregisterReceiver()
        ' Address, company and division are located through columns of the contact row, so the
        ' contact must be deleted last; deleting it first would leave the other rows unreachable
        ' by these queries.
        _manager.ExecuteNonQuery("delete from dba.address where addrno in (select addrno from dba.contact where surname = ?)", _surname)
        _manager.ExecuteNonQuery("delete from dba.company where compno in (select d.compno from dba.division d join dba.contact c on c.divno = d.divno where c.surname = ?)", _surname)
        _manager.ExecuteNonQuery("delete from dba.division where divno in (select divno from dba.contact where surname = ?)", _surname)
        _manager.ExecuteNonQuery("delete from dba.contact where surname = ?", _surname)
        TestApp.AssertNoErrorDialogs()
    End Sub
End Class
