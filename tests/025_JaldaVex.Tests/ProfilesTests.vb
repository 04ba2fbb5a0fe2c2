' Drives the profile manager the way the host's menu opens it. One test covers a full create,
' criterion, rename and delete cycle, recording what the form and the data source show at each
' stage. The other signs in without roles and checks that the Delete key asks no question. Input
' boxes and pickers are reached by searching the open forms. Steps that open a modal window do so
' through BeginInvoke, so the step returns first and a later step can act on that window.
Imports System.Windows.Forms

''' <summary>
''' Managing profiles in the profile manager as the host opens it (menu m_master.m_manageprofiles): a profile is
''' created and named, given a member-of criterion picked on the category tree, renamed, and deleted with its criteria.
''' </summary>
Public Class ProfilesTests

    ''' <summary>
    ''' The visible input box, or Nothing while none is shown.
    ''' </summary>
    Private Shared Function InputBox() As frmInputBox
        Return Application.OpenForms.OfType(Of frmInputBox)().FirstOrDefault(Function(f) f.Visible)
    End Function

    ''' <summary>Types the text into the open input box and clicks OK.</summary>
    Private Shared Function Enter(as_text As String) As Boolean
        ' Returns False while the box has not opened yet.
        Dim lo_box = InputBox()
        If lo_box Is Nothing Then Return False
        ' Single assumes the input box holds exactly one TextBox.
        lo_box.Controls.OfType(Of TextBox)().Single().Text = as_text
        Return User.Click(lo_box, "OK")
    End Function

    <Fact>
    Public Sub ProfileIsCreatedGivenAMemberOfCriterionRenamedAndDeletedInTheProfileManager()
        TestApp.Create()
        Dim ls_tag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim lo_store As New TransactionStore()
        Dim lo_category As New Category("Criterion " & ls_tag, Nothing, 10)
        lo_store.AddNewCategoryTransaction(lo_category, Nothing)
        lo_store.CommitTransactions()
        Dim lo_form As Form = Nothing
        Dim lo_profile As Profile = Nothing
        Dim lo_seen As New List(Of Object)

        Try
            Using lo_user As New User()
                lo_user.Then(Function()
                                 lo_form = User.Window("frmProfilesManager")
                                 If lo_form Is Nothing Then Return False
                                 ' Clicking New opens the input box for the name.
                                 Return User.Click(lo_form, "New")
                             End Function) _
                       .Then(Function() Enter("Profile " & ls_tag)) _
                       .Then(Function()
                                 ' While the input box is still open, the OK click has not
                                 ' finished; the step waits.
                                 If InputBox() IsNot Nothing Then Return False
                                 lo_profile = CType(User.Find(Of ListBox)(lo_form, "lstProfiles").SelectedItem, Profile)
                                 ' The name is read back from the data source to show that the
                                 ' profile was saved, not just listed.
                                 lo_seen.Add(DataSource.GetProfiles().Single(Function(p) p.ID = lo_profile.ID).Name)
                                 ' Queued so that the step returns before the modal category
                                 ' picker blocks the UI thread.
                                 lo_form.BeginInvoke(New Action(AddressOf User.Find(Of Button)(lo_form, "btnAddEditMembersOf").PerformClick))
                                 Return True
                             End Function) _
                       .Then(Function()
                                 Dim lo_picker = Application.OpenForms.OfType(Of frmSelectCategories)().FirstOrDefault(Function(f) f.Visible)
                                 If lo_picker Is Nothing Then Return False
                                 ' Checks the node keyed by the category's ID.
                                 User.Find(Of TreeView)(lo_picker, "tvCategories").Nodes.Find(lo_category.ID.ToString, True).Single().Checked = True
                                 Return User.Click(lo_picker, "OK")
                             End Function) _
                       .Then(Function()
                                 ' Waits until the picker has closed and its choice has been
                                 ' applied to the form.
                                 If Application.OpenForms.OfType(Of frmSelectCategories)().Any() Then Return False
                                 ' The list holds pairs of category ID and name; only the names
                                 ' are kept.
                                 lo_seen.Add(User.Find(Of ListBox)(lo_form, "lstMemberOf").Items.Cast(Of KeyValuePair(Of Integer, String))().Select(Function(k) k.Value).ToList())
                                 ' These are category IDs, hence the List(Of Integer) expected
                                 ' below.
                                 lo_seen.Add(DataSource.GetProfileMemberships(lo_profile, True).ToList())
                                 Return User.Click(lo_form, "Rename")
                             End Function) _
                       .Then(Function() Enter("Profile " & ls_tag & " renamed")) _
                       .Then(Function()
                                 If InputBox() IsNot Nothing Then Return False
                                 lo_seen.Add(DataSource.GetProfiles().Single(Function(p) p.ID = lo_profile.ID).Name)
                                 ' The list is rebuilt after the rename with its first profile selected: pick ours again.
                                 Dim lo_list = User.Find(Of ListBox)(lo_form, "lstProfiles")
                                 lo_list.SelectedItem = lo_list.Items.Cast(Of Profile)().Single(Function(p) p.ID = lo_profile.ID)
                                 Return User.Click(lo_form, "Delete")
                             End Function) _
                       .Then(lo_user.Answer("Yes")) _
                       .Then(Function()
                                 ' Waits until the delete question has been answered and closed.
                                 If Application.OpenForms.Cast(Of Form)().Any(Function(f) f.GetType().Name = "MessageBoxForm") Then Return False
                                 Return User.Click(lo_form, "Close")
                             End Function)
                lo_user.Start()
                Call New JaldaVex.Plugin().processevent("m_master.m_manageprofiles.clicked.before")
                Assert.Null(lo_user.Failure)
                Assert.True(lo_user.Done)
            End Using

            ' Trace: the created name, the criterion's name in the list, its ID in the data
            ' source, then the new name after the rename.
            Assert.Equal(New Object() {"Profile " & ls_tag, New List(Of String) From {"Criterion " & ls_tag},
                                       New List(Of Integer) From {lo_category.ID}, "Profile " & ls_tag & " renamed"}, lo_seen.ToArray())
            ' After Delete, the profile must be gone from the data source and no profile may refer
            ' to the category any longer.
            Assert.DoesNotContain(DataSource.GetProfiles(), Function(p) p.ID = lo_profile.ID)
            Assert.Equal(0, DataSource.CountProfilesThatIncludeAnyCategoryIn(New List(Of Category) From {lo_category}))
        Finally
            ' Deletes the profile only if it is still there, since a passing run has already
            ' removed it.
            If lo_profile IsNot Nothing AndAlso DataSource.GetProfiles().Any(Function(p) p.ID = lo_profile.ID) Then DataSource.DeleteProfile(lo_profile)
            lo_store.AddDeleteCategoryTransaction(lo_category)
            lo_store.CommitTransactions()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutUpdateRightsTheDeleteKeyInTheListLeavesTheProfile()
        TestApp.Create()
        ' The tag keeps the profile's name unique to this run.
        Dim lo_profile As New Profile("Kept " & Guid.NewGuid.ToString("N").Substring(0, 8))
        lo_profile.CommitChanges()
        Dim lb_pressed As Boolean = False
        Dim lo_asked As New List(Of Boolean)
        Try
            Using lo_user As New User()
                ' Signed in without the administrator role: the manager opens read-only.
                WeldaVan.App.SharedInstance.SetLoginData(New WeldaVan.STS.ClientInfo With {.Name = "dba", .AccessToken = "", .InsiderRoles = {}})
                lo_user.Then(Function()
                                 Dim lo_form = User.Window("frmProfilesManager")
                                 If lo_form Is Nothing Then Return False
                                 Dim lo_list = User.Find(Of ListBox)(lo_form, "lstProfiles")
                                 lo_list.SelectedItem = lo_list.Items.Cast(Of Profile)().Single(Function(p) p.ID = lo_profile.ID)
                                 ' Calls the list's protected OnKeyDown through reflection, queued
                                 ' so that any modal question it raises does not block this step.
                                 lo_form.BeginInvoke(New Action(Sub() GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lo_list, {New KeyEventArgs(Keys.Delete)})))
                                 ' Queued behind the key press, so the flag turns True only after
                                 ' the key press call has been dispatched; the next step waits for
                                 ' it.
                                 lo_form.BeginInvoke(New Action(Sub() lb_pressed = True))
                                 Return True
                             End Function) _
                       .Then(Function()
                                 If Not lb_pressed Then Return False
                                 ' A delete question, if one was asked, is answered No.
                                 Dim lo_box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm")
                                 lo_asked.Add(lo_box IsNot Nothing)
                                 ' Answers No so that a wrongly asked question still leaves the
                                 ' profile in place.
                                 If lo_box IsNot Nothing Then Return User.Click(lo_box, "No")
                                 Return True
                             End Function) _
                       .Then(Function() User.Click(User.Window("frmProfilesManager"), "Close"))
                lo_user.Start()
                Call New JaldaVex.Plugin().processevent("m_master.m_manageprofiles.clicked.before")
                Assert.Null(lo_user.Failure)
            End Using
            ' A single False means that the step saw no message box after the key press.
            Assert.Equal({False}, lo_asked)
        Finally
            ' Removes the test's profile whatever the outcome.
            DataSource.DeleteProfile(lo_profile)
        End Try
    End Sub

End Class
