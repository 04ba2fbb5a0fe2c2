Imports System.Windows.Forms

' The pickers are windows: Mono's Windows Forms crashes when two test classes make windows at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Picking a record's category memberships: the picker opens with the record's memberships checked
''' and on OK saves only the difference.
''' </summary>
Public Class MembershipsTests

    <Fact>
    Public Sub PickerShowsTheRecordsMembershipsAndSavesTheDifference()
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()
        Dim lo_first As New Category("First " & ls_tag, Nothing, 10)
        Dim lo_second As New Category("Second " & ls_tag, Nothing, 20)
        lo_store.AddNewCategoryTransaction(lo_first, Nothing)
        lo_store.AddNewCategoryTransaction(lo_second, Nothing)
        lo_store.CommitTransactions()
        Dim lo_member As New Member(ls_tag.Substring(0, 6), "CONTACT")
        DataSource.AddMembershipsToCategory(lo_first, New List(Of Member) From {lo_member})
        Try
            Using lo_picker As New frmSelectCategories(lo_member)
                lo_picker.Show()
                Dim lo_tree = CType(lo_picker.Controls.Find("tvCategories", True).Single(), TreeView)
                Dim lo_firstNode = lo_tree.Nodes.Find(lo_first.ID.ToString, True).Single()
                Dim lo_secondNode = lo_tree.Nodes.Find(lo_second.ID.ToString, True).Single()
                Assert.True(lo_firstNode.Checked)
                Assert.False(lo_secondNode.Checked)

                lo_firstNode.Checked = False
                lo_secondNode.Checked = True
                lo_picker.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                Assert.Equal(DialogResult.OK, lo_picker.DialogResult)
            End Using
            Assert.Equal({lo_second.ID}, DataSource.GetActualSelectedCategoriesForMember(lo_member).ToArray())
        Finally
            lo_store.AddDeleteCategoryTransaction(lo_first)
            lo_store.AddDeleteCategoryTransaction(lo_second)
            lo_store.CommitTransactions()
        End Try
    End Sub

End Class
