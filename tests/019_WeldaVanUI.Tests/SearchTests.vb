Imports Microsoft.Win32
Imports WeldaVan.UI.CRM.Search
Imports WeldaVan.UI.CRM.Search.Controls

''' <summary>
''' The contact search screen: the quick search finds contacts by the start of their surname, the
''' search is kept in the user's history, and OK hands back the contact picked.
''' </summary>
<Collection("WindowAction")>
Public Class SearchTests
    Implements IDisposable

    Private ReadOnly _app As App
    Private ReadOnly _ids As New Random(Guid.NewGuid().GetHashCode())
    Private ReadOnly _prefix As String = "sr" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        _app = TestApp.LoggedIn()
        TestApp.WatchDialogs()
        Dim manager = _app.GetConnectionFactory().GetConnectionManager()
        Dim names = {"Brown", "Baker"}
        For i = 0 To 1
            manager.ExecuteNonQuery("insert into dba.contact (contno, forename, surname) values (?, ?, ?)", _ids.Next(100000000, 900000000), "Ann", _prefix & names(i))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _app.GetConnectionFactory().GetConnectionManager().ExecuteNonQuery("delete from dba.contact where surname like ?", _prefix & "%")
        TestApp.AssertNoErrorDialogs()
    End Sub

    <Fact>
    Public Sub QuickSearch_FindsContactsBySurnameAndReturnsThePickedOne()
        Dim found As Integer = -1
        Dim picked As String = Nothing
        Dim stage = 0
        Dim deadline = Stopwatch.StartNew()
        Dim driver As New Timer() With {.Interval = 200}
        AddHandler driver.Tick, Sub()
                                    Dim form = Application.OpenForms.OfType(Of SearchForm).FirstOrDefault()
                                    If form Is Nothing OrElse Not form.Visible Then Return
                                    If deadline.Elapsed > TimeSpan.FromSeconds(60) Then
                                        driver.Stop()
                                        form.Close()
                                        Return
                                    End If
                                    Dim search = TestApp.Find(Of SearchControl)(form, "MainSearchControl")
                                    If stage = 0 Then
                                        stage = 1
                                        search.SetSearchText(_prefix & "b")
                                        search.PerformSearch()
                                    ' The count shows in the title once the search has finished (and its history is saved).
                                    ElseIf stage = 1 AndAlso search.Text.EndsWith(" (2)") Then
                                        stage = 2
                                        driver.Stop()
                                        found = search.GetRowCount()
                                        Dim results = search.GetSelectedSearchType().GetSearchTypeControl(False).Controls.Find("rvMain", True).OfType(Of WeldaVan.UI.DataWindow.ReportViewer).First(Function(v) v.RowCount = 2)
                                        Dim row = Enumerable.Range(1, results.RowCount).First(Function(r) results.GetItem(r, "contact_surname") = _prefix & "Baker")
                                        results.DataWindowControl.SetRow(row)
                                        picked = results.GetItem(row, "contact_contno")
                                        TestApp.Find(Of System.Windows.Forms.Button)(form, "btnOK").PerformClick()
                                    End If
                                End Sub
        Try
            driver.Start()
            Dim value = SearchFactory.LoadSearchDialog("contact", Nothing)

            Assert.Equal(2, found)
            Assert.NotNull(value)
            Assert.Equal("contact", value.ObjectType)
            Assert.Equal(picked, value.ObjectId)
            Dim history = Registry.CurrentUser.OpenSubKey("Software\WeldaVan\WeldaVan CRM 7\Search\contact\quicksearch")
            Assert.Contains(_prefix & "b", history.GetValueNames().Select(Function(n) CStr(history.GetValue(n))))
        Finally
            driver.Dispose()
        End Try
    End Sub
End Class
