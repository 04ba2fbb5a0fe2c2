''' <summary>
''' Managing categories as the category manager commits its edits: queued creates, renames, moves and
''' deletes go to the database in order, and the tree reads them back through DataSource.
''' </summary>
Public Class CategoriesTests

    Private Shared Function ChildNames(ai_parentID As Integer) As List(Of String)
        Return DataSource.GetChildNodes(ai_parentID, 1).Select(Function(c) c.Name).ToList()
    End Function

    <Fact>
    Public Sub CategoriesAreCreatedRenamedMovedAndDeleted()
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()

        ' Create: a top category valid for companies only, with a child.
        Dim lo_industry As New Category("Industry " & ls_tag, Nothing, 10)
        lo_industry.UpdateValidLevel("DIVISION", False)
        Dim lo_retail As New Category("Retail " & ls_tag, lo_industry, 10)
        Dim lo_region As New Category("Region " & ls_tag, Nothing, 20)
        lo_store.AddNewCategoryTransaction(lo_industry, Nothing)
        lo_store.AddNewCategoryTransaction(lo_retail, lo_industry)
        lo_store.AddNewCategoryTransaction(lo_region, Nothing)
        lo_store.HaveAlteredValidLevelsOn(lo_industry)
        Assert.Equal(1, lo_store.CommitTransactions())

        Dim lo_tops = DataSource.RetrieveRootCategories({"DIVISION"})
        Assert.DoesNotContain(lo_tops, Function(c) c.ID = lo_industry.ID)
        Assert.Contains(lo_tops, Function(c) c.ID = lo_region.ID)
        Dim lo_loaded = DataSource.RetrieveRootCategories({"COMPANY"}).Single(Function(c) c.ID = lo_industry.ID)
        Assert.False(lo_loaded.IsValidOnLevel("DIVISION"))
        Assert.Equal({"Retail " & ls_tag}, ChildNames(lo_industry.ID))

        ' Rename, then move the child under the other top category.
        lo_retail.SetName("Retail trade " & ls_tag)
        lo_store.AddRenameCategoryTransaction(lo_retail)
        lo_store.AddMoveParentTransaction(lo_retail, lo_region, 0)
        lo_store.CommitTransactions()
        Assert.Empty(ChildNames(lo_industry.ID))
        Assert.Equal({"Retail trade " & ls_tag}, ChildNames(lo_region.ID))
        Assert.Equal("Region " & ls_tag & " --> Retail trade " & ls_tag, DataSource.getFullPathName(lo_retail.ID))

        ' Delete: the category and its memberships go.
        DataSource.AddMembershipsToCategory(lo_retail, New List(Of Member) From {New Member("42", "CONTACT")})
        Assert.Equal(1, DataSource.CountMembershipsFrom(New List(Of Category) From {lo_retail}))
        For Each lo_category In {lo_retail, lo_industry, lo_region}
            lo_store.AddDeleteCategoryTransaction(lo_category)
        Next
        lo_store.CommitTransactions()
        Assert.Empty(ChildNames(lo_region.ID))
        Assert.Equal(0, DataSource.CountMembershipsFrom(New List(Of Category) From {lo_retail}))
        Assert.DoesNotContain(DataSource.RetrieveRootCategories({"COMPANY"}), Function(c) c.ID = lo_region.ID)
    End Sub

End Class
