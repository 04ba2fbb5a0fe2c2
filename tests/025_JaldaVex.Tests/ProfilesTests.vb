''' <summary>
''' Managing profiles: a profile the manager creates is listed, and a rename is saved on the same row.
''' </summary>
Public Class ProfilesTests

    <Fact>
    Public Sub ProfileIsCreatedListedAndRenamed()
        TestApp.Create()

        Dim lo_profile As New Profile("Test profile " & Guid.NewGuid.ToString("N"))
        lo_profile.CommitChanges()
        Assert.Contains(DataSource.GetProfiles(), Function(p) p.ID = lo_profile.ID AndAlso p.Name = lo_profile.Name)

        lo_profile.Name = lo_profile.Name & " renamed"
        lo_profile.CommitChanges()
        Dim lo_listed = DataSource.GetProfiles().Where(Function(p) p.ID = lo_profile.ID).ToList()
        Assert.Single(lo_listed)
        Assert.Equal(lo_profile.Name, lo_listed(0).Name)
    End Sub

    <Fact>
    Public Sub MemberOfCriteriaArePickedSavedAndDeletedWithTheProfile()
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()
        Dim lo_category As New Category("Criterion " & ls_tag, Nothing, 10)
        lo_store.AddNewCategoryTransaction(lo_category, Nothing)
        lo_store.CommitTransactions()
        Dim lo_profile As New Profile("Profile " & ls_tag)
        lo_profile.CommitChanges()
        Try
            Using lo_picker As New frmSelectCategories(lo_profile, True, False)
                lo_picker.Show()
                Dim lo_tree = CType(lo_picker.Controls.Find("tvCategories", True).Single(), System.Windows.Forms.TreeView)
                lo_tree.Nodes.Find(lo_category.ID.ToString, True).Single().Checked = True
                DataSource.UpdateProfileCritera(lo_profile, lo_picker.NodesCheckedByCategoryID, True)
            End Using
            Assert.Equal({lo_category.ID}, DataSource.GetProfileMemberships(lo_profile, True).ToArray())
            Assert.Empty(DataSource.GetProfileMemberships(lo_profile, False))
            Assert.Equal(1, DataSource.CountProfilesThatIncludeAnyCategoryIn(New List(Of Category) From {lo_category}))

            DataSource.DeleteProfile(lo_profile)
            Assert.DoesNotContain(DataSource.GetProfiles(), Function(p) p.ID = lo_profile.ID)
            Assert.Equal(0, DataSource.CountProfilesThatIncludeAnyCategoryIn(New List(Of Category) From {lo_category}))
        Finally
            lo_store.AddDeleteCategoryTransaction(lo_category)
            lo_store.CommitTransactions()
        End Try
    End Sub

End Class
