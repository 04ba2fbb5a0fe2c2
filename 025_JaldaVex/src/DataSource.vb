' Reads and writes category-profiling data (categories, member memberships, profiles and profile
' criteria) through WeldaVan DataStore objects. Each store is built from a named data object plus
' IMPLEMENTATION_LIBRARY and App.SharedInstance, and a Using block disposes it. Reads follow one
' pattern: pass positional string arguments to Retrieve, walk the 1-based rows, and skip rows
' whose key columns are null or not integers. Writes follow the usual DataStore steps of Retrieve,
' then DeleteRow or InsertRow/SetItem, then Save. UpdateProfileCritera first calls
' GetProfileMemberships to clear a profile's existing criteria, then walks a TreeView's checked
' nodes upward to pick which category IDs to store.
Imports WeldaVan
Imports PSDataWindow = WeldaVan.DataWindow

Public Class DataSource

#Region "Category Retrieval Methods"


    ' ======================================================================================================================
    ' Description: Script determines if top selected categories for a given member
    '              using a static datawindow.
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function GetActualSelectedCategoriesForMember(ByVal ao_member As Member) As List(Of Integer)
        ' The retrieval arguments are positional strings: the member ID goes in slot 0 and the
        ' member type in slot 1.
        Dim ls_args(1) As String
        Using ldw_selectedCats As New PSDataWindow.DataStore("profiling_direct_selected_cat", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim ll_retCode As Long
            Dim li_tempCatId As Integer
            Dim lo_actualCatsSelected As New List(Of Integer)
            ls_args(0) = ao_member.MemberID
            ls_args(1) = ao_member.MemberType
            ll_retCode = ldw_selectedCats.Retrieve(ls_args)
            ' A negative Retrieve result is raised as an exception. A result of zero rows is not
            ' an error and returns an empty list.
            If ll_retCode < 0 Then Throw New Exception("Report: profiling_direct_selected_cat failed to retrieve. Error code parsed back is " & ll_retCode)
            ' DataStore rows are numbered from 1, so the loop runs 1 To RowCount. With no rows the
            ' body never runs.
            For i As Integer = 1 To ldw_selectedCats.RowCount
                ' Rows with a null or non-integer catid are skipped without notice. Duplicate IDs
                ' are kept, so a category returned twice appears twice in the list.
                If Not ldw_selectedCats.IsItemNull(i, "catid") Then
                    If Integer.TryParse(ldw_selectedCats.GetItem(i, "catid"), li_tempCatId) Then
                        lo_actualCatsSelected.Add(li_tempCatId)
                    End If
                End If
            Next
            Return lo_actualCatsSelected
        End Using
    End Function
    ' ======================================================================================================================
    ' Description: Returns the category IDs of all the categories a member is
    '              automatically assumed to be a member of.
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function GetAssumedMemberships(ai_fromSelectedCategoryID As Integer) As List(Of Integer)
        Dim ls_args(0) As String
        Using ldw_selectedCats As New PSDataWindow.DataStore("profiling_assumed_memberships", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim ll_retCode As Long
            Dim li_tempCatId As Integer
            Dim lo_assumedMemberships As New List(Of Integer)
            ' The Integer category ID is converted implicitly when stored in the String argument
            ' array, so 42 is passed as "42".
            ls_args(0) = ai_fromSelectedCategoryID
            ll_retCode = ldw_selectedCats.Retrieve(ls_args)
            If ll_retCode < 0 Then Throw New Exception("Report: profiling_assumed_memberships failed to retrieve. Error code parsed back is " & ll_retCode)
            For i As Integer = 1 To ldw_selectedCats.RowCount
                If Not ldw_selectedCats.IsItemNull(i, "catid") Then
                    If Integer.TryParse(ldw_selectedCats.GetItem(i, "catid"), li_tempCatId) Then
                        lo_assumedMemberships.Add(li_tempCatId)
                    End If
                End If
            Next
            Return lo_assumedMemberships
        End Using
    End Function


    Public Shared Function getFullPathName(ByVal ai_leafCatId As Integer) As String
        Dim ls_args(0) As String
        ' Both stores share one Using, so both are disposed together. The ancestor names come from
        ' the same data object GetAssumedMemberships uses, and the leaf's own name comes from
        ' profiling_update_category.
        Using ldw_catNamesTopDown As New PSDataWindow.DataStore("profiling_assumed_memberships", IMPLEMENTATION_LIBRARY, App.SharedInstance), ldw_leafCatName As New PSDataWindow.DataStore("profiling_update_category", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim ll_retCode As Long
            Dim lo_categoryNames As New List(Of String)
            ls_args(0) = ai_leafCatId
            ll_retCode = ldw_catNamesTopDown.Retrieve(ls_args)
            ll_retCode = ldw_leafCatName.Retrieve(ls_args)

            ' Ancestor names are kept in the order the retrieval returns them, and rows with a
            ' null name are dropped.
            For i As Integer = 1 To ldw_catNamesTopDown.RowCount
                If Not ldw_catNamesTopDown.IsItemNull(i, "name") Then
                    lo_categoryNames.Add(ldw_catNamesTopDown.GetItem(i, "name"))
                End If
            Next

            Dim ls_fullPath As String = ""
            For Each lstr_catName As String In lo_categoryNames
                ' Each ancestor name is followed by the separator. For ancestors "A" and "B" the
                ' text becomes "A --> B --> " before the leaf name is added.
                ls_fullPath += lstr_catName + " --> "
            Next
            ' The leaf name comes from row 1 and gets no trailing separator. Continuing the
            ' example with leaf "C" gives "A --> B --> C". With no ancestor rows the result is
            ' just the leaf name.
            ls_fullPath += ldw_leafCatName.GetItem(1, "name")
            Return ls_fullPath
        End Using
    End Function
    ' ======================================================================================================================
    ' Description: Updates the profileing critera for a given profile based on the checked
    '              state of the nodes that were updated.
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Sub UpdateProfileCritera(ByVal ao_profile As Profile, ByVal ao_updatedLeaveNodesByCatID As Dictionary(Of Integer, TreeNode), ByVal ab_isMember As Boolean)
        Dim ll_rowAffected As Integer
        Dim lo_updatedNodes As New Queue(Of TreeNode)
        Dim lb_categoryHasAllChecked As Boolean
        Dim lo_sequenceIDsToSaveWithProfile As New List(Of Integer)
        Dim li_memberStatus As Integer
        ' The Boolean is mapped to the 1/0 value written to the "member" column of each saved
        ' criterion.
        If ab_isMember Then
            li_memberStatus = 1
        Else
            li_memberStatus = 0
        End If
        Using ldw_profileCriteraTable As New PSDataWindow.DataStore("profiling_update_profile_critera", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            ' Delete existing criteria for the given membership status
            For Each li_catID As Integer In GetProfileMemberships(ao_profile, ab_isMember)
                ' The update store is keyed by (category ID, profile ID). Only row 1 is deleted,
                ' and Save(True) runs once per category.
                ll_rowAffected = ldw_profileCriteraTable.Retrieve(New String() {li_catID, ao_profile.ID})
                If ll_rowAffected > 0 Then
                    ldw_profileCriteraTable.DeleteRow(1)
                    ldw_profileCriteraTable.Save(True)
                End If
            Next
            ' Get all the updated leaf nodes
            For Each li_catID As Integer In ao_updatedLeaveNodesByCatID.Keys
                If ao_updatedLeaveNodesByCatID.Item(li_catID).Parent Is Nothing Then
                    lo_sequenceIDsToSaveWithProfile.Add(li_catID)
                ElseIf Not ao_updatedLeaveNodesByCatID.Item(li_catID).Parent Is Nothing AndAlso Not lo_updatedNodes.Contains(ao_updatedLeaveNodesByCatID.Item(li_catID).Parent) Then
                    lo_updatedNodes.Enqueue(ao_updatedLeaveNodesByCatID.Item(li_catID).Parent)
                End If
            Next
            ' Update Parent Node If all children are checked
            Dim lo_updatedNodesInspected As TreeNode
            Dim lo_updatedNodesInspectedTag As Category
            Dim lo_currentParentTag As Category
            ' This walks the tree upward level by level. A parent whose children are all fully
            ' checked is promoted, and the walk then looks at that parent's own parent.
            While lo_updatedNodes.Count > 0
                lo_updatedNodesInspected = lo_updatedNodes.Dequeue
                lo_updatedNodesInspectedTag = Nothing
                ' A queued node whose Tag is not a Category is dequeued and ignored, and its
                ' parent is not queued.
                lo_updatedNodesInspectedTag = TryCast(lo_updatedNodesInspected.Tag, Category)
                If Not lo_updatedNodesInspectedTag Is Nothing Then
                    lb_categoryHasAllChecked = True
                    For Each lo_node As TreeNode In lo_updatedNodesInspected.Nodes
                        ' A child counts as not fully checked if it is unchecked or if its
                        ' StateImageIndex is 2. Either case stops the scan at the first such
                        ' child.
                        If Not lo_node.Checked OrElse lo_node.StateImageIndex = 2 Then
                            lb_categoryHasAllChecked = False
                            Exit For
                        End If
                    Next
                    If lb_categoryHasAllChecked Then
                        ' Example: parent P has children A and B, both checked, and P has parent
                        ' R. P is marked checked with StateImageIndex 1, and R is queued so it can
                        ' be tested the same way.
                        If Not lo_updatedNodesInspected.Parent Is Nothing Then
                            ' Current Node has all children checked mark node and append to queue
                            lo_updatedNodesInspected.Checked = True
                            lo_updatedNodesInspected.StateImageIndex = 1
                            ' The parent is queued here without a Contains check, so a node can be
                            ' inspected more than once. The Contains guards on the save list keep
                            ' each category ID in it only once.
                            lo_updatedNodes.Enqueue(lo_updatedNodesInspected.Parent)
                        Else
                            ' Current Node has no parent, track its catID
                            If Not lo_sequenceIDsToSaveWithProfile.Contains(lo_updatedNodesInspectedTag.ID) Then lo_sequenceIDsToSaveWithProfile.Add(lo_updatedNodesInspectedTag.ID)

                        End If
                    Else ' Current Node Does not have all child nodes checked
                        ' The node is only partly checked, so each fully checked child is saved
                        ' instead. Continuing the example: if R's other child Q is unchecked, then
                        ' P (now checked with state 1) is saved rather than A and B.
                        For Each lo_childNode As TreeNode In lo_updatedNodesInspected.Nodes
                            If lo_childNode.Checked AndAlso lo_childNode.StateImageIndex <> 2 Then
                                lo_currentParentTag = Nothing
                                lo_currentParentTag = TryCast(lo_childNode.Tag, Category)
                                If Not lo_currentParentTag Is Nothing AndAlso Not lo_sequenceIDsToSaveWithProfile.Contains(lo_currentParentTag.ID) Then
                                    lo_sequenceIDsToSaveWithProfile.Add(lo_currentParentTag.ID)
                                End If
                            Else

                            End If
                        Next

                    End If

                End If
            End While
            ' Save Direct Memberships
            For Each li_memberId As Integer In lo_sequenceIDsToSaveWithProfile
                ' This is an insert-or-update. If no row exists for (category, profile), InsertRow
                ' creates row 1. Either way, row 1 then receives the category, profile and
                ' membership status before Save(True).
                ll_rowAffected = ldw_profileCriteraTable.Retrieve(New String() {li_memberId, ao_profile.ID})
                If ll_rowAffected < 1 Then ldw_profileCriteraTable.InsertRow()
                ldw_profileCriteraTable.SetItem(1, "catid", li_memberId)
                ldw_profileCriteraTable.SetItem(1, "proid", ao_profile.ID)
                ldw_profileCriteraTable.SetItem(1, "member", li_memberStatus)
                ldw_profileCriteraTable.Save(True)
            Next


        End Using
    End Sub
    ' ======================================================================================================================
    ' Description: Returns the category IDs of the criteria of a profile with the given membership status.
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function GetProfileMemberships(ByVal ao_profile As Profile, ab_existCritera As Boolean) As List(Of Integer)
        Dim ls_args(1) As String
        Using ldw_selectedCats As New PSDataWindow.DataStore("profiling_critera_for_profile", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim ll_retCode As Long
            Dim li_tempCatId As Integer
            Dim lo_criteraMemberships As New List(Of Integer)
            ls_args(0) = ao_profile.ID
            ' The membership flag is passed as "1" or "0" in the second argument slot, after the
            ' profile ID.
            If ab_existCritera Then
                ls_args(1) = 1
            Else
                ls_args(1) = 0
            End If

            ' The Retrieve result is not inspected here. Repeated category IDs are collapsed so
            ' each appears once.
            ll_retCode = ldw_selectedCats.Retrieve(ls_args)
            For i As Integer = 1 To ldw_selectedCats.RowCount
                ' The category ID column carries the joined table's prefix in this data object,
                ' unlike the plain "catid" used elsewhere.
                If Integer.TryParse(ldw_selectedCats.GetItem(i, "profilingprofilecriteria_catid"), li_tempCatId) Then
                    If Not lo_criteraMemberships.Contains(li_tempCatId) Then lo_criteraMemberships.Add(li_tempCatId)
                End If
            Next
            Return lo_criteraMemberships
        End Using
    End Function
    ' ======================================================================================================================
    ' Description: Purges a list of all possible child Categories using 3 Nesting rules
    '               	All is a Market Direct and supported 
    '               	Industrial is not a Market Direct but supported List is for which SDG do we look at
    '               	END Level is the lowest level a member can be assocaited with
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function GetChildNodes(ByVal ai_parentID As Integer, ByVal ai_maxDepth As Integer) As List(Of Category)
        ' The retrieval takes the parent category ID and the maximum depth, in that order.
        Dim ls_args(1) As String
        Using ldw_childnodes As New PSDataWindow.DataStore("profiling_get_child_categories", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim ll_retcode As Long
            Dim lb_goodNode As Boolean
            Dim li_catid, li_parentId As Integer
            Dim lstr_name As String = ""
            Dim lo_childNodes As New List(Of Category)
            Dim li_sequence As Integer

            ls_args(0) = ai_parentID
            ls_args(1) = ai_maxDepth

            ll_retcode = ldw_childnodes.Retrieve(ls_args)
            If ll_retcode < 0 Then Throw New Exception("Report: profiling_get_child_categories failed to retrieve. Error code parsed back is " & ll_retcode)
            For i As Integer = 1 To ldw_childnodes.RowCount
                ' Each row starts out valid, and any required column that is null or does not
                ' parse clears the flag. Variables from a previous row may still hold values, but
                ' they are only used when the flag stays True.
                lb_goodNode = True
                If Not ldw_childnodes.IsItemNull(i, "catid") Then
                    If Integer.TryParse(ldw_childnodes.GetItem(i, "catid"), li_catid) Then
                    Else
                        lb_goodNode = False
                    End If
                Else
                    lb_goodNode = False
                End If

                If Not ldw_childnodes.IsItemNull(i, "parentid") Then
                    If Integer.TryParse(ldw_childnodes.GetItem(i, "parentid"), li_parentId) Then
                    Else
                        lb_goodNode = False
                    End If
                Else
                    ' A null parentid becomes 0, the same parent ID RetrieveRootCategories gives
                    ' top-level categories. A parentid that is present but not an integer rejects
                    ' the row.
                    li_parentId = 0
                End If

                If Not ldw_childnodes.IsItemNull(i, "name") Then
                    lstr_name = ldw_childnodes.GetItem(i, "name")
                Else
                    lb_goodNode = False
                End If

                If Not ldw_childnodes.IsItemNull(i, "sequence") Then
                    If Integer.TryParse(ldw_childnodes.GetItem(i, "sequence"), li_sequence) Then
                    Else
                        lb_goodNode = False
                    End If
                Else
                    lb_goodNode = False
                End If
                ' Only rows with a valid catid, name and sequence become Category objects. Each
                ' one costs a further retrieval through getValidLevels, so N good rows mean N
                ' extra queries.
                If lb_goodNode Then
                    lo_childNodes.Add(New Category(li_catid, li_parentId, lstr_name, li_sequence, getValidLevels(li_catid).ToArray))
                End If
            Next
            Return lo_childNodes
        End Using
    End Function
    ' ======================================================================================================================
    ' Description: Returns any valid levels from the profilingcategorylevels
    ' ----------------------------------------------------------------------------------------------------------------------
    Private Shared Function getValidLevels(ByVal ai_catID As Integer) As List(Of String)
        Using ldw_categoryLevels As New PSDataWindow.DataStore("profiling_levels_for_cat", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim lo_validLevels As New List(Of String)
            ' The category ID is the single retrieval argument. The objecttype values are added as
            ' returned, with no null or duplicate filtering.
            ldw_categoryLevels.Retrieve(ai_catID)
            For i As Integer = 1 To ldw_categoryLevels.RowCount
                lo_validLevels.Add(ldw_categoryLevels.GetItem(i, "objecttype"))
            Next
            Return lo_validLevels
        End Using
    End Function
    ' ======================================================================================================================
    ' Description: Returns a list of all the root categories the end user specified in the 
    '              system options. This is Dynamic
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function RetrieveRootCategories(ByVal ao_validLevels() As String) As List(Of Category)
        Using ldw_rootCats As New PSDataWindow.DataStore("profiling_get_valid_top_levels", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim lo_topCategories As New List(Of Category), li_id, li_sequence As Integer
            Dim lo_alreadyAddedIDs As New List(Of Integer)
            ' The whole levels array is wrapped in an Object array so it travels as one
            ' array-valued retrieval argument. Retrieve's return value is used directly as the row
            ' count.
            Dim li_rowCount As Integer = ldw_rootCats.Retrieve(New Object() {ao_validLevels})
            For i As Integer = 1 To li_rowCount
                ' Rows whose catid does not parse are skipped, and a repeated catid keeps only its
                ' first row. A sequence that does not parse defaults to 0.
                If Integer.TryParse(ldw_rootCats.GetItem(i, "profilingcategory_catid"), li_id) AndAlso Not lo_alreadyAddedIDs.Contains(li_id) Then
                    If Not Integer.TryParse(ldw_rootCats.GetItem(i, "profilingcategory_sequence"), li_sequence) Then
                        li_sequence = 0
                    End If
                    ' Parent ID 0 marks these categories as roots. Each root's valid levels come
                    ' from a separate getValidLevels query.
                    lo_topCategories.Add(New Category(li_id, 0, ldw_rootCats.GetItem(i, "profilingcategory_name"), li_sequence, getValidLevels(li_id).ToArray))
                    lo_alreadyAddedIDs.Add(li_id)
                End If
            Next
            Return lo_topCategories
        End Using
    End Function
    ' ======================================================================================================================
    ' Description: Returns a list of all the root categories passed in by a user using an array of integers
    '              This is Static
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function RetrieveRootCategories(ByVal ao_validIds() As Integer) As List(Of Category)
        Using ldw_rootCats As New PSDataWindow.DataStore("profiling_get_specific_top_names", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim lo_topCategories As New List(Of Category), li_id, li_sequence As Integer
            Dim lo_alreadyAddedIDs As New List(Of Integer)
            ' Here the Integer array of IDs is handed straight to Retrieve, not wrapped as one
            ' argument as in the string overload.
            Dim li_rowCount As Integer = ldw_rootCats.Retrieve(ao_validIds)
            For i As Integer = 1 To li_rowCount
                ' Column names here are unprefixed, unlike the dynamic overload. Deduplication and
                ' the default sequence of 0 work the same way.
                If Integer.TryParse(ldw_rootCats.GetItem(i, "catid"), li_id) AndAlso Not lo_alreadyAddedIDs.Contains(li_id) Then
                    If Not Integer.TryParse(ldw_rootCats.GetItem(i, "sequence"), li_sequence) Then
                        li_sequence = 0
                    End If
                    lo_topCategories.Add(New Category(li_id, 0, ldw_rootCats.GetItem(i, "name"), li_sequence, getValidLevels(li_id).ToArray))
                    lo_alreadyAddedIDs.Add(li_id)
                End If
            Next
            Return lo_topCategories
        End Using
    End Function
    ' ======================================================================================================================
    ' Description: Returns the next Seqence ID in the profilingcategory table
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function GetNextCategoryID() As Integer
        ' The next key comes from the system's primary-key generator, keyed by the "table.column"
        ' name.
        Return App.SharedInstance.GetPsSystem().GetNextPrimary("profilingcategory.catid")
    End Function
#End Region
#Region "Button Methods"

    ' ======================================================================================================================
    ' Description: Remove the selected membership items from the category
    ' Parameters: ao_category - the category for which membership will be deleted
    '             ao_memberships the list of memberships that you will delete from the category
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Sub RemoveMembershipsFromCategory(ByVal ao_category As Category, ByVal ao_memberships As List(Of Member))
        Dim ls_args(2) As String, ll_retCode As Long
        ' The category check runs before the list check, so a null category throws even when the
        ' member list is empty. A null or empty list returns without touching the database.
        If ao_category Is Nothing Then Throw New ArgumentException("Category object parsed was Null")
        If ao_memberships Is Nothing OrElse ao_memberships.Count < 1 Then Exit Sub
        For Each lo_member As Member In ao_memberships
            ' A new DataStore is created and disposed for each member. The arguments are category
            ' ID, member type and member ID, in that order.
            Using ldw_membershipTable As New PSDataWindow.DataStore("profiling_update_membership", IMPLEMENTATION_LIBRARY, App.SharedInstance)
                ls_args(0) = ao_category.ID
                ls_args(1) = lo_member.MemberType
                ls_args(2) = lo_member.MemberID
                ll_retCode = ldw_membershipTable.Retrieve(ls_args)
                '====================================================='
                ' Should only have one row because of the composite PK
                '====================================================='
                If ldw_membershipTable.RowCount = 1 Then
                    ' A row is deleted only when exactly one matches. Zero matches leave the table
                    ' unchanged.
                    ll_retCode = ldw_membershipTable.DeleteRow(1)
                    ' This Save call passes no argument, unlike the Save(True) calls in the
                    ' profile methods.
                    ll_retCode = ldw_membershipTable.Save

                End If
            End Using
        Next
    End Sub
    ' ======================================================================================================================
    ' Description: Adds the selected member to the selected category
    ' Parameters: ao_category - the category that you are adding members to
    '             ao_memberships - the list of members you are associating with the category
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Sub AddMembershipsToCategory(ByVal ao_category As Category, ByVal ao_memberships As List(Of Member))
        Dim ls_args(2) As String, ll_retCode As Long
        If ao_category Is Nothing Then Throw New ArgumentException("Category object parsed was Null")
        If ao_memberships Is Nothing OrElse ao_memberships.Count < 1 Then Exit Sub
        For Each lo_member As Member In ao_memberships
            Using ldw_membershipTable As New PSDataWindow.DataStore("profiling_update_membership", IMPLEMENTATION_LIBRARY, App.SharedInstance)
                ls_args(0) = ao_category.ID
                ls_args(1) = lo_member.MemberType
                ls_args(2) = lo_member.MemberID
                ll_retCode = ldw_membershipTable.Retrieve(ls_args)
                ' A row is inserted only when none exists for (category, type, member), so adding
                ' the same membership again changes nothing.
                If ldw_membershipTable.RowCount < 1 Then
                    ' Reset clears the buffer so that the newly inserted row is row 1, which the
                    ' SetItem calls address.
                    ldw_membershipTable.Reset()
                    ldw_membershipTable.InsertRow()
                    ldw_membershipTable.SetItem(1, "catid", ao_category.ID)
                    ldw_membershipTable.SetItem(1, "objecttype", lo_member.MemberType)
                    ldw_membershipTable.SetItem(1, "objectid", lo_member.MemberID)
                    ldw_membershipTable.Save()

                End If
            End Using
        Next

    End Sub

#End Region

#Region "CRMMENU"

    ' ======================================================================================================================
    ' Description: Returns an Indicator as to how the system option for sort by profiling sequence vs alphebitcal.
    '              True profiling (indicator value=1)    This will use the SEQUENCE column in the profilingcategory table. 
    '              False - alphabetical (indicator value = 0 or missing)    This will use the NAME column in profilingcategory table.
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function GetSortByTitleOption() As Boolean
        Try
            Using ldw_getSortByTitleOption As New PSDataWindow.DataStore("profiling_get_system_option", IMPLEMENTATION_LIBRARY, App.SharedInstance)
                ' The option name is the single retrieval argument, and only the "value" column of
                ' the first row is read.
                ldw_getSortByTitleOption.Retrieve("profilingsortorder")
                If ldw_getSortByTitleOption.RowCount > 0 Then
                    ' Only the exact string "1" yields True. Any other value, or no row at all,
                    ' falls through to False.
                    If ldw_getSortByTitleOption.GetItem(1, "value") = "1" Then
                        Return True
                    End If
                End If
                Return False
            End Using
        Catch ex As Exception
            ' After the error is handled, the function ends without a Return, so Visual Basic
            ' returns the Boolean default, False.
            UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Function
    ' ======================================================================================================================
    ' Description: RETURN the number of memberships from a list of categories
    ' ----------------------------------------------------------------------------------------------------------------------
    Public Shared Function CountMembershipsFrom(ByVal ao_categories As List(Of Category)) As Integer
        ' The IDs are converted to strings and packed into a one-element Object array, so the
        ' whole list becomes a single array argument. An empty category list passes an empty
        ' array.
        Dim lo_args(0) As Object, lo_catIDs As New List(Of String)
        For Each lo_cat As Category In ao_categories
            lo_catIDs.Add(lo_cat.ID.ToString)
        Next
        lo_args(0) = lo_catIDs.ToArray

        Using ldw_testMemberships As New PSDataWindow.DataStore("profiling_memberships_for_cats", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            ldw_testMemberships.Retrieve(lo_args)
            ' The result is the number of rows the data object returns for those categories.
            Return ldw_testMemberships.RowCount
        End Using

    End Function
    ''' <summary>
    ''' RETURN the number of Profiles that include at least 1 category in a list of categories
    ''' </summary>
    Public Shared Function CountProfilesThatIncludeAnyCategoryIn(ByVal ao_categories As List(Of Category)) As Integer
        ' The IDs are packed into one array argument, the same way CountMembershipsFrom does it.
        ' The count is the number of rows returned by profiling_profiles_include_cats.
        Dim lo_args(0) As Object, lo_catIDs As New List(Of String)
        For Each lo_cat As Category In ao_categories
            lo_catIDs.Add(lo_cat.ID.ToString)
        Next
        lo_args(0) = lo_catIDs.ToArray

        Using ldw_testProfiles As New PSDataWindow.DataStore("profiling_profiles_include_cats", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            ldw_testProfiles.Retrieve(lo_args)
            Return ldw_testProfiles.RowCount
        End Using

    End Function
#End Region
#Region "Profile Selection Retrieve"
    ''' <summary>
    ''' Retrieve all profiles
    ''' </summary>
    Public Shared Function GetProfiles() As List(Of Profile)
        Dim ll_retCode As Long
        Using ldw_profiles As New PSDataWindow.DataStore("profiling_all_profiles", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            Dim ls_profileName As String = ""
            Dim lb_goodRecord As Boolean
            Dim li_proid As Integer
            Dim lo_profiles As New List(Of Profile)

            ' The Retrieve result is not checked. The name sort runs on the client after
            ' retrieval, so the loop reads the rows already in ascending name order.
            ll_retCode = ldw_profiles.Retrieve()

            ldw_profiles.AddSort("name", WeldaVan.Database.SortDirection.ASCENDING)
            ldw_profiles.ApplySort()

            For i As Integer = 1 To ldw_profiles.RowCount
                lb_goodRecord = True
                ' A row becomes a Profile only if proid is present and an integer and name is
                ' non-null. Other rows are skipped silently.
                If Not ldw_profiles.IsItemNull(i, "proid") Then
                    If Not Integer.TryParse(ldw_profiles.GetItem(i, "proid"), li_proid) Then
                        lb_goodRecord = False
                    End If
                Else
                    lb_goodRecord = False
                End If

                If Not ldw_profiles.IsItemNull(i, "name") Then
                    ls_profileName = ldw_profiles.GetItem(i, "name")
                Else
                    lb_goodRecord = False
                End If
                If lb_goodRecord Then
                    lo_profiles.Add(New Profile(li_proid, ls_profileName))
                End If

            Next
            Return lo_profiles
        End Using
    End Function
    Public Shared Sub DeleteProfile(ao_profile As Profile)
        Dim lo_args(2) As String
        Dim lo_profileArgs(1) As String
        Dim lo_criterionArgs(2) As String
        Using ldw_Criteria As New PSDataWindow.DataStore("profiling_critera_for_profile", IMPLEMENTATION_LIBRARY, App.SharedInstance), _
            ldw_UpdateProfile As New PSDataWindow.DataStore("profiling_update_profile", IMPLEMENTATION_LIBRARY, App.SharedInstance), _
            ldw_UpdateProfileCriteria As New PSDataWindow.DataStore("profiling_update_profile_critera", IMPLEMENTATION_LIBRARY, App.SharedInstance)
            ' This uses the same criteria query as GetProfileMemberships, but passes 2 as the
            ' second argument instead of the 1 or 0 that method sends.
            lo_args(0) = ao_profile.ID
            lo_args(1) = 2
            Dim li_row As Integer
            Dim li_numrows As Integer
            ' Delete the criterias
            li_numrows = ldw_Criteria.Retrieve(lo_args)
            ' For each criteria row, the matching criterion is retrieved in the update store by
            ' (category ID, profile ID), and its first row is deleted and saved at once. The same
            ' store is reused, and each Retrieve replaces its buffer.
            For li_row = 1 To li_numrows
                lo_criterionArgs = New String() {ldw_Criteria.GetItem(li_row, "profilingprofilecriteria_catid"), ao_profile.ID}
                ldw_UpdateProfileCriteria.Retrieve(lo_criterionArgs)
                If ldw_UpdateProfileCriteria.RowCount > 0 Then
                    ldw_UpdateProfileCriteria.DeleteRow(1)
                    ldw_UpdateProfileCriteria.Save(True)
                End If
            Next
            ' The profile row is removed only after all of its criteria rows have been processed,
            ' and only if a row with that ID exists.
            lo_profileArgs(0) = ao_profile.ID
            ldw_UpdateProfile.Retrieve(lo_profileArgs)
            If ldw_UpdateProfile.RowCount > 0 Then
                ldw_UpdateProfile.DeleteRow(1)
                ldw_UpdateProfile.Save(True)
            End If
        End Using
    End Sub

#End Region
End Class
