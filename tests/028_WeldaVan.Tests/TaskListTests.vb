' Seeds a division, a contact and a recall that all share one random id. It then builds a
' TaskList, refreshes it and finds the item for that contact in the pnlList panel. The test checks
' the item's contact text and the nearest group label following it in the panel's child order.
' Dispose removes the recall, contact and division in that order.
Imports WeldaVan.CrmCore.UI

''' <summary>
''' The tasks panel (TaskList): the signed-in user's recalls (d_list_recall_overdue), grouped by when they are due.
''' </summary>
Public Class TaskListTests
    Implements IDisposable

    Private ReadOnly _app As App = TestApp.LoggedIn()
    Private ReadOnly _manager As WeldaVan.Database.ConnectionManager = _app.GetConnectionFactory().GetConnectionManager()
    Private ReadOnly _id As Integer = New Random(Guid.NewGuid().GetHashCode()).Next(100000000, 900000000)

    <Fact>
    Public Sub ARecallDueYesterdayAfternoon_IsListedAsOverdue_UnderTheContactsSurnameOfItsDivision()
        _manager.ExecuteNonQuery("insert into dba.division (divno, divname) values (?, 'Northern Works')", _id)
        _manager.ExecuteNonQuery("insert into dba.contact (contno, divno, surname) values (?, ?, 'Page')", _id, _id)
        ' Yesterday at 15:00 is in the past whatever time the test runs, so the recall must fall
        ' under Overdue.
        _manager.ExecuteNonQuery("insert into dba.contactrecall (contno, recalldate, recalluser, recalltime) values (?, current_date - 1, 'dba', '15:00')", _id)
        Using tasks As New TaskList()
            tasks.RefreshList()
            Dim list = TestApp.Find(Of Panel)(tasks, "pnlList")
            Dim item = list.Controls.OfType(Of TaskListItem)().Single(Function(i) i.ObjectId = CStr(_id))
            Assert.Equal("Page of Northern Works", item.ContactInfo)
            ' Under the Due sort each group follows its separator: the one just above the item in the panel.
            Dim index = list.Controls.GetChildIndex(item)
            ' The separator is the Label with the smallest child index greater than the item's.
            ' For example, an item at index 4 with labels at 2, 6 and 9 gets the label at 6.
            Dim separator = list.Controls.OfType(Of Label)().Where(Function(l) list.Controls.GetChildIndex(l) > index).OrderBy(Function(l) list.Controls.GetChildIndex(l)).First()
            Assert.Equal("Overdue", separator.Text)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _manager.ExecuteNonQuery("delete from dba.contactrecall where contno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.contact where contno = ?", _id)
        _manager.ExecuteNonQuery("delete from dba.division where divno = ?", _id)
    End Sub
End Class
