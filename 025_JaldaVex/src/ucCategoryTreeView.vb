' Wraps a TreeView of Category objects in a user control. The roots come from DataSource, either
' by level keys or by integer IDs. Children load lazily, one level ahead of what the user has
' expanded. The ControlMode passed to a constructor decides whether nodes get checkboxes, label
' editing or drag and drop, and whether deselecting a parent asks for confirmation. Checking a
' leaf writes Category.Selected and raises events. Drops are only classified and reported, not
' performed. The level combo box rebuilds the roots through loadRootCategories. The
' LoadSelectedFor methods check the stored selections by walking ancestor paths from the roots.
Option Strict Off
Public Class ucCategoryTreeView

#Region "Class-level Member Variables"
    ''' <summary>
    ''' Set once in a constructor before setupControlUI runs. It decides the checkbox, drag and
    ''' label-edit settings, and whether BeforeNodeClicked asks before a deselect.
    ''' </summary>
    Private io_mode As ControlMode
    ''' <summary>
    ''' A cache of the selected node's Category. AfterSelect refreshes it, and a load that leaves
    ''' the tree empty clears it. The SelectedNodesCategory property returns it.
    ''' </summary>
    Private io_selectedNodesCategory As Category
    ''' <summary>
    ''' Maps level key to display text for cmbViewLevel. The key "*" is the synthetic All Levels
    ''' entry that LevelSelectionChanged expands into every key.
    ''' </summary>
    Private io_categoryLevels As Dictionary(Of String, String)
    ''' <summary>
    ''' Recorded when the combo gets focus, so a cancelled level change can be put back. Several
    ''' changes made during one focus all restore to the index held at Enter.
    ''' </summary>
    Private ii_previousLevelIndex As Integer = 0
    ''' <summary>
    ''' Read once from DataSource in setupControlUI. SortTree does nothing while it is False.
    ''' </summary>
    Private ib_sortByTitle As Boolean

#End Region

#Region "Enumerations"
    ''' <summary>
    ''' SelectItems and ProfileMgr show checkboxes. EditItems enables drop and label editing. Only
    ''' SelectItems confirms deselects, and SelectNoEdit leaves out the All Levels entry.
    ''' </summary>
    Public Enum ControlMode
        SelectItems
        EditItems
        ProfileMgr
        SelectNoEdit
    End Enum

    ''' <summary>
    ''' The result of DragDrop's classification. The control never moves nodes itself, so
    ''' NodeDropped handlers decide what each status means.
    ''' </summary>
    Public Enum DropStatus
        OK
        DroppedOnSelf
        DroppedOnDescendant
    End Enum
#End Region

#Region "Constructor"
    ''' <summary>
    ''' setupControlUI must run before loading, because it sets CheckBoxes and the sort flag before
    ''' any nodes exist. The dictionary keys then become the root-level IDs. ao_validLevels cannot
    ''' be Nothing here, because its Keys are read.
    ''' </summary>
    Public Sub New(ByVal ao_mode As ControlMode, ByVal ao_validLevels As Dictionary(Of String, String))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        io_mode = ao_mode

        Me.setupControlUI(ao_validLevels)
        Me.loadRootCategories(ao_validLevels.Keys.ToArray)
    End Sub
    ''' <summary>
    ''' Passing Nothing to setupControlUI hides the level combo and fills the control with the tree.
    ''' It then repeats loadRootCategories with integer IDs, and no Clear is needed because the tree
    ''' is still empty.
    ''' </summary>
    Public Sub New(ByVal ao_mode As ControlMode, ByVal ao_validIds As Int32())

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        io_mode = ao_mode

        Me.setupControlUI(Nothing)

        Dim lo_node As TreeNode

        ' LoadedSequenceValue sets the initial order. SortTree may later re-sort by node text when
        ' the sort option is on.
        For Each lo_category As Category In DataSource.RetrieveRootCategories(ao_validIds).OrderBy(Function(Category) Category.LoadedSequenceValue)
            lo_node = lo_category.AsTreeNode
            Me.tvCategories.Nodes.Add(lo_node)
        Next
        ' Children of every root are fetched now, so that roots that have children show an expand
        ' glyph before they are opened.
        Me.loadChildren(tvCategories.Nodes, True)
        If tvCategories.Nodes.Count > 0 Then
            ' Setting SelectedNode raises AfterSelect, which fills the cache and raises
            ' SelectedCategoryChanged. With no nodes nothing fires, so the cache is cleared by
            ' hand.
            Me.tvCategories.SelectedNode = tvCategories.Nodes(0)
        Else
            io_selectedNodesCategory = Nothing
        End If

    End Sub

#End Region

#Region "Events"

    'anyone attaching to this just needs to requery the activeobject's
    'property, since the value we are broadcasting here has already been
    'assigned to the object -- changing a property during this event will cause
    'infinity recursion
    Public Event SelectedCategoryChanged()
    'ao_category will always be a leaf
    Public Event CategoryChecked(ByVal ao_category As Category)
    ''' <summary>
    ''' Raised just before CategoryChecked. Both follow the write to Category.Selected.
    ''' </summary>
    Public Event LeafNodeChecked(ByVal ao_node As TreeNode)
    ''' <summary>
    ''' ao_targetPoint is in the tree's client coordinates, not screen coordinates.
    ''' </summary>
    Public Event NodeDropped(ByVal ao_sourceNode As TreeNode, ByVal ao_targetNode As TreeNode, _
                             ByVal ao_dropStatus As DropStatus, ByVal ao_targetPoint As Point)
    'set ab_cancel = True to keep the current level
    Public Event LevelFilterBeforeChange(ByRef ab_cancel As Boolean)

    ''' <summary>
    ''' Raised only after the roots have been rebuilt for the new level.
    ''' </summary>
    Public Event LevelFilterAfterChange()

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Shared by the first constructor and LevelSelectionChanged. Clearing throws away every old
    ''' node, and any check marks go with them.
    ''' </summary>
    Private Sub loadRootCategories(ByVal ao_rootLevelIDs() As String)
        Dim lo_node As TreeNode

        Me.tvCategories.Nodes.Clear()
        For Each lo_category As Category In DataSource.RetrieveRootCategories(ao_rootLevelIDs).OrderBy(Function(Category) Category.LoadedSequenceValue)
            lo_node = lo_category.AsTreeNode
            Me.tvCategories.Nodes.Add(lo_node)
        Next
        Me.loadChildren(tvCategories.Nodes, True)
        If tvCategories.Nodes.Count > 0 Then
            Me.tvCategories.SelectedNode = tvCategories.Nodes(0)
        Else
            io_selectedNodesCategory = Nothing
        End If

    End Sub

    ''' <summary>
    ''' With no custom sorter, TreeView.Sort orders each level by node text. It runs only after bulk
    ''' loads that pass ab_refresh True, not after the loads done by BeforeExpand.
    ''' </summary>
    Public Sub SortTree()
        If ib_sortByTitle Then
            Me.tvCategories.Sort()
        End If
    End Sub
    ''' <summary>
    ''' Sets up the tree for the mode and builds the level list. For example, levels {A, B} outside
    ''' SelectNoEdit give the items All Levels, A and B, and index 0 selects All Levels.
    ''' </summary>
    Private Sub setupControlUI(ByVal ao_validLevels As Dictionary(Of String, String))

        Me.tvCategories.ShowRootLines = True
        Me.tvCategories.ShowPlusMinus = True

        Me.ib_sortByTitle = DataSource.GetSortByTitleOption()
        ' Only the two selecting modes get checkboxes. EditItems alone may drop or rename, and
        ' drop events arrive only while AllowDrop is True.
        Me.tvCategories.CheckBoxes = (io_mode = ControlMode.SelectItems OrElse io_mode = ControlMode.ProfileMgr)
        Me.tvCategories.AllowDrop = (io_mode = ControlMode.EditItems)
        Me.tvCategories.LabelEdit = (io_mode = ControlMode.EditItems)
        Me.io_categoryLevels = New Dictionary(Of String, String)
        Me.cmbViewLevel.Enabled = False
        ' Without levels there is nothing to filter on, so the combo and its label are hidden and
        ' the tree docks to fill.
        If ao_validLevels Is Nothing Then
            Me.lblViewLevel.Visible = False
            Me.cmbViewLevel.Visible = False
            Me.tvCategories.Anchor = AnchorStyles.None
            Me.tvCategories.Dock = DockStyle.Fill
        Else
            ' A single level is used as it is, so count 1 at the end leaves the combo disabled.
            If ao_validLevels.Count = 1 Then
                io_categoryLevels = ao_validLevels
            Else
                If io_mode <> ControlMode.SelectNoEdit Then
                    io_categoryLevels.Add("*", "All Levels")
                End If
                For Each lkvp_level As KeyValuePair(Of String, String) In ao_validLevels
                    io_categoryLevels.Add(lkvp_level.Key, lkvp_level.Value)
                Next
            End If

            ' Binding a dictionary yields KeyValuePair items. That is why the members are "Value"
            ' and "Key", and why LevelSelectionChanged casts SelectedItem to KeyValuePair.
            cmbViewLevel.DataSource = New BindingSource(io_categoryLevels, Nothing)
            cmbViewLevel.DisplayMember = "Value"
            cmbViewLevel.ValueMember = "Key"
            ' SelectionChangeCommitted fires only on user changes, so setting the index here does
            ' not reload the tree.
            cmbViewLevel.SelectedIndex = 0
            cmbViewLevel.Enabled = (io_categoryLevels.Count > 1)
        End If
    End Sub

    ''' <summary>
    ''' Adds one level of children below ao_node and returns True if any were added. Nodes whose Tag
    ''' is not a Category are skipped. So are categories whose HasRetrivedChildren is already True,
    ''' and repeated calls would add duplicate children if that flag stayed False.
    ''' </summary>
    Private Function loadChildren(ByVal ao_node As TreeNode) As Boolean
        Dim lb_retVal As Boolean = False
        Dim lo_childCategory As Category = Nothing
        Dim lo_childNode As TreeNode

        lo_childCategory = TryCast(ao_node.Tag, Category)
        If lo_childCategory IsNot Nothing AndAlso (Not lo_childCategory.HasRetrivedChildren) Then
            ' The loop reuses lo_childCategory as its variable. This is harmless, because For Each
            ' evaluates GetChildCategories once before it starts iterating.
            For Each lo_childCategory In lo_childCategory.GetChildCategories.OrderBy(Function(Category) Category.LoadedSequenceValue)
                lo_childNode = lo_childCategory.AsTreeNode
                ao_node.Nodes.Add(lo_childNode)
                lb_retVal = True
            Next
        End If
        Return lb_retVal
    End Function

    ''' <summary>
    ''' Loads one level below each node in the collection. Called with the roots at load time, and
    ''' with an expanding node's children from BeforeExpand. For example, when root R opens,
    ''' children C1 and C2 already exist, and their own children are fetched so that C1 and C2 show
    ''' correct glyphs.
    ''' </summary>
    Private Sub loadChildren(ByVal ao_nodes As TreeNodeCollection, ByVal ab_refresh As Boolean)
        For Each lo_treenode As TreeNode In ao_nodes
            Me.loadChildren(lo_treenode)
        Next
        If ab_refresh Then
            SortTree()
            Me.tvCategories.Refresh()
        End If

    End Sub


    ''' <summary>
    ''' Depth-first search that appends every checked descendant of ao_parentNode to ao_nodes,
    ''' excluding the parent itself, and returns that same list. Only nodes already loaded are seen.
    ''' </summary>
    Private Function getSelectedDesendants(ByVal ao_parentNode As TreeNode, ByVal ao_nodes As List(Of TreeNode)) As List(Of TreeNode)
        For Each lo_child As TreeNode In ao_parentNode.Nodes
            If Not lo_child Is Nothing Then
                If lo_child.Checked Then
                    ao_nodes.Add(lo_child)
                End If
            End If
            getSelectedDesendants(lo_child, ao_nodes)
        Next

        Return ao_nodes
    End Function

    Private Sub setSelectedNodesCategory()
        If Not tvCategories.SelectedNode Is Nothing Then
            io_selectedNodesCategory = TryCast(Me.tvCategories.SelectedNode.Tag, Category)
        Else
            io_selectedNodesCategory = Nothing
        End If
    End Sub

    ''' <summary>
    ''' True when ao_node1 is a strict ancestor of ao_node2, found by climbing the Parent chain. For
    ''' A&gt;B&gt;C, containsNode(A, C) first tests B and then A, and returns True. A node is never
    ''' its own ancestor.
    ''' </summary>
    Private Function containsNode(ByVal ao_node1 As TreeNode, ByVal ao_node2 As TreeNode) As Boolean
        If ao_node2.Parent Is Nothing Then
            Return False
        End If
        If ao_node2.Parent.Equals(ao_node1) Then
            Return True
        End If
        Return containsNode(ao_node1, ao_node2.Parent)
    End Function
#End Region

#Region "Event Procedures"

    Private Sub tvCategories_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCategories.AfterExpand
        Me.tvCategories.Refresh()
    End Sub

    ''' <summary>
    ''' Applies only in SelectItems mode, and only to nodes that are being unchecked and have
    ''' checked loaded descendants. The node expands so the user sees those descendants. The default
    ''' button is No, and No sets ab_cancel to keep the check.
    ''' </summary>
    Private Sub tvCategories_BeforeNodeClicked(ByVal ao_node As TreeNode, ByRef ab_cancel As Boolean) Handles tvCategories.BeforeNodeClicked
        If io_mode <> ControlMode.SelectItems Then
            Return
        End If
        If ao_node.Checked Then
            If Me.getSelectedDesendants(ao_node, New List(Of TreeNode)).Count > 0 Then
                ao_node.ExpandAll()
                ' Answering Yes falls through and leaves ab_cancel False.
                If MessageBox.Show("If you deselect this category all sub categories will be deselected as well." + System.Environment.NewLine + _
                       "Do you wish to continue with the deselect?", My.Application.Info.Title, MessageBoxButtons.YesNo, _
                       MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Else
                    ab_cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A node with no child nodes counts as a leaf. One-level-ahead loading makes sure a visible
    ''' node already holds its children. Checking a non-leaf only expands it, and leaves its
    ''' Category untouched and raises no events.
    ''' </summary>
    Private Sub tvCategories_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCategories.AfterCheck
        Dim lo_category As Category = Nothing
        If e.Node.Nodes.Count < 1 Then
            lo_category = TryCast(e.Node.Tag, Category)
            If Not lo_category Is Nothing Then
                lo_category.Selected = e.Node.Checked
                RaiseEvent LeafNodeChecked(e.Node)
                RaiseEvent CategoryChecked(lo_category)
            End If
        Else
            e.Node.Expand()
        End If
    End Sub

    ''' <summary>
    ''' The cache is updated before the event, so handlers reading SelectedNodesCategory see the new
    ''' value. DoEvents then pumps pending messages before returning.
    ''' </summary>
    Private Sub tvCategories_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvCategories.AfterSelect
        Me.setSelectedNodesCategory()
        RaiseEvent SelectedCategoryChanged()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Passes False, so expanding does not trigger SortTree or a full refresh.
    ''' </summary>
    Private Sub tvCategories_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvCategories.BeforeExpand
        Me.loadChildren(e.Node.Nodes, False)
    End Sub

    ''' <summary>
    ''' The TreeNode itself is the drag data, and DragDrop reads it back by type TreeNode.
    ''' </summary>
    Private Sub tvCategories_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles tvCategories.ItemDrag
        Me.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Private Sub tvCategories_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvCategories.DragEnter
        e.Effect = e.AllowedEffect
    End Sub

    ''' <summary>
    ''' Screen coordinates are converted to client coordinates. The node under the cursor becomes
    ''' selected, which fires AfterSelect whenever it changes, and it is expanded, which loads
    ''' grandchildren through BeforeExpand.
    ''' </summary>
    Private Sub tvCategories_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvCategories.DragOver
        Dim lo_Destination As Point = Me.tvCategories.PointToClient(New System.Drawing.Point(e.X, e.Y))
        Me.tvCategories.SelectedNode = Me.tvCategories.GetNodeAt(lo_Destination)

        If Me.tvCategories.SelectedNode IsNot Nothing Then
            Me.tvCategories.SelectedNode.Expand()

            ' Uses integer division. With a Font.Height of 16, a cursor within 8 pixels of the top
            ' scrolls upward by revealing the previous sibling, the last child of that sibling, or
            ' the parent. EnsureVisible expands collapsed ancestors when needed.
            If lo_Destination.Y <= (Me.tvCategories.Font.Height \ 2) Then
                If Me.tvCategories.SelectedNode.PrevNode IsNot Nothing Then
                    If Me.tvCategories.SelectedNode.PrevNode.Nodes.Count > 0 Then
                        Me.tvCategories.SelectedNode.PrevNode.LastNode.EnsureVisible()
                    Else
                        Me.tvCategories.SelectedNode.PrevNode.EnsureVisible()
                    End If
                ElseIf Me.tvCategories.SelectedNode.Parent IsNot Nothing Then
                    Me.tvCategories.SelectedNode.Parent.EnsureVisible()
                End If
            End If
        End If
    End Sub

    Private Sub tvCategories_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles tvCategories.DragDrop
        Dim lo_Destination As Point = Me.tvCategories.PointToClient(New System.Drawing.Point(e.X, e.Y))
        Dim lo_TargetNode As TreeNode = Me.tvCategories.GetNodeAt(lo_Destination)
        ' Option Strict Off lets the Object from GetData be assigned straight to a TreeNode.
        Dim lo_sourceNode As TreeNode = e.Data.GetData(GetType(TreeNode))
        ' A drop on empty space, or data that is not a node, is ignored without raising an event.
        If lo_sourceNode Is Nothing OrElse lo_TargetNode Is Nothing Then
            Return
        End If
        Dim lo_dropStatus As DropStatus = DropStatus.OK
        ' The self check comes first, because containsNode returns False for the same node.
        If lo_sourceNode.Equals(lo_TargetNode) Then
            lo_dropStatus = DropStatus.DroppedOnSelf
        ElseIf containsNode(lo_sourceNode, lo_TargetNode) Then
            lo_dropStatus = DropStatus.DroppedOnDescendant
        End If

        RaiseEvent NodeDropped(lo_sourceNode, lo_TargetNode, lo_dropStatus, lo_Destination)


    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Checks leaf categories by ID. Nodes.Find matches node Name keys without searching deeper
    ''' levels, so a node is found only when its Name is the ID's decimal text. Checking a node
    ''' fires AfterCheck, which updates Category.Selected for leaves.
    ''' </summary>
    Private Sub loadSelected(ByVal ao_selectedCategoryLeafIDs As List(Of Int32))
        Dim la_nodeArray() As TreeNode
        Dim lo_nodeParentage As TreeNode = Nothing
        Dim lo_nodeLeaf As TreeNode = Nothing
        Dim llist_ancestors As List(Of Int32)


        For Each li_selectedCategoryID As Int32 In ao_selectedCategoryLeafIDs
            'list in ascending order of ancestors
            llist_ancestors = DataSource.GetAssumedMemberships(li_selectedCategoryID)
            ' With no ancestors, the ID is looked for among the root nodes only.
            If llist_ancestors.Count < 1 Then
                la_nodeArray = Me.tvCategories.Nodes.Find(li_selectedCategoryID.ToString, False)
                If Not la_nodeArray Is Nothing Then
                    If la_nodeArray.Count > 0 Then
                        la_nodeArray(0).Checked = True
                    End If
                End If
            Else
                'we need to walk down the tree until we find the category we are looking for
                'then select it 
                'parent is the leaf's root ancestor
                lo_nodeParentage = Nothing
                ' Each ancestor is looked up under the previous one, starting at the roots, and
                ' its children are loaded before the next lookup. For leaf 42 with ancestors [1,
                ' 7], the walk goes root "1", then "7" under it, then checks "42". A missing
                ' ancestor leaves the walk at the last node found.
                For Each li_ancestorid As Int32 In llist_ancestors
                    If lo_nodeParentage Is Nothing Then
                        la_nodeArray = Me.tvCategories.Nodes.Find(li_ancestorid.ToString, False)
                        If Not la_nodeArray Is Nothing Then
                            If la_nodeArray.Count > 0 Then
                                lo_nodeParentage = la_nodeArray(0)
                                Me.loadChildren(lo_nodeParentage)
                            End If
                        End If
                    Else
                        la_nodeArray = lo_nodeParentage.Nodes.Find(li_ancestorid.ToString, False)
                        If Not la_nodeArray Is Nothing Then
                            If la_nodeArray.Count > 0 Then
                                lo_nodeParentage = la_nodeArray(0)
                                Me.loadChildren(lo_nodeParentage)
                            End If
                        End If
                    End If
                Next
                If Not lo_nodeParentage Is Nothing Then
                    la_nodeArray = lo_nodeParentage.Nodes.Find(li_selectedCategoryID.ToString, False)
                    If Not la_nodeArray Is Nothing Then
                        If la_nodeArray.Count > 0 Then
                            la_nodeArray(0).Checked = True
                            lo_nodeLeaf = la_nodeArray(0)
                        End If
                    End If
                End If
            End If
        Next
        ' lo_nodeLeaf is never reset, so only the last leaf found through an ancestor path is
        ' scrolled into view. Root-level matches are not.
        If Not lo_nodeLeaf Is Nothing Then
            lo_nodeLeaf.EnsureVisible()
        End If
    End Sub

    ''' <summary>
    ''' Collects the include and/or exclude memberships and expands each one into its child
    ''' categories. It then checks only the IDs that no returned row names as a parent. For
    ''' memberships [5] with rows (catid 8, parent 5) and (catid 9, parent 8), the candidates are
    ''' [8, 9] and the parents are [5, 8], so only 9 is checked.
    ''' </summary>
    Public Sub LoadSelectedForProfile(ByVal ao_profile As Profile, ByVal ab_showIncludeMemberships As Boolean, _
                                    ByVal ab_ShowExcludeMemberships As Boolean, ByVal ao_alsoLoadTheseCategories As List(Of Category))

        Dim la_selectedMemberships As New List(Of Int32)
        Dim la_leafNodes As New List(Of Int32)
        Dim li_currentCategoryID As Int32
        Dim li_catParentID As Int32
        Dim lo_DS As WeldaVan.DataWindow.DataStore
        Dim la_placedParents As New List(Of Int32)

        If ab_showIncludeMemberships Then
            'load include memberships
            la_selectedMemberships.AddRange(DataSource.GetProfileMemberships(ao_profile, True))
        End If
        If ab_ShowExcludeMemberships Then
            'load exclude memberships
            la_selectedMemberships.AddRange(DataSource.GetProfileMemberships(ao_profile, False))
        End If

        'scan the membership list for leafs
        'and any categories that do not have any children
        For Each li_catID As Int32 In la_selectedMemberships
            ' A new DataStore is made for each membership and disposed in Finally, even if
            ' Retrieve throws.
            lo_DS = New WeldaVan.DataWindow.DataStore("profiling_get_child_categories", Globals.IMPLEMENTATION_LIBRARY, WeldaVan.App.SharedInstance)
            Try
                lo_DS.Retrieve(li_catID.ToString, "9999")
                ' A membership with no child rows is itself treated as a leaf.
                If (lo_DS.RowCount < 1) Then
                    If Not la_leafNodes.Contains(li_catID) Then
                        la_leafNodes.Add(li_catID)
                    End If
                Else
                    ' DataStore rows are numbered from 1 to RowCount.
                    For i As Integer = 1 To lo_DS.RowCount
                        li_currentCategoryID = 0
                        ' A catid that is not numeric, or is zero or less, is skipped. Option
                        ' Strict Off lets GetItem's value go straight into TryParse.
                        If Int32.TryParse(lo_DS.GetItem(i, "catid"), li_currentCategoryID) AndAlso li_currentCategoryID > 0 Then
                            If Not la_leafNodes.Contains(li_currentCategoryID) Then
                                la_leafNodes.Add(li_currentCategoryID)
                            End If
                        End If
                        li_catParentID = 0
                        If Int32.TryParse(lo_DS.GetItem(i, "parentid"), li_catParentID) AndAlso li_catParentID > 0 Then
                            If Not la_placedParents.Contains(li_catParentID) Then
                                la_placedParents.Add(li_catParentID)
                            End If
                        End If
                    Next
                End If
            Finally
                If lo_DS IsNot Nothing Then lo_DS.Dispose()
            End Try
        Next

        ' The extra categories join the candidates before the parent filter runs. One that is a
        ' parent of a returned row is therefore still left unchecked.
        If Not ao_alsoLoadTheseCategories Is Nothing Then
            'make sure the desired category is checked as well
            For Each loCat As Category In ao_alsoLoadTheseCategories
                If Not la_leafNodes.Contains(loCat.ID) Then
                    la_leafNodes.Add(loCat.ID)
                End If
            Next
        End If
        Dim selectList As New List(Of Int32)
        For Each loCatID As Int32 In la_leafNodes
            If (Not la_placedParents.Contains(loCatID)) Then
                selectList.Add(loCatID)
            End If
        Next
        loadSelected(selectList)
    End Sub

    ''' <summary>
    ''' Leaves existing checks alone and only adds the member's stored selections.
    ''' </summary>
    Public Sub LoadSelectedForMember(ByVal ao_member As Member)
        Dim la_selected As List(Of Int32)

        'clearing all checks is the responsibility of the calling code
        la_selected = DataSource.GetActualSelectedCategoriesForMember(ao_member)
        'load it
        Me.loadSelected(la_selected)

    End Sub

    'get all categories for any depth of child the selected node
    Public Function GetDesendantCategoriesFromNode(ByVal ao_parentNode As TreeNode, ByVal ao_categories As List(Of Category)) As List(Of Category)
        ' Depth-first, pre-order walk over loaded nodes only. It appends to the caller's list and
        ' returns that same list. Nodes without a Category Tag are skipped, but their children are
        ' still visited.
        Dim lo_category As Category
        For Each lo_child As TreeNode In ao_parentNode.Nodes
            If Not lo_child Is Nothing Then
                lo_category = TryCast(lo_child.Tag, Category)
                If Not lo_category Is Nothing Then
                    ao_categories.Add(lo_category)
                End If
            End If
            GetDesendantCategoriesFromNode(lo_child, ao_categories)
        Next

        Return ao_categories
    End Function

#End Region

#Region "Properties"
    Public ReadOnly Property SelectedNodesCategory() As Category
        Get
            Return io_selectedNodesCategory
        End Get
    End Property

    ''' <summary>
    ''' Reports the sort option read at construction, not the tree's current order.
    ''' </summary>
    Public ReadOnly Property AutoSortEnabled() As Boolean
        Get
            Return ib_sortByTitle
        End Get
    End Property

#End Region

#Region "Level Filter"
    Private Sub cmbViewLevel_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewLevel.Enter
        ii_previousLevelIndex = cmbViewLevel.SelectedIndex
    End Sub

    Private Sub cmbViewLevel_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewLevel.SelectionChangeCommitted
        Me.LevelSelectionChanged()
    End Sub

    ''' <summary>
    ''' Public, so callers can also trigger the reload themselves. The selected item is read before
    ''' the event, so the choice is captured before any handler runs.
    ''' </summary>
    Public Sub LevelSelectionChanged()
        Dim lb_cancel As Boolean = False
        Dim selectedLevel As KeyValuePair(Of String, String) = CType(cmbViewLevel.SelectedItem, KeyValuePair(Of String, String))

        ' Handlers can set lb_cancel to veto the change. DoEvents runs before the flag is read.
        RaiseEvent LevelFilterBeforeChange(lb_cancel)
        Application.DoEvents()
        If lb_cancel Then
            'reset
            cmbViewLevel.SelectedIndex = ii_previousLevelIndex
            cmbViewLevel.Refresh()
        Else
            Dim laList As New List(Of String)
            ' All Levels passes every combo key, "*" included. For the items *, A and B the IDs
            ' are ["*", "A", "B"].
            If selectedLevel.Key = "*" Then
                For Each selection In cmbViewLevel.Items
                    Dim innerSelected As KeyValuePair(Of String, String) = CType(selection, KeyValuePair(Of String, String))
                    laList.Add(innerSelected.Key)
                Next
            Else
                laList.Add(selectedLevel.Key)
            End If

            ' Rebuilding the roots drops every check mark, and selecting the first root refreshes
            ' the cached category.
            loadRootCategories(laList.ToArray)
            RaiseEvent LevelFilterAfterChange()
        End If
    End Sub

    ''' <summary>
    ''' Disposes the tree explicitly when the control itself is disposed.
    ''' </summary>
    Private Sub ucCategoryTreeView_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Me.tvCategories.Dispose()
    End Sub

#End Region

End Class
