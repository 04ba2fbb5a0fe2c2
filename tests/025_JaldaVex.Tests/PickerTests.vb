' Exercises the two select pickers through their host events. Each test commits the categories or
' profiles it needs, raises the event, and picks an item in the window that opens. It then reads
' the picked ID from the event message's returnstring. The category test drives the window with a
' Windows Forms timer; the profile test uses queued User steps and also checks which profiles are
' offered for a contact. Finally blocks delete everything that was created.
Imports System.Windows.Forms

''' <summary>
''' The select pickers as the host raises them: an "xmlevent.prof_select_cat_&lt;level&gt;" event opens
''' the category manager in select mode, "xmlevent.prof_select_pro_&lt;level&gt;" the profile manager, and the
''' category or profile picked goes back to the calling object's returnstring in the event's data.
''' </summary>
Public Class PickerTests

    <Fact>
    Public Sub CategoryPickerWritesThePickedCategoryToTheCallersReturnString()
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()
        Dim lo_category As New Category("Pick " & ls_tag, Nothing, 10)
        lo_store.AddNewCategoryTransaction(lo_category, Nothing)
        lo_store.CommitTransactions()
        Try
            ' The event ID ends in "contact", the level the picker works for, and begins with the
            ' calling object, whose returnstring receives the result.
            Dim ls_eventID = "w_sheet_list_contact.dw_criteria.xmlevent.prof_select_cat_contact"
            Dim lo_message As New WeldaVan.XmlApi.EventMessage()
            lo_message.ClearData()
            lo_message.SetEventID(ls_eventID)

            ' A Windows Forms timer ticks on the UI thread every 100 ms and keeps ticking while
            ' the manager's modal loop runs. This lets it act on the picker once that window is
            ' shown.
            Dim lo_user As New Timer With {.Interval = 100}
            AddHandler lo_user.Tick, Sub()
                                         Dim lo_picker = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.Name = "frmCategoriesManager")
                                         If lo_picker Is Nothing Then Return
                                         ' Stops before acting, so the selection and the click
                                         ' happen only once.
                                         lo_user.Stop()
                                         Dim lo_tree = CType(lo_picker.Controls.Find("tvCategories", True).Single(), TreeView)
                                         lo_tree.SelectedNode = lo_tree.Nodes.Find(lo_category.ID.ToString, True).Single()
                                         ' Closing the manager in select mode takes the selected
                                         ' node as the pick.
                                         CType(lo_picker.Controls.Find("btnClose", True).Single(), Button).PerformClick()
                                     End Sub
            lo_user.Start()
            Call New JaldaVex.Plugin().processevent(ls_eventID)
            ' Disposed once the event has returned, so the timer cannot fire in later tests.
            lo_user.Dispose()

            ' The picked category's ID is expected as a decimal string.
            Assert.Equal(CStr(lo_category.ID), lo_message.GetDataValueString("w_sheet_list_contact.dw_criteria.returnstring"))
        Finally
            lo_store.AddDeleteCategoryTransaction(lo_category)
            lo_store.CommitTransactions()
        End Try
    End Sub

    <Fact>
    Public Sub ProfilePickerOffersTheProfilesOfTheLevelAndWritesThePickedOneToTheReturnString()
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()
        ' Member-of criteria: a sub category of a tree for campaigns only, and a tree for companies.
        Dim lo_campaigns As New Category("Campaigns " & ls_tag, Nothing, 10)
        ' Turning off all six levels in this list leaves Campaigns and its sub category Spring out
        ' of the contact picker.
        For Each ls_level In {"COMPANY", "DIVISION", "CONTACT", "LEAD", "PROBLEM", "CAMPAIGNACTIVITY"}
            lo_campaigns.UpdateValidLevel(ls_level, False)
        Next
        ' Spring is a child of Campaigns and is committed with Campaigns as its parent.
        Dim lo_spring As New Category("Spring " & ls_tag, lo_campaigns, 10)
        Dim lo_firms As New Category("Firms " & ls_tag, Nothing, 20)
        ' Firms keeps COMPANY but loses CONTACT and DIVISION.
        lo_firms.UpdateValidLevel("CONTACT", False)
        lo_firms.UpdateValidLevel("DIVISION", False)
        lo_store.AddNewCategoryTransaction(lo_campaigns, Nothing)
        lo_store.AddNewCategoryTransaction(lo_spring, lo_campaigns)
        lo_store.AddNewCategoryTransaction(lo_firms, Nothing)
        ' Called for the two roots whose valid levels were changed above, before the commit.
        lo_store.HaveAlteredValidLevelsOn(lo_campaigns)
        lo_store.HaveAlteredValidLevelsOn(lo_firms)
        lo_store.CommitTransactions()
        Dim lo_springBuyers As New Profile("Spring buyers " & ls_tag), lo_firmsProfile As New Profile("Firms " & ls_tag), lo_anyone As New Profile("Anyone " & ls_tag)
        Dim lo_db = WeldaVan.App.SharedInstance.GetConnectionFactory().GetConnectionManager()
        For Each lo_profile In {lo_springBuyers, lo_firmsProfile, lo_anyone}
            ' Each profile is committed so that it has an ID for the criteria rows below.
            lo_profile.CommitChanges()
        Next
        ' Spring buyers depends on Spring and Firms on Firms, both with member 1; Anyone has no
        ' criteria at all.
        lo_db.ExecuteNonQuery("insert into dba.profilingprofilecriteria (catid, proid, member) values (?, ?, 1), (?, ?, 1)", lo_spring.ID, lo_springBuyers.ID, lo_firms.ID, lo_firmsProfile.ID)
        Try
            Dim ls_eventID = "w_sheet_list_contact.dw_criteria.xmlevent.prof_select_pro_contact"
            Dim lo_message As New WeldaVan.XmlApi.EventMessage()
            lo_message.ClearData()
            lo_message.SetEventID(ls_eventID)
            Dim lo_offered As List(Of String) = Nothing
            Using lo_user As New User()
                lo_user.Then(Function()
                                 Dim lo_picker = User.Window("frmProfilesManager")
                                 If lo_picker Is Nothing Then Return False
                                 Dim lo_list = User.Find(Of ListBox)(lo_picker, "lstProfiles")
                                 ' Keeps only this run's profiles, which end in the tag, so
                                 ' profiles from other data do not affect the expected list.
                                 lo_offered = lo_list.Items.Cast(Of Profile)().Select(Function(p) p.Name).Where(Function(n) n.EndsWith(ls_tag)).ToList()
                                 lo_list.SelectedItem = lo_list.Items.Cast(Of Profile)().Single(Function(p) p.ID = lo_anyone.ID)
                                 Return User.Click(lo_picker, "Select")
                             End Function)
                lo_user.Start()
                Call New JaldaVex.Plugin().processevent(ls_eventID)
                Assert.True(lo_user.Done, lo_user.Failure)
            End Using

            ' A contact's picker offers the profiles whose criteria are valid for contacts or the levels above them.
            Assert.Equal({"Anyone " & ls_tag, "Firms " & ls_tag}, lo_offered)
            ' Anyone was selected, so its ID is written back.
            Assert.Equal(CStr(lo_anyone.ID), lo_message.GetDataValueString("w_sheet_list_contact.dw_criteria.returnstring"))
        Finally
            ' Profiles are removed first, then the two root categories that the criteria name.
            For Each lo_profile In {lo_springBuyers, lo_firmsProfile, lo_anyone}
                DataSource.DeleteProfile(lo_profile)
            Next
            lo_store.AddDeleteCategoryTransaction(lo_campaigns)
            lo_store.AddDeleteCategoryTransaction(lo_firms)
            lo_store.CommitTransactions()
        End Try
    End Sub

End Class
