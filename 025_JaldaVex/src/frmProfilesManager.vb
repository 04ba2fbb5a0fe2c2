Imports WeldaVan
Imports WeldaVan.UI

''' <summary>
''' Dialog that lists profiles and edits their category criteria. In select mode, SelectedProfileID
''' gives the caller the chosen profile, and the list can be limited to
''' io_validProfilesForLoadedLevel.
''' </summary>
Public Class frmProfilesManager

    Private Enum MembershipType
        MemberOf
        NotMemberOf
    End Enum

    '*** Instance Variables ***'
    Private io_selectedProfile As Profile
    ''' <summary>
    ''' io_validProfilesForLoadedLevel holds the same Profile instances as this list. That is why a
    ''' delete or rename through io_selectedProfile reaches both.
    ''' </summary>
    Private io_allProfiles As List(Of Profile)
    Private io_validProfilesForLoadedLevel As List(Of Profile)

    Private ib_inSelectMode As Boolean
    ''' <summary>
    ''' Empty when the caller gives no level. The valid list is only built in select mode.
    ''' </summary>
    Private is_loadingForLevel As String


    '*** Ctor ***'
    Sub New(ByVal ab_loadInSelectMode As Boolean, Optional ByVal as_loadingForLevel As String = "")

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ib_inSelectMode = ab_loadInSelectMode
        io_selectedProfile = Nothing
        is_loadingForLevel = as_loadingForLevel
    End Sub

    '*** Public Entry Point to Form ***'
    Public ReadOnly Property SelectedProfileID As Integer
        Get
            ' Returns -1 when no profile is selected, for example after a Cancel with an empty
            ' list.
            If io_selectedProfile Is Nothing Then
                Return -1
            Else
                Return io_selectedProfile.ID
            End If
        End Get
    End Property

    '*** Form Load ***'
    Private Sub frmProfilesManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Set Title
            Me.Text = My.Application.Info.Title

            'Set instance variables
            io_allProfiles = New List(Of Profile)
            io_selectedProfile = Nothing

            'Load Profiles
            loadProfiles()

            'Determine valid profiles based on the loading level.
            io_validProfilesForLoadedLevel = New List(Of Profile)
            ' Outside select mode the valid list stays empty. It is only read while in select mode
            ' with optOnlyShowValidLevels checked.
            If ib_inSelectMode Then
                loadValidLevelsList()
            End If

            'Set Display Members
            Me.lstMemberOf.DisplayMember = "Value"
            ' Both criteria lists hold KeyValuePair(Of Integer, String) items: the key is the
            ' category ID and the value is the full path shown.
            Me.lstNotMemberOf.DisplayMember = "Value"

            'If readonly mode then can't add/delete/edit anything
            If Not Globals.CanUpdateSystem() Then
                Me.btnAddEditMembersOf.Enabled = False
                Me.btnAddEditNotMemberOf.Enabled = False
                Me.btnDeleteProfile.Enabled = False
                ' updateGUI never re-enables btnNewProfile, so it stays disabled for the life of
                ' the form.
                Me.btnNewProfile.Enabled = False
                Me.btnRenameProfile.Enabled = False
            End If

            'If in select mode then show select button
            If ib_inSelectMode Then
                Me.btnClose.Text = "Select"
                Me.optOnlyShowValidLevels.Visible = True
                ' This must run after loadValidLevelsList. The checkbox starts unchecked, so
                ' setting it raises CheckedChanged, which rebuilds the list from
                ' io_validProfilesForLoadedLevel.
                Me.optOnlyShowValidLevels.Checked = True
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    '*** Form Control Event Handlers ***'
    Private Sub txtProfileFilter_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtProfileFilter.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                filterProfilesList(Me.txtProfileFilter.Text)
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Re-filters on every keystroke. Enter in KeyDown only repeats the same filter.
    ''' </summary>
    Private Sub txtProfileFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProfileFilter.TextChanged
        Try
            filterProfilesList(Me.txtProfileFilter.Text)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub lblClearFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblClearFilter.Click
        Try
            clearProfilesListFilter()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub lstMemberOf_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstMemberOf.MouseDoubleClick
        Try
            editMembershipsForSelectedProfile(MembershipType.MemberOf)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub btnAddEditMembersOf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddEditMembersOf.Click
        Try
            editMembershipsForSelectedProfile(MembershipType.MemberOf)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub lstNotMemberOf_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstNotMemberOf.MouseDoubleClick
        Try
            editMembershipsForSelectedProfile(MembershipType.NotMemberOf)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub btnAddEditNotMemberOf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddEditNotMemberOf.Click
        Try
            editMembershipsForSelectedProfile(MembershipType.NotMemberOf)
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub lstProfiles_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstProfiles.MouseDoubleClick
        Try
            ' Double-click confirms only in select mode and only with a profile selected.
            ' Otherwise it does nothing.
            If ib_inSelectMode AndAlso Not io_selectedProfile Is Nothing Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub lstProfiles_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstProfiles.SelectedIndexChanged
        Try
            'Update Select Profile
            If Me.lstProfiles.SelectedIndex < 0 Then
                io_selectedProfile = Nothing
            Else
                ' Every item in lstProfiles must be a Profile, or this cast throws.
                io_selectedProfile = DirectCast(Me.lstProfiles.SelectedItem, Profile)
            End If

            'Update Profile Information 
            updateProfileInformation()
            updateGUI()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    Private Sub updateGUI()
        If ((Me.lstProfiles.SelectedIndex < 0) Or (Not Globals.CanUpdateSystem())) Then
            Me.pnlMemberOf.Enabled = False
            Me.pnlNotMemberOf.Enabled = False
            Me.btnDeleteProfile.Enabled = False
            Me.btnRenameProfile.Enabled = False
        Else
            Me.pnlMemberOf.Enabled = True
            Me.pnlNotMemberOf.Enabled = True
            Me.btnDeleteProfile.Enabled = True
            Me.btnRenameProfile.Enabled = True
        End If
    End Sub

    Private Sub btnNewProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewProfile.Click
        Try
            createNewProfile()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnRenameProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRenameProfile.Click
        Try
            renameSelectedProfile()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnDeleteProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteProfile.Click
        Try
            deleteSelectedProfile()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
    
    '*** Form Utility Code ***'
    Private Sub loadProfiles()
        'Reset
        io_selectedProfile = Nothing

        'Set list box readers
        Me.lstProfiles.DisplayMember = "Name"

        'Read profiles and add to list
        For Each profile As Profile In DataSource.GetProfiles
            ' io_allProfiles is only appended to, so this must run once, right after Load creates
            ' a fresh list.
            io_allProfiles.Add(profile)
            Me.lstProfiles.Items.Add(profile)
        Next

        'Select first one if it exists
        If Me.lstProfiles.Items.Count > 0 Then
            ' Setting SelectedIndex raises SelectedIndexChanged, which sets io_selectedProfile and
            ' fills the details.
            Me.lstProfiles.SelectedIndex = 0
        Else
            Me.lstProfiles.SelectedIndex = -1
        End If

        'Update profile critereon - this populates the display
        updateProfileInformation()


        updateGUI()
    End Sub

    ''' <summary>
    ''' Fills io_validProfilesForLoadedLevel with the profiles in io_allProfiles that pass the check
    ''' against is_loadingForLevel. A profile is kept unless one of its member-of categories leads
    ''' to catlevels and none of those catlevels is this level or one above it.
    ''' </summary>
    Private Sub loadValidLevelsList()
        'Only want to determine valid items for the new profile level
        'THESE ARE ALL ABOUT EVENTS, WE KNOW WHAT RECORDS THEY ARE (USING THE OVERRIDES ON THE INTERFACE) WE WANT TO SHOW PROFILES THAT
        'MATCH THAT EVENTS PARENT OF THAT EVENT TYPE

        'If any profile can view a member that isn't an attorney then ... we should show that profile
        'If any profile can view a member that is an attorney ... show any profile that has attorney

        Dim lds_levelsForTable As DataWindow.DataStore = New DataWindow.DataStore("profiling_levels_for_cat", Globals.IMPLEMENTATION_LIBRARY, App.SharedInstance)

        Try

            'Get the catlevels of this level and everything above it in the hierarchy
            Dim li_givenLevelCategoryID As Integer
            Dim la_levelsForThisAndAbove As List(Of String) = New List(Of String)
            ' The objecttype values below are upper-cased and trimmed before Contains, which is
            ' case-sensitive, so these keys only match if they are in that same form.
            la_levelsForThisAndAbove.AddRange(Globals.GetCategoryLevelsForThisAndAbove(is_loadingForLevel).Keys.ToList)

            'New list of valid profiles
            io_validProfilesForLoadedLevel = New List(Of Profile)

            If Me.io_allProfiles Is Nothing Then Return

            For Each profile As Profile In io_allProfiles
                ' A profile with no member-of categories never enters the inner loop, so it always
                ' counts as valid.
                Dim lb_profileIsValid As Boolean = True 'Assumes yes until we can prove it is not

                'Get the membership criterion for this start node, a level node should only have one membership
                For Each li_startID As Integer In DataSource.GetProfileMemberships(profile, True)

                    'For every starting node - we should use the highest level assumed membership within the catgory tree
                    'this will give us the highest level category in the case of multiple same levels are at different branches nodes
                    '... User is searching for events of CatLevel X, this CatLevel is matching against a member
                    '... However, a member may have multiple same category types but they are in different trees"
                    '... We only want to use the highest level node of the member in order to determine access to that level
                    Using lds_assumedMemberships As DataWindow.DataStore = New DataWindow.DataStore("profiling_assumed_memberships", Globals.IMPLEMENTATION_LIBRARY, App.SharedInstance)

                        'Order things such so that higher sequence numbers are at the beginning of the list
                        lds_assumedMemberships.SetSort("reverse_depthlevel desc")
                        ' Rows come back sorted by reverse_depthlevel descending, so the loop
                        ' below meets the highest nodes first.
                        lds_assumedMemberships.Retrieve(li_startID.ToString)
                        li_givenLevelCategoryID = -1 'assume no membership
                        If lds_assumedMemberships.RowCount < 1 Then
                            ' No assumed memberships means the start category is itself the top
                            ' node, so it is used as it is.
                            li_givenLevelCategoryID = li_startID 'No other assumed memberships - at toplevel
                        Else
                            'Highest node will be the lowest sequence order ... we sorted it above
                            For i As Integer = 1 To lds_assumedMemberships.RowCount
                                ' A row whose parentid is empty or parses to zero or less counts
                                ' as a root. The TryParse on parentid also writes into
                                ' li_givenLevelCategoryID, and the catid parse that follows
                                ' overwrites it. For example, with start 45 and rows (catid 7,
                                ' parentid "") and (catid 20, parentid 7), 7 is chosen.
                                If String.IsNullOrEmpty(lds_assumedMemberships.GetItem(i, "parentid")) OrElse (Integer.TryParse(lds_assumedMemberships.GetItem(i, "parentid"), li_givenLevelCategoryID) AndAlso li_givenLevelCategoryID <= 0) Then
                                    'Top most one .. make this the membership
                                    If Integer.TryParse(lds_assumedMemberships.GetItem(i, "catid"), li_givenLevelCategoryID) Then
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        'From that level of the hierarchy - Go back up the heirarchy until a catlevel is found
                        lds_levelsForTable.Retrieve(li_givenLevelCategoryID.ToString)
                        ' If the chosen category has no catlevel rows, lb_profileIsValid keeps its
                        ' current value, which is True at this point.
                        If lds_levelsForTable.RowCount > 0 Then
                            'Only one catlevel per objecttype AND in this case per levelsfortable as well
                            lb_profileIsValid = False
                            For i As Integer = 1 To lds_levelsForTable.RowCount
                                ' One matching catlevel is enough to make this membership valid.
                                If la_levelsForThisAndAbove.Contains(lds_levelsForTable.GetItem(i, "objecttype").ToUpper.Trim) Then
                                    'Profile can view this thing
                                    lb_profileIsValid = True
                                    Exit For
                                End If
                            Next
                        End If

                        'If we already know that the profile can not be used ... then don't bother checking the rest of the memberships
                        If lb_profileIsValid = False Then
                            ' Every membership must pass. The first failure rejects the whole
                            ' profile and skips its remaining memberships.
                            Exit For
                        End If
                    End Using

                Next

                'Append this profile to the list of valid profiles for the loaded level
                If lb_profileIsValid Then
                    io_validProfilesForLoadedLevel.Add(profile)
                End If

            Next profile
        Finally
            ' lds_levelsForTable is created before the Try and is shared by all profiles, so it is
            ' disposed here even if a retrieve throws.
            If Not lds_levelsForTable Is Nothing Then lds_levelsForTable.Dispose()
        End Try
    End Sub
    
    ''' <summary>
    ''' Rebuilds lstProfiles from the restricted list or the full list and keeps names that contain
    ''' the filter text, ignoring case.
    ''' </summary>
    Private Sub filterProfilesList(ByVal as_filterText As String)
        'Reset
        Me.lstProfiles.Items.Clear()

        If Me.ib_inSelectMode AndAlso Me.optOnlyShowValidLevels.Checked Then
            'Reload with filter and restricted access
            For Each profile As Profile In Me.io_validProfilesForLoadedLevel.FindAll(Function(p) p.Name.Trim.ToLower Like "*" & Me.txtProfileFilter.Text.Trim.ToLower & "*")
                Me.lstProfiles.Items.Add(profile)
            Next
        Else
            'Reload with filter and no access restrictions
            For Each profile As Profile In Me.io_allProfiles.FindAll(Function(p) p.Name.Trim.ToLower Like "*" & Me.txtProfileFilter.Text.Trim.ToLower & "*")
                Me.lstProfiles.Items.Add(profile)
            Next
        End If

        'Select first one if it exists
        If Me.lstProfiles.Items.Count > 0 Then
            Me.lstProfiles.SelectedIndex = 0
        Else
            ' An empty result raises no selection change, so the selection and details are reset
            ' here by hand.
            io_selectedProfile = Nothing
            Me.updateProfileInformation()
        End If
    End Sub

    Private Sub clearProfilesListFilter()
        'Reset
        Me.lstProfiles.Items.Clear()

        'Reload with filter
        If Me.ib_inSelectMode AndAlso Me.optOnlyShowValidLevels.Checked Then
            'Show only the access profiles -- nothing lower in the hierarchy
            For Each profile As Profile In Me.io_validProfilesForLoadedLevel
                Me.lstProfiles.Items.Add(profile)
            Next
        Else
            For Each profile As Profile In io_allProfiles
                Me.lstProfiles.Items.Add(profile)
            Next
        End If

        'Select first one if it exists
        If Me.lstProfiles.Items.Count > 0 Then
            Me.lstProfiles.SelectedIndex = 0
        End If

        'Clear filter
        Me.txtProfileFilter.Text = ""
    End Sub

    Private Sub editMembershipsForSelectedProfile(ByVal ao_membershipType As MembershipType)
        'Early bail criterion
        Dim lfrm_categorySelect As frmSelectCategories = Nothing
        ' Without a selected profile there is nothing to edit.
        If io_selectedProfile Is Nothing Then Exit Sub


        '*** Memberof Critereon ***'
        Dim lb_memberOf As Boolean
        Dim lk_categoryToSelect As KeyValuePair(Of Integer, String)
        If ao_membershipType = MembershipType.MemberOf Then
            lfrm_categorySelect = New frmSelectCategories(io_selectedProfile, True, False)
            lb_memberOf = True

            'Highlight the top level if it exists
            If Me.lstMemberOf.SelectedIndex >= 0 Then
                ' The selected row's category ID is passed on so the selection dialog opens at
                ' that category.
                lk_categoryToSelect = DirectCast(Me.lstMemberOf.SelectedItem, KeyValuePair(Of Integer, String))
                lfrm_categorySelect.FindAndSelectCategoryOnLoad(lk_categoryToSelect.Key)
            End If


            '*** Not Memberof Critereon ***'
        ElseIf ao_membershipType = MembershipType.NotMemberOf Then
            lfrm_categorySelect = New frmSelectCategories(io_selectedProfile, False, True)
            lb_memberOf = False

            'Highlight the top level if it exists
            If Me.lstNotMemberOf.SelectedIndex >= 0 Then
                lk_categoryToSelect = DirectCast(Me.lstNotMemberOf.SelectedItem, KeyValuePair(Of Integer, String))
                lfrm_categorySelect.FindAndSelectCategoryOnLoad(lk_categoryToSelect.Key)
            End If
        End If

        'Exit Check
        If lfrm_categorySelect Is Nothing Then Exit Sub

        If lfrm_categorySelect.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' lb_memberOf decides whether the member-of or the not-member-of criteria are
            ' replaced.
            DataSource.UpdateProfileCritera(io_selectedProfile, lfrm_categorySelect.NodesCheckedByCategoryID, lb_memberOf)
            updateProfileInformation()
        End If

        'Dispose Form
        lfrm_categorySelect.Dispose()

    End Sub
    ''' <summary>
    ''' Clears the name and both criteria lists first, so a missing selection leaves the panel
    ''' blank.
    ''' </summary>
    Private Sub updateProfileInformation()
        'Reset
        Me.lblProfileName.Text = ""
        Me.lstMemberOf.Items.Clear()
        Me.lstNotMemberOf.Items.Clear()

        'Early Bail Criterion
        If io_selectedProfile Is Nothing Then Exit Sub

        'Update Display
        Me.lblProfileName.Text = io_selectedProfile.Name

        'MemberOf Criteria
        For Each category As Integer In DataSource.GetProfileMemberships(io_selectedProfile, True)
            Me.lstMemberOf.Items.Add(New KeyValuePair(Of Integer, String)(category, DataSource.getFullPathName(category)))
        Next

        'NotMemberOf Criteria
        For Each category As Integer In DataSource.GetProfileMemberships(io_selectedProfile, False)
            Me.lstNotMemberOf.Items.Add(New KeyValuePair(Of Integer, String)(category, DataSource.getFullPathName(category)))
        Next

        'Refresh
        Me.gbProfileInfo.Refresh()

        
    End Sub

    Private Sub createNewProfile()
        Using linput_name As New frmInputBox(True, "Profile must have a name. Please edit and try again.", "")
            If linput_name.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' A name made only of spaces is rejected, and saved names are always trimmed.
                If Not String.IsNullOrEmpty(linput_name.InputEntered.Trim) Then
                    Dim lprofile_new As New Profile(linput_name.InputEntered.Trim)
                    lprofile_new.CommitChanges()
                    ' The new profile is added to io_allProfiles only, so the last row is the new
                    ' profile only when the unrestricted list is shown.
                    io_allProfiles.Add(lprofile_new)
                    clearProfilesListFilter() 'Ensures filter set to empty
                    Me.lstProfiles.Refresh()
                    ' With an empty list this sets -1, which is allowed.
                    Me.lstProfiles.SelectedIndex = Me.lstProfiles.Items.Count - 1
                End If
            End If
        End Using
    End Sub

    Private Sub renameSelectedProfile()
        If io_selectedProfile Is Nothing Then Exit Sub

        Using linput_name As New frmInputBox(True, "Profile must have a name. Please edit and try again.", io_selectedProfile.Name)
            If linput_name.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If Not String.IsNullOrEmpty(linput_name.InputEntered.Trim) Then
                    ' The rename changes the shared instance, so both lists show the new name
                    ' after the rebuild.
                    io_selectedProfile.Name = linput_name.InputEntered.Trim
                    io_selectedProfile.CommitChanges()
                    clearProfilesListFilter() 'Ensures filter set to empty
                End If
            End If
        End Using
    End Sub

    Private Sub deleteSelectedProfile()
        If io_selectedProfile Is Nothing Then Exit Sub

        ' The default button is No, so pressing Enter does not delete.
        If MessageBox.Show("Are you sure you wish to delete the profile: " & io_selectedProfile.Name & "?", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            DataSource.DeleteProfile(io_selectedProfile)
            io_allProfiles.Remove(io_selectedProfile)
            ' List.Remove returns False when the item is absent. Outside select mode the valid
            ' list is empty and nothing happens.
            io_validProfilesForLoadedLevel.Remove(io_selectedProfile)

            clearProfilesListFilter()
            If Me.lstProfiles.Items.Count > 0 Then
                Me.lstProfiles.SelectedIndex = 0
            Else
                Me.lstProfiles.SelectedIndex = -1
            End If

            updateProfileInformation()
            updateGUI()
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        'ESC is more than just cancel ... and when double clicking a key is generated ???
        If keyData = Keys.Escape Then
            ' btnClose is the CancelButton and carries DialogResult.OK. Escape sets Cancel here
            ' before closing.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub optOnlyShowValidLevels_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOnlyShowValidLevels.CheckedChanged
        Try
            Me.clearProfilesListFilter()
            Me.lstProfiles.Refresh()
            ' With an empty list this sets -1, which clears the selection.
            Me.lstProfiles.SelectedIndex = Me.lstProfiles.Items.Count - 1 ' select the bottom most item, more likely that is the one we want
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub lstProfiles_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstProfiles.KeyDown
        '*** Added Feature to allow quick delete from list of the profile *** '
        Try
            ' Delete and F2 work as shortcuts for the Delete and Rename buttons, both of which
            ' need a selected profile.
            If e.KeyCode = Keys.Delete AndAlso io_selectedProfile IsNot Nothing AndAlso Globals.CanUpdateSystem() Then
                deleteSelectedProfile()
            ElseIf e.KeyCode = Keys.F2 AndAlso io_selectedProfile IsNot Nothing AndAlso Globals.CanUpdateSystem() Then
                renameSelectedProfile()
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub frmProfilesManager_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        'Put focus to the filter box (since guys don't like searchlist to have focus until they tab into it)
        Try
            ' Focus is set in Shown, not Load, because the form is not visible yet during Load.
            Me.txtProfileFilter.Focus()
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
