' Covers the contact search from ComSearchFactory in two forms: GetSearch embedded into a host
' window handle, and GetSearchDialog shown modally. Each test inserts a contact with a random
' contno under this instance's surname and types that surname. It then waits for the background
' search to produce exactly one row and checks the id that comes back. Dispose deletes by surname,
' which covers the row from whichever test ran.
Imports WeldaVan.CrmCore.Search

''' <summary>
''' The searches the shell offers the frame program (ComSearchFactory): a record type's search finds what the user types.
''' </summary>
Public Class SearchTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.LoggedIn()
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
    ''' <summary>
    ''' Ten hex characters after "Srch" keep the surname unique, so each search matches only this
    ''' instance's contact.
    ''' </summary>
    Private ReadOnly _surname As String = "Srch" & Guid.NewGuid().ToString("N").Substring(0, 10)

    Public Sub New()
        TestApp.WatchDialogs()
    End Sub

    <Fact>
    Public Sub ContactSearch_FindsTheContactByTheTypedSurname()
        Dim contno = New Random(Guid.NewGuid().GetHashCode()).Next(100000000, 900000000)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, forename, surname) values (?, 0, 'Sam', ?)", contno, _surname)

        Dim search = New ComSearchFactory().GetSearch("contact")
        ' The frame program places the search in one of its windows (not a Windows Forms form).
        Using window As New Panel() With {.Size = New Size(600, 400)}
            ' CreateControl forces the panel's native window to exist, so Handle is valid when it
            ' is passed to Initialise as an Int32.
            window.CreateControl()
            ' Initialise and, below, Search both report success as 1.
            Assert.Equal(1, search.Initialise(window.Handle.ToInt32()))
            search.SearchControl.SetSearchText(_surname)

            Assert.Equal(1, search.Search())
            ' The search runs in the background; its rows come into the list.
            Dim deadline = Now.AddSeconds(30)
            ' The row count stays 0 until results arrive, and TestApp.Pump keeps messages flowing
            ' meanwhile. The 30-second deadline ends the loop, so a missing row fails the next
            ' assertion instead of hanging.
            While search.SearchControl.GetRowCount() = 0 AndAlso Now < deadline
                TestApp.Pump()
            End While
            Assert.Equal(1, search.SearchControl.GetRowCount())
            Assert.Equal(CStr(contno), search.SearchControl.GetSelectedValue().ObjectId)
        End Using
    End Sub

    <Fact>
    Public Sub ContactSearchDialog_ReturnsTheRecordTheUserFindsAndPicks()
        Dim contno = New Random(Guid.NewGuid().GetHashCode()).Next(100000000, 900000000)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, forename, surname) values (?, 0, 'Sam', ?)", contno, _surname)
        Dim dialog = New ComSearchFactory().GetSearchDialog("contact")
        Dim searched = False
        ' The timer ticks on the UI thread during ShowDialog's modal loop. Its handler moves
        ' through three stages: start the search once, wait for exactly one row, then click OK.
        Dim driver As New Timer() With {.Interval = 200}
        Dim deadline = Stopwatch.StartNew()
        AddHandler driver.Tick, Sub()
                                    Dim form = Application.OpenForms.OfType(Of WeldaVan.UI.CRM.Search.ReportDialog)().FirstOrDefault(Function(f) f.Visible)
                                    If form Is Nothing Then Return
                                    Dim search = form.GetSearchControl()
                                    ' After 60 seconds the driver stops and closes the dialog, so
                                    ' ShowDialog returns and the assertions fail instead of
                                    ' blocking the run.
                                    If deadline.Elapsed > TimeSpan.FromSeconds(60) Then
                                        driver.Stop()
                                        form.Close()
                                    ElseIf Not searched Then
                                        searched = True
                                        search.SetSearchText(_surname)
                                        search.PerformSearch()
                                    ElseIf search.GetRowCount() = 1 Then
                                        driver.Stop()
                                        TestApp.Find(Of Button)(form, "btnOK").PerformClick()
                                    End If
                                End Sub
        driver.Start()
        ' Using disposes the timer once ShowDialog returns, whichever branch stopped it.
        Using driver
            Assert.Equal(1, dialog.ShowDialog())
        End Using
        Assert.Equal({CStr(contno)}, dialog.GetSelectedIds())
        Assert.Equal("contact", dialog.GetSelectedType())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.contact where surname = ?", _surname)
        TestApp.AssertNoErrorDialogs()
    End Sub
End Class
