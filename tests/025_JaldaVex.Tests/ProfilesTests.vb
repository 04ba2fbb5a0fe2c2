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

End Class
