' Checks that the CRM Contact Lookup dialog, opened from an Outlook mail's inspector, copies a CRM
' contact's address into the mail's CC line. Each test instance inserts its own contact in the
' constructor and deletes it in Dispose. A DialogDriver answers the lookup dialog during the
' toolbar click.
Imports WeldaVan.UI.CRM.Search.Controls
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>CRM Contact Lookup: contacts found in the CRM go into the open mail's address lines.</summary>
Public Class ContactLookupTests
    Implements IDisposable

    ''' <summary>
    ''' A per-instance prefix makes the surname and email unique, so the search finds only this
    ''' contact.
    ''' </summary>
    Private ReadOnly _prefix As String = "clk" & Guid.NewGuid().ToString("N").Substring(0, 8)
    ''' <summary>
    ''' Next's upper bound is exclusive, so contno falls in 100000000 to 899999999.
    ''' </summary>
    Private ReadOnly _contno As Integer = New Random(Guid.NewGuid().GetHashCode()).Next(100000000, 900000000)
    Private ReadOnly _dialogs As New DialogDriver()

    Public Sub New()
        OutlookHost.App()
        Crm.LogIn()
        Crm.Execute("insert into dba.contact (contno, forename, surname, email) values (?, 'Bob', ?, ?)", _contno, _prefix & "Lookup", "bob@" & _prefix & ".example")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _dialogs.Dispose()
        Crm.Execute("delete from dba.contact where contno = ?", _contno)
    End Sub

    <Fact>
    Public Sub ContactLookup_PutsThePickedContactsAddressIntoCc()
        Dim mail = CType(OutlookHost.App().CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.To = "someone@example.com"
        mail.Subject = "Meeting"
        Dim inspector = OutlookHost.OpenInspector(mail)
        Dim searched = False
        ' The driver calls this on each timer tick. The first call only starts the search and
        ' returns False. Later calls retry until the row is found, then press CC and OK.
        _dialogs.On(Of ContactLookup)(Function(dialog)
                                          Dim search = Crm.Find(Of SearchControl)(dialog, "ContactSearchReportControl")
                                          If Not searched Then
                                              searched = True
                                              search.SetSearchText(_prefix)
                                              search.PerformSearch()
                                              Return False
                                          End If
                                          ' False while results are still loading, so a later tick
                                          ' tries again.
                                          If Not Crm.PickRow(search, "contact_contno", CStr(_contno)) Then Return False
                                          Crm.Find(Of Button)(dialog, "btnCC").PerformClick()
                                          Return DialogDriver.Click(dialog, "btnOK")
                                      End Function)

        OutlookHost.Click(inspector, "CRM Contact Lookup")

        Assert.Empty(_dialogs.Errors)
        ' Zero pending steps shows that the lookup step finished rather than being left waiting.
        Assert.Equal(0, _dialogs.PendingSteps)
        Assert.Equal("someone@example.com", mail.To)
        Assert.Equal("bob@" & _prefix & ".example", mail.CC)
        ' Marked, so sending it asks to save it to the CRM.
        Assert.NotNull(mail.UserProperties.Find("PSCRMEmailAddressLookup"))
    End Sub
End Class
