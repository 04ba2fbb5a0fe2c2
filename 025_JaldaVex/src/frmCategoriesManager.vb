' Lets the user edit a category tree hosted in a ucCategoryTreeView, or pick one category from it
' when the form is opened in select mode. Creates, renames, moves, deletes and valid-level changes
' are applied to the tree nodes at once but only recorded as pending transactions in a
' TransactionStore. save() commits them and shows progress on pbUpdating, and closing the form or
' changing the level filter with pending work first asks the user. A drop or a menu click stores
' io_moveSourceNode and io_moveTargetNode, and processMoveAsChild or processMoveAsSibling then
' reads them. The valid-level checkboxes mirror the selected node's root category and can only be
' edited while a root is selected.
Imports WeldaVan.UI.ErrorHandler
Imports System.Collections.Generic
Imports System.Linq

Public Class frmCategoriesManager

    ''' <summary>
    ''' Created in Load, not in the constructor, because its mode and level list depend on select
    ''' mode and on CanUpdateSystem.
    ''' </summary>
    Private io_ucCategoryTreeView As ucCategoryTreeView
    ''' <summary>
    ''' Set while a newly created node is waiting for its first name. While it is set, a failed
    ''' rename reopens editing and Escape does not close the form.
    ''' </summary>
    Private ib_addingNewNode As Boolean
    ''' <summary>
    ''' Shared hand-off between the code that picks a move or insert position (drop, context menu,
    ''' create, delete) and processMoveAsChild / processMoveAsSibling, which read them. Each caller
    ''' must set both before calling.
    ''' </summary>
    Private io_moveSourceNode, io_moveTargetNode As TreeNode
    ''' <summary>
    ''' ib_loadingSavedValues makes the checkbox handler ignore changes the code makes itself.
    ''' ib_checkingAll stops the ALL box and the single-level boxes from re-triggering each other.
    ''' </summary>
    Private ib_loadingSavedValues As Boolean = False, ib_checkingAll As Boolean = False
    ''' <summary>
    ''' Holds every pending edit until save() commits it. TotalPendingTransactionCount decides
    ''' whether closing the form or changing the filter needs a prompt.
    ''' </summary>
    Private io_transactionStore As TransactionStore

    Private ib_showInSelectMode As Boolean
    ''' <summary>
    ''' Level name passed to GetCategoryLevelsForThisAndAbove in select mode to limit which levels
    ''' the tree shows.
    ''' </summary>
    Private is_selectingForLevel As String

    Private ii_previousSelectedRootID As Integer = -1


    ''' <summary>
    ''' Category chosen in select mode by a double-click or by the Select button. It stays Nothing
    ''' until one of those assigns it.
    ''' </summary>
    Private io_selectedCategory As Category


    ''' <summary>
    ''' Result read by the caller after the dialog closes. It is -1 when no category was chosen.
    ''' </summary>
    Public ReadOnly Property SelectedCategoryID() As Integer
        Get
            If io_selectedCategory Is Nothing Then
                Return -1
            End If

            Return io_selectedCategory.ID
        End Get
    End Property

    ''' <summary>
    ''' ab_showSelectMode switches the form into picking a category: the Close button becomes
    ''' Select, and double-click accepts. as_selectingForLevel limits the levels shown in that mode.
    ''' </summary>
    Public Sub New(ByVal ab_showSelectMode As Boolean, ByVal as_selectingForLevel As String)


        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()


        ib_showInSelectMode = ab_showSelectMode
        is_selectingForLevel = as_selectingForLevel

        '' Tag the checkboxes:
        chkCompany.Tag = "COMPANY"
        ' Each tag is the level name handed to Category.IsValidOnLevel and UpdateValidLevel. The
        ' checkbox handler treats an untagged checkbox in the group as the ALL box.
        chkDivision.Tag = "DIVISION"
        chkContact.Tag = "CONTACT"
        chkLead.Tag = "LEAD"
        chkProblem.Tag = "PROBLEM"
        chkCampaign.Tag = "CAMPAIGN"
        chkCampaignActivity.Tag = "CAMPAIGNACTIVITY"

        Dim lo_control As Control

        ' Every checkbox in gbValidLevels shares one handler, which tells the level boxes and the
        ' ALL box apart by their Tag.
        For Each lo_control In gbValidLevels.Controls
            If TypeOf lo_control Is CheckBox Then
                AddHandler CType(lo_control, CheckBox).CheckedChanged, AddressOf Me.gbValidLevels_chk_CheckedChanged
            End If
        Next

        ' Created before Load runs, so FormClosing and save() can always read its pending count.
        io_transactionStore = New TransactionStore

        'Add any initialization after the InitializeComponent() call.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub frmCategoriesManager_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' Asks only when at least one transaction is still pending. Yes saves and keeps the
            ' form open if save() refuses. No closes and drops the changes. Cancel keeps the form
            ' open.
            If io_transactionStore.TotalPendingTransactionCount > 0 Then         'There is pending transactions not committed yet- so ask user what to do:
                Dim ldr_userResponse As DialogResult

                ldr_userResponse = MessageBox.Show("You have unsaved changes in the session. Do you want to save these changes?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)

                If ldr_userResponse = Windows.Forms.DialogResult.Yes Then
                    ' save() returns False only when a root category has no valid level. A partly
                    ' failed commit still returns True and lets the form close.
                    If Not save() Then
                        e.Cancel = True
                    End If
                ElseIf ldr_userResponse = Windows.Forms.DialogResult.No Then
                    Exit Sub
                ElseIf ldr_userResponse = Windows.Forms.DialogResult.Cancel Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub


    Private Sub frmCategoriesManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.btnAccept.Enabled = False
            ' Picks the tree mode. Select mode without update rights gives a read-only tree
            ' limited to the requested level and those above it. Select mode with update rights
            ' allows editing with the same limit. Normal mode allows editing across all levels.
            If ib_showInSelectMode And Not CanUpdateSystem() Then
                io_ucCategoryTreeView = New ucCategoryTreeView(ucCategoryTreeView.ControlMode.SelectNoEdit, GetCategoryLevelsForThisAndAbove(is_selectingForLevel))
            ElseIf ib_showInSelectMode Then
                io_ucCategoryTreeView = New ucCategoryTreeView(ucCategoryTreeView.ControlMode.EditItems, GetCategoryLevelsForThisAndAbove(is_selectingForLevel))
            Else
                io_ucCategoryTreeView = New ucCategoryTreeView(ucCategoryTreeView.ControlMode.EditItems, AllCategoryLevels)

            End If

            ' In select mode the Close button doubles as the accept button. btnClose_Click then
            ' stores the selected category.
            If ib_showInSelectMode Then
                lblSelectModeMessage.Visible = ib_showInSelectMode
                btnClose.Text = "Select"
            End If

            ' The empty-tree hint is shown only when the tree has no nodes and the user can
            ' actually add one.
            If io_ucCategoryTreeView.tvCategories.Nodes.Count > 0 OrElse Not CanUpdateSystem() Then
                lblNewTreeInstructions.Visible = False
            Else
                lblNewTreeInstructions.Visible = True
            End If

            Me.Text = My.Application.Info.Title


            Me.ib_addingNewNode = False

            'DISABLE LEVEL SELECTION SECTION UNTIL A ROOT LEVEL IS SELECTED!!:
            Me.gbValidLevels.Enabled = False

            ' Editing handlers (rename, drag-move, context menus, Delete/F2, filter-change guard,
            ' commit progress) are attached only for users who can update. Otherwise only
            ' selection tracking is attached, so the tree stays browse-only.
            If CanUpdateSystem() Then
                AddHandler io_ucCategoryTreeView.SelectedCategoryChanged, AddressOf ucCategoryTreeView_SelectedCategoryChanged
                AddHandler io_ucCategoryTreeView.tvCategories.MouseDown, AddressOf ucCategoryTreeView_tvCategories_MouseDown
                AddHandler io_ucCategoryTreeView.NodeDropped, AddressOf ucCategoryTreeView_NodeDropped
                AddHandler io_ucCategoryTreeView.tvCategories.AfterLabelEdit, AddressOf ucCategoryTreeView_tvCategories_AfterLabelEdit
                AddHandler io_ucCategoryTreeView.LevelFilterBeforeChange, AddressOf ucCategoryTreeView_LevelFilterChanged
                AddHandler io_ucCategoryTreeView.tvCategories.KeyDown, AddressOf ucCategoryTreeView_KeyDown

                'NEW: Listen to transactions (e.g. moves, renames etc..) and update treeView accordingly (refresh, resort etc.. ):
                AddHandler io_transactionStore.TransactionsCommiting, AddressOf io_transactionStore_TransactionsCommiting

                Me.btnAccept.Enabled = True
            Else
                AddHandler io_ucCategoryTreeView.SelectedCategoryChanged, AddressOf ucCategoryTreeView_SelectedCategoryChanged
                Me.btnAccept.Enabled = False
            End If

            If ib_showInSelectMode Then
                ' Double-click accepts a category only in select mode. In normal mode it does
                ' nothing extra here.
                AddHandler io_ucCategoryTreeView.tvCategories.NodeMouseDoubleClick, AddressOf ucCategoryTreeView_tvCategories_MouseDoubleClick
            End If

            Me.pnlTreeView.Controls.Add(io_ucCategoryTreeView)

            io_ucCategoryTreeView.Dock = DockStyle.Fill

            pbUpdating.Visible = False

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the tree control whenever the selected node changes, so the valid-level checkboxes
    ''' follow the selection.
    ''' </summary>
    Private Sub ucCategoryTreeView_SelectedCategoryChanged()
        Try

            updateFormControls()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ucCategoryTreeView_tvCategories_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try


            ' The Tag of a selected node holds its Category. A node whose Tag is not a Category
            ' leaves io_selectedCategory Nothing, and the form stays open.
            io_selectedCategory = TryCast(io_ucCategoryTreeView.tvCategories.SelectedNode.Tag, Category)
            If Not io_selectedCategory Is Nothing Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ucCategoryTreeView_tvCategories_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try

            Dim lo_treeNode As TreeNode

            ' Only a right click acts. On a node it first selects that node, so the menu handlers,
            ' which all act on SelectedNode, target the node under the cursor.
            lo_treeNode = io_ucCategoryTreeView.tvCategories.GetNodeAt(e.X, e.Y)
            If Not lo_treeNode Is Nothing AndAlso e.Button = MouseButtons.Right Then
                io_ucCategoryTreeView.tvCategories.SelectedNode = lo_treeNode
                Me.cmEditNode_InsertAboveMenuItem.Text = String.Format("&Above {0}", lo_treeNode.Text)
                Me.cmEditNode_InsertBelowMenuItem.Text = String.Format("&Below {0}", lo_treeNode.Text)
                Me.cmEditNode_InsertChildOfMenuItem.Text = String.Format("&Child of {0}", lo_treeNode.Text)
                ' With auto-sort on, the position among siblings is decided by sorting, so "Above"
                ' is hidden and "Below" is relabelled as a plain sibling insert.
                If io_ucCategoryTreeView.AutoSortEnabled Then
                    Me.cmEditNode_InsertAboveMenuItem.Visible = False
                    Me.cmEditNode_InsertBelowMenuItem.Text = String.Format("Sibling of {0}", lo_treeNode.Text)
                Else
                    Me.cmEditNode_InsertAboveMenuItem.Visible = True
                End If

                ' Rename from the menu is offered only when the tree allows label editing.
                Me.cmEditNode_EditMenuItem.Enabled = io_ucCategoryTreeView.tvCategories.LabelEdit

                Me.cmEditNode.Show(io_ucCategoryTreeView.tvCategories, e.X, e.Y)
            ElseIf e.Button = MouseButtons.Right Then
                'Right click on white space - show header menu for adding new category:
                Me.cmNewCategory.Show(io_ucCategoryTreeView.tvCategories, e.X, e.Y)
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Called by the tree control after a drag ends. It does not move anything itself. It stores
    ''' the source and target and shows cmMoveNode, whose items call processMoveAsSibling or
    ''' processMoveAsChild.
    ''' </summary>
    Private Sub ucCategoryTreeView_NodeDropped(ByVal ao_sourceNode As TreeNode, ByVal ao_targetNode As TreeNode, ByVal ao_dropStatus As ucCategoryTreeView.DropStatus, ByVal ao_targetPoint As Point)
        Try
            Select Case ao_dropStatus
                ' Dropping a node on itself is ignored silently. Dropping on its own descendant is
                ' refused with a warning, because that would make a cycle.
                Case ucCategoryTreeView.DropStatus.DroppedOnSelf
                    Exit Sub
                Case ucCategoryTreeView.DropStatus.DroppedOnDescendant
                    MessageBox.Show("You cannot move a category under a sub category of itself.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Case ucCategoryTreeView.DropStatus.OK
                    Me.cmMoveNode_AboveMenuItem.Text = String.Format("Move {0} as sibling &above {1}", ao_sourceNode.Text, ao_targetNode.Text)
                    Me.cmMoveNode_BelowMenuItem.Text = String.Format("Move {0} as sibling &below {1}", ao_sourceNode.Text, ao_targetNode.Text)
                    Me.cmMoveNode_AsChildOfMenuItem.Text = String.Format("Move {0} as child of {1}", ao_sourceNode.Text, ao_targetNode.Text)
                    ' As with the insert menu, auto-sort hides "above" and turns "below" into a
                    ' plain sibling move.
                    If io_ucCategoryTreeView.AutoSortEnabled Then
                        Me.cmMoveNode_AboveMenuItem.Visible = False
                        Me.cmMoveNode_BelowMenuItem.Text = String.Format("Move {0} as sibling of {1}", ao_sourceNode.Text, ao_targetNode.Text)
                        Me.cmMoveNode_BelowMenuItem.Visible = True
                    Else
                        Me.cmMoveNode_AboveMenuItem.Visible = True
                        Me.cmMoveNode_BelowMenuItem.Visible = True
                    End If

                    ' Kept in fields because the move happens later, when the user clicks an item
                    ' of the menu shown next.
                    Me.io_moveSourceNode = ao_sourceNode
                    Me.io_moveTargetNode = ao_targetNode
                    Me.cmMoveNode.Show(Me.io_ucCategoryTreeView.tvCategories, ao_targetPoint)
            End Select
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ucCategoryTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try

            ' Both keys act on the selected node, so nothing happens when no node is selected.
            If io_ucCategoryTreeView.tvCategories.SelectedNode Is Nothing Then
                Exit Sub
            End If
            If e.KeyCode = Keys.Delete Then
                processDeleteNode(Me.io_ucCategoryTreeView.tvCategories.SelectedNode)
            ElseIf e.KeyCode = Keys.F2 Then
                Me.io_ucCategoryTreeView.tvCategories.SelectedNode.BeginEdit()
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lets SortTree be queued with BeginInvoke from AfterLabelEdit.
    ''' </summary>
    Private Delegate Sub SortTreeDelegate(ByVal ao_node As TreeNode)


    ''' <summary>
    ''' Re-sorts the whole tree and then reselects ao_node, so the renamed node stays selected after
    ''' it moves to its sorted position.
    ''' </summary>
    Private Sub SortTree(ByVal ao_node As TreeNode)
        Try

            Me.io_ucCategoryTreeView.SortTree()
            Me.io_ucCategoryTreeView.tvCategories.SelectedNode = ao_node

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ucCategoryTreeView_tvCategories_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)
        Try


            Dim lo_category As Category
            Dim lb_success As Boolean

            lo_category = TryCast(e.Node.Tag, Category)

            ' In VB, comparing a string with Nothing using = is also true for an empty string. So
            ' both a cancelled edit and an empty label take this branch, which re-applies the
            ' node's current text, records it as a rename and cancels the edit.
            If e.Label = Nothing Then
                'No changes to node text:
                lb_success = Me.processRename(lo_category, e.Node.Text)
                e.CancelEdit = True
            Else
                ' processRename returns False when the category refuses the name. CancelEdit then
                ' restores the old text.
                lb_success = Me.processRename(lo_category, e.Label)
                If Not lb_success Then
                    e.CancelEdit = True

                Else
                    ' The sort is queued instead of run here, because TreeView applies the new
                    ' label only after AfterLabelEdit returns. Sorting now would still see the old
                    ' text.
                    Me.io_ucCategoryTreeView.tvCategories.BeginInvoke(New SortTreeDelegate(AddressOf Me.SortTree), New Object() {e.Node})

                End If


            End If

            ' A new node must get a name. If the rename failed while adding, the warning is shown
            ' and editing reopens. Any other outcome ends adding mode.
            If Not lb_success AndAlso Me.ib_addingNewNode Then
                'cancelled while adding a new category:
                MessageBox.Show("You must entered a name for the new category.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Node.BeginEdit()
            Else
                Me.ib_addingNewNode = False
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Raised by the tree control before it changes the level filter. Setting ab_cancel to True
    ''' keeps the current filter. Going ahead with pending changes clears them, because the reload
    ''' would make them meaningless.
    ''' </summary>
    Private Sub ucCategoryTreeView_LevelFilterChanged(ByRef ab_cancel As Boolean)
        Try


            If io_transactionStore.TotalPendingTransactionCount > 0 Then
                If MessageBox.Show("Any unsaved changes will be lost. Are you sure you want to continue?", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                    ab_cancel = False
                    io_transactionStore.ClearPending()
                Else
                    ab_cancel = True
                End If
            Else
                ab_cancel = False
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Progress callback raised while committing. The value is clamped to the bar's range before it
    ''' is assigned. For example, with a range of 0 to 100, 150 shows as 100, -5 shows as 0, and
    ''' 37.6 rounds to 38.
    ''' </summary>
    Private Sub io_transactionStore_TransactionsCommiting(ByVal ad_percentComplete As Decimal)
        Try


            If ad_percentComplete <= pbUpdating.Maximum AndAlso ad_percentComplete >= pbUpdating.Minimum Then
                pbUpdating.Value = CInt(ad_percentComplete)
            ElseIf ad_percentComplete > pbUpdating.Maximum Then
                pbUpdating.Value = pbUpdating.Maximum
            Else
                pbUpdating.Value = pbUpdating.Minimum
            End If


        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub btnAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAccept.Click
        Try


            ' After a successful save the tree control is told that the level selection changed.
            ' It is skipped when save() refused.
            If save() Then
                Me.io_ucCategoryTreeView.LevelSelectionChanged()
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Commits pending transactions and returns False only when the valid-level check fails. With
    ''' nothing pending it returns True without touching anything.
    ''' </summary>
    Private Function save() As Boolean

        If io_transactionStore.TotalPendingTransactionCount > 0 Then
            If Not allCategoriesHaveAtLeastOneValidLevelSelected() Then
                Return False
            End If


            ' The form is disabled during the commit so no new edits can be queued. The Finally
            ' block re-enables it and hides the bar even when the commit throws.
            Me.Enabled = False
            Me.pbUpdating.Maximum = 100
            Me.pbUpdating.Minimum = 0
            Me.pbUpdating.Value = 0

            Me.pbUpdating.Show()

            Try
                ' A negative result from CommitTransactions means some transactions failed. The
                ' user is warned, but save() still returns True.
                If io_transactionStore.CommitTransactions() < 0 Then
                    MessageBox.Show("Some of the changes could not be saved.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Finally
                Me.pbUpdating.Hide()


                Me.Enabled = True
            End Try
        End If

        Return True
    End Function

    ''' <summary>
    ''' Checks only top-level nodes, because valid levels are edited on root categories alone. It
    ''' collects every root with no valid level and names them all in one warning.
    ''' </summary>
    Private Function allCategoriesHaveAtLeastOneValidLevelSelected() As Boolean
        Dim llo_savedCat As Category
        Dim llst_noValidLevelCats As New List(Of String)
        Dim lo_rootNode As TreeNode
        Dim ls_message As String

        For Each lo_rootNode In io_ucCategoryTreeView.tvCategories.Nodes


            llo_savedCat = TryCast(lo_rootNode.Tag, Category)
            If Not llo_savedCat Is Nothing Then
                If llo_savedCat.GetValidLevels.Count < 1 Then
                    llst_noValidLevelCats.Add(llo_savedCat.Name)
                End If
            End If
        Next


        If llst_noValidLevelCats.Count > 0 Then
            'FOUND CATEGORY WITH NO VALID LEVELES:

            ls_message = "You must select at least one valid level for each root category." & Environment.NewLine & _
                        "The following categories have no valid levels selected:"

            For Each ls_cat As String In llst_noValidLevelCats
                ls_message &= Environment.NewLine & "  - " & ls_cat
            Next

            MessageBox.Show(ls_message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            Return False

        End If

        Return True

    End Function

    ''' <summary>
    ''' In select mode, a selected node that is not a category blocks closing. With no node selected
    ''' the form still closes with OK, and SelectedCategoryID returns whatever io_selectedCategory
    ''' already held.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try

            If ib_showInSelectMode Then
                If Not io_ucCategoryTreeView.tvCategories.SelectedNode Is Nothing Then
                    io_selectedCategory = TryCast(io_ucCategoryTreeView.tvCategories.SelectedNode.Tag, Category)
                    If io_selectedCategory Is Nothing Then
                        MessageBox.Show("You need to select a category from the tree first.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If
            End If

            Me.DialogResult = Windows.Forms.DialogResult.OK

            Me.Close()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the valid-level checkboxes for the selected node. It walks up to the root, because
    ''' the levels belong to the root category. For example, a root valid only on COMPANY and LEAD
    ''' checks those two boxes and leaves ALL unchecked.
    ''' </summary>
    Private Sub updateFormControls()
        Dim ldb_validOnLevel As Boolean, ldb_allLevels As Boolean = True
        Dim llo_category As Category, llo_rootCategory As Category, lo_treeNode As TreeNode, lo_rootNode As TreeNode



        lo_treeNode = io_ucCategoryTreeView.tvCategories.SelectedNode
        If Not lo_treeNode Is Nothing Then
            llo_category = TryCast(lo_treeNode.Tag, Category)

            lo_rootNode = lo_treeNode
            Do While Not lo_rootNode.Parent Is Nothing
                lo_rootNode = lo_rootNode.Parent
            Loop
            llo_rootCategory = TryCast(lo_rootNode.Tag, Category)
        End If

        ' With no selection, or with a node or root that is not a category, the group is disabled
        ' and every checkbox is cleared. ib_loadingSavedValues keeps those changes from being
        ' recorded.
        If lo_treeNode Is Nothing OrElse llo_category Is Nothing OrElse llo_rootCategory Is Nothing Then
            Me.gbValidLevels.Enabled = False
            ib_loadingSavedValues = True
            Dim lc_control As Control
            For Each lc_control In gbValidLevels.Controls
                If TypeOf lc_control Is CheckBox Then
                    CType(lc_control, CheckBox).Checked = False
                End If
            Next

            ib_loadingSavedValues = False
        Else
            ib_loadingSavedValues = True
            Me.gbValidLevels.Enabled = True

            For Each lo_control As Control In gbValidLevels.Controls
                If TypeOf lo_control Is CheckBox Then
                    If Not lo_control.Tag Is Nothing AndAlso Not String.IsNullOrEmpty(lo_control.Tag) Then
                        ldb_validOnLevel = llo_rootCategory.IsValidOnLevel(lo_control.Tag.ToString)
                        ' ldb_allLevels stays True only if the root is valid on every tagged
                        ' level. The ALL box follows from it.
                        ldb_allLevels = ldb_allLevels And ldb_validOnLevel
                        CType(lo_control, CheckBox).Checked = ldb_validOnLevel
                    End If
                End If
            Next
            Me.chkAllLevels.Checked = ldb_allLevels
            ib_loadingSavedValues = False

            ' Child nodes show their root's levels read-only. Only a selected root can change
            ' them.
            Me.gbValidLevels.Enabled = lo_treeNode.Parent Is Nothing

        End If


        ' Users without update rights never get an editable group, whatever the selection.
        If Not CanUpdateSystem() Then
            Me.gbValidLevels.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Moves io_moveSourceNode to the end of io_moveTargetNode's children, first in the tree and
    ''' then as a move-parent transaction. processDeleteNode also calls it to lift children up to
    ''' the deleted node's parent.
    ''' </summary>
    Private Sub processMoveAsChild()
        Dim lo_category As Category, llo_targetCat As Category

        If io_moveSourceNode Is Nothing OrElse io_moveTargetNode Is Nothing Then
            Exit Sub
        End If


        lo_category = TryCast(io_moveSourceNode.Tag, Category)
        llo_targetCat = TryCast(io_moveTargetNode.Tag, Category)
        If lo_category Is Nothing OrElse llo_targetCat Is Nothing Then
            Exit Sub
        End If


        ' The node must be detached from its current parent before it is added elsewhere, because
        ' a TreeNode can belong to only one collection.
        io_moveSourceNode.Remove()
        io_moveTargetNode.Nodes.Add(io_moveSourceNode)
        io_moveTargetNode.Expand()
        io_ucCategoryTreeView.tvCategories.Refresh()
        io_moveSourceNode.EnsureVisible()


        io_ucCategoryTreeView.SortTree()


        ' Nodes.Count is read after the add, so the position passed counts the moved node. For
        ' example, a target with 3 children passes 4.
        io_transactionStore.AddMoveParentTransaction(lo_category, llo_targetCat, io_moveTargetNode.Nodes.Count)


    End Sub

    ''' <summary>
    ''' Moves io_moveSourceNode directly above or below io_moveTargetNode. It records a parent
    ''' change when needed, then a sequence change, and then repeats the move in the tree.
    ''' </summary>
    Private Sub processMoveAsSibling(ByVal ab_moveBelowTarget As Boolean)
        Dim lo_category As Category, llo_targetCat As Category, lo_pCat As Category, li_index As Integer, lo_nodes As TreeNodeCollection

        If io_moveSourceNode Is Nothing OrElse io_moveTargetNode Is Nothing Then
            Exit Sub
        End If

        lo_category = TryCast(io_moveSourceNode.Tag, Category)
        llo_targetCat = TryCast(io_moveTargetNode.Tag, Category)
        If lo_category Is Nothing OrElse llo_targetCat Is Nothing Then
            Exit Sub
        End If
        ' lo_pCat is the target's parent category, or Nothing when the target is a root. That
        ' becomes the source's new parent.
        If io_moveTargetNode.Parent Is Nothing Then
            lo_pCat = Nothing
        Else
            lo_pCat = TryCast(io_moveTargetNode.Parent.Tag, Category)
        End If

        'Updata categories structure:
        If Not io_moveSourceNode.Parent Is Nothing OrElse Not io_moveTargetNode.Parent Is Nothing Then
            ' A parent change is recorded only when at least one of the two nodes is not a root
            ' and the nodes do not already share a parent. A move between two roots, or inside one
            ' parent, only records a sequence change.
            If io_moveSourceNode.Parent Is Nothing OrElse Not io_moveSourceNode.Parent.Equals(io_moveTargetNode.Parent) Then
                io_transactionStore.AddMoveParentTransaction(lo_category, lo_pCat, io_moveTargetNode.Nodes.Count)

            End If
        End If

        'Update sequences:
        If lo_pCat Is Nothing Then

            ' Parent ID 0 is passed for the top level when the target is a root.
            io_transactionStore.AddChangeSequenceTransaction(0, lo_category.ID, llo_targetCat.ID, ab_moveBelowTarget)

        Else
            io_transactionStore.AddChangeSequenceTransaction(lo_pCat.ID, lo_category.ID, llo_targetCat.ID, ab_moveBelowTarget)
        End If

        ' The source is removed before IndexOf runs, so the index is correct even when both nodes
        ' share a parent. For example, moving A below C in A, B, C leaves B, C, where C has index
        ' 1, and A is inserted at index 2, giving B, C, A.
        io_moveSourceNode.Remove()
        If io_moveTargetNode.Parent Is Nothing Then
            lo_nodes = io_ucCategoryTreeView.tvCategories.Nodes
        Else
            lo_nodes = io_moveTargetNode.Parent.Nodes
        End If

        li_index = lo_nodes.IndexOf(io_moveTargetNode)
        If ab_moveBelowTarget Then
            li_index = li_index + 1
        End If
        lo_nodes.Insert(li_index, io_moveSourceNode)

        io_ucCategoryTreeView.tvCategories.Refresh()
        io_moveSourceNode.EnsureVisible()

        ' With auto-sort on, the tree control can re-order the node away from the spot just
        ' inserted.
        io_ucCategoryTreeView.SortTree()

    End Sub

    ''' <summary>
    ''' Creates a category next to the selected node. It builds the category with a sort sequence of
    ''' one more than the current sibling count, times 10. For example, 3 siblings give 40. It
    ''' queues the create and then positions the node through processMoveAsSibling.
    ''' </summary>
    Private Sub processCreateNewAsSibling(ByVal ab_moveBelowTarget As Boolean, Optional ByVal as_name As String = "")
        Dim ldo_newCategory As Category, lo_pCat As Category = Nothing


        io_moveTargetNode = io_ucCategoryTreeView.tvCategories.SelectedNode
        If io_moveTargetNode Is Nothing Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(as_name) Then
            as_name = "New Category"
        End If

        If io_moveTargetNode.Parent Is Nothing Then

            ldo_newCategory = New Category(as_name, Nothing, (io_ucCategoryTreeView.tvCategories.Nodes.Count + 1) * 10)

        Else

            lo_pCat = TryCast(io_moveTargetNode.Parent.Tag, Category)
            ' A non-root target whose parent node is not a category cannot host a sibling, so
            ' nothing is created.
            If lo_pCat Is Nothing Then
                Exit Sub
            End If

            ldo_newCategory = New Category(as_name, lo_pCat, (io_moveTargetNode.Parent.Nodes.Count + 1) * 10)
        End If

        io_transactionStore.AddNewCategoryTransaction(ldo_newCategory, lo_pCat)

        ' The new node is handed to processMoveAsSibling through io_moveSourceNode.
        ' io_moveTargetNode was already set to the selected node above.
        io_moveSourceNode = ldo_newCategory.AsTreeNode()


        processMoveAsSibling(ab_moveBelowTarget)

        ib_addingNewNode = True
        ' Editing starts right away. With ib_addingNewNode set, AfterLabelEdit insists on a valid
        ' name before adding mode ends.
        io_moveSourceNode.BeginEdit()
    End Sub

    ''' <summary>
    ''' Creates a category as the last child of the selected node and opens its name for editing.
    ''' The sort sequence is the child count plus one, times 10.
    ''' </summary>
    Private Sub processCreateNewAsChild(Optional ByVal as_name As String = "")
        Dim lo_pCat As Category, ldo_newCategory As Category, li_membershipCount As Integer = 0

        io_moveTargetNode = io_ucCategoryTreeView.tvCategories.SelectedNode
        If io_moveTargetNode Is Nothing Then
            Exit Sub
        End If

        lo_pCat = TryCast(io_moveTargetNode.Tag, Category)
        If lo_pCat Is Nothing Then
            Exit Sub
        End If
        If String.IsNullOrEmpty(as_name) Then
            as_name = "New Category"
        End If

        ' Only the parent's own memberships are counted. If any exist, the user must confirm,
        ' because the warning says they will be deleted when the category gains a child.
        li_membershipCount = DataSource.CountMembershipsFrom(New Category() {lo_pCat}.ToList())

        If li_membershipCount > 0 Then
            If MessageBox.Show(li_membershipCount.ToString & " memberships have been found for the category " & lo_pCat.Name & "." & Environment.NewLine & _
                                "If you continue to add a new child under this category the memberships will be deleted." & Environment.NewLine & _
                                "Are you sure you want to continue?", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then

                Exit Sub
            End If
        End If

        ldo_newCategory = New Category(as_name, lo_pCat, (io_moveTargetNode.Nodes.Count + 1) * 10)
        io_transactionStore.AddNewCategoryTransaction(ldo_newCategory, lo_pCat)

        io_moveSourceNode = ldo_newCategory.AsTreeNode()

        io_moveTargetNode.Nodes.Add(io_moveSourceNode)
        io_moveTargetNode.Expand()

        io_ucCategoryTreeView.tvCategories.Refresh()
        io_moveSourceNode.EnsureVisible()

        ib_addingNewNode = True
        io_moveSourceNode.BeginEdit()

    End Sub

    ''' <summary>
    ''' Adds a top-level category at the end of the root list and queues its create transaction. For
    ''' example, with 2 roots it gets sort sequence 30. The node then opens for naming in adding
    ''' mode.
    ''' </summary>
    Private Sub processCreateNewRootCategory(Optional ByVal as_name As String = "")

        If String.IsNullOrEmpty(as_name) Then
            as_name = "New Category"
        End If

        Dim ll_sortSequence As Integer = (io_ucCategoryTreeView.tvCategories.Nodes.Count + 1) * 10
        Dim ldo_newCategory As Category = New Category(as_name, Nothing, ll_sortSequence)
        io_transactionStore.AddNewCategoryTransaction(ldo_newCategory, Nothing)

        Dim lo_newNode As TreeNode = ldo_newCategory.AsTreeNode()
        io_ucCategoryTreeView.tvCategories.Nodes.Add(lo_newNode)

        lo_newNode.Expand()
        io_ucCategoryTreeView.tvCategories.Refresh()

        lo_newNode.EnsureVisible()

        ib_addingNewNode = True

        lo_newNode.BeginEdit()

    End Sub

    ''' <summary>
    ''' Deletes the category of ao_node after prompts and checks, and records only that category's
    ''' delete transaction. Descendants are either added to llst_categories for the usage checks, or
    ''' first moved up to the parent.
    ''' </summary>
    Private Sub processDeleteNode(ByVal ao_node As TreeNode)
        Dim llst_categories As New List(Of Category)
        Dim lb_purgeCats As Boolean = False
        Dim lo_category As Category, ls_message As String


        lo_category = TryCast(ao_node.Tag, Category)
        If lo_category Is Nothing Then
            Exit Sub
        End If
        llst_categories.Add(lo_category)


        ' With children the user decides. Yes includes all descendants in the checks. No keeps the
        ' children by moving them to the parent, which a root does not have. Cancel stops.
        If ao_node.Nodes.Count > 0 Then
            Dim ldr_response As DialogResult = MessageBox.Show("Category to be deleted has sub categories." & Environment.NewLine & _
                                                          "Do you want to delete these as well? If not they will be moved under the parent category.", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
            If ldr_response = System.Windows.Forms.DialogResult.Yes Then
                llst_categories.AddRange(io_ucCategoryTreeView.GetDesendantCategoriesFromNode(ao_node, New List(Of Category)))
                lb_purgeCats = False
            ElseIf ldr_response = Windows.Forms.DialogResult.No Then
                lb_purgeCats = True
                If ao_node.Parent Is Nothing Then
                    MessageBox.Show("Unable to delete selected category," & Environment.NewLine & _
                                    "it does not have a parent to move its children to.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If


        ' Any profile using any listed category blocks the delete entirely. Memberships only need
        ' a confirmation.
        If DataSource.CountProfilesThatIncludeAnyCategoryIn(llst_categories) > 0 Then
            'Check if any profile currently uses any category in llst_categories:
            ls_message = "Unable to delete category." & Environment.NewLine & _
                          "The category to delete "
            If llst_categories.Count > 1 Then
                ls_message &= "and/or one of its sub categories "
            End If

            ls_message &= "is currently in use on a profile."

            MessageBox.Show(ls_message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        'Check if memberships exists on category or its sub categories and ask user if should delete anyway:
        If DataSource.CountMembershipsFrom(llst_categories) > 0 Then
            If MessageBox.Show("Memberships have been found for the category to delete. If you continue and delete this category memberships will be deleted too." & Environment.NewLine & _
                                "Are you sure you want to continue?", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then

                Exit Sub
            End If
        End If


        ' Moves each first child in turn to the grandparent. processMoveAsChild detaches it, so
        ' the loop ends when ao_node has no children left. BeginUpdate and EndUpdate avoid a
        ' repaint for each move.
        If lb_purgeCats Then
            io_ucCategoryTreeView.tvCategories.BeginUpdate()
            While ao_node.Nodes.Count > 0

                io_moveSourceNode = ao_node.Nodes(0)
                io_moveTargetNode = ao_node.Parent
                processMoveAsChild()
            End While
            io_ucCategoryTreeView.tvCategories.EndUpdate()
        End If


        io_transactionStore.AddDeleteCategoryTransaction(lo_category)

        ao_node.Remove()

        io_ucCategoryTreeView.tvCategories.Refresh()

        ' If the delete left nothing selected, the level checkboxes are cleared and disabled
        ' without recording changes.
        If io_ucCategoryTreeView.tvCategories.SelectedNode Is Nothing Then
            ib_loadingSavedValues = True
            gbValidLevels.Enabled = False
            For Each lo_control As Control In gbValidLevels.Controls
                If TypeOf lo_control Is CheckBox Then
                    If Not lo_control.Tag Is Nothing AndAlso Not String.IsNullOrEmpty(lo_control.Tag) Then
                        CType(lo_control, CheckBox).Checked = False
                    End If
                End If
            Next
            ib_loadingSavedValues = False
        End If


    End Sub

    ''' <summary>
    ''' Returns False, and records nothing, when the node has no category or SetName rejects the
    ''' name. AfterLabelEdit uses that result to cancel the edit.
    ''' </summary>
    Private Function processRename(ByVal ao_category As Category, ByVal as_name As String) As Boolean
        If ao_category Is Nothing Then
            Return False
        End If

        If Not ao_category.SetName(as_name) Then
            Return False
        End If

        Me.io_transactionStore.AddRenameCategoryTransaction(ao_category)

        Return True

    End Function

    ''' <summary>
    ''' Applies one checkbox change to the selected node's category. The group is only enabled for
    ''' roots, so this is the root category. A transaction is marked only when UpdateValidLevel
    ''' reports an actual change.
    ''' </summary>
    Private Sub processValidLevelChange(ByVal as_level As String, ByVal ab_value As Boolean)
        Dim lo_category As Category, lo_node As TreeNode

        lo_node = Me.io_ucCategoryTreeView.tvCategories.SelectedNode

        If lo_node Is Nothing Then
            Exit Sub
        End If


        lo_category = TryCast(lo_node.Tag, Category)

        If lo_category Is Nothing Then
            Exit Sub
        End If

        If lo_category.UpdateValidLevel(as_level, ab_value) Then
            io_transactionStore.HaveAlteredValidLevelsOn(lo_category)
        End If
    End Sub


    ''' <summary>
    ''' The empty-tree hint is hidden as soon as the first root is added.
    ''' </summary>
    Private Sub cmNewCategory_AddNewMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmNewCategory_AddNewMenuItem.Click
        Try
            lblNewTreeInstructions.Visible = False
            processCreateNewRootCategory()

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmEditNode_InsertAboveMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmEditNode_InsertAboveMenuItem.Click
        Try
            processCreateNewAsSibling(False)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmEditNode_InsertBelowMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmEditNode_InsertBelowMenuItem.Click
        Try
            processCreateNewAsSibling(True)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmEditNode_InsertChildOfMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmEditNode_InsertChildOfMenuItem.Click
        Try
            processCreateNewAsChild()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmEditNode_DeleteMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmEditNode_DeleteMenuItem.Click
        Try
            processDeleteNode(io_ucCategoryTreeView.tvCategories.SelectedNode)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmEditNode_EditMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmEditNode_EditMenuItem.Click
        Try

            ' Relies on the right click having selected the node before this menu opened.
            io_ucCategoryTreeView.tvCategories.SelectedNode.BeginEdit()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmEditNode_CopyNameMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmEditNode_CopyNameMenuItem.Click
        Try

            'Copy selected node's name to clipboard:
            If io_ucCategoryTreeView.tvCategories.SelectedNode Is Nothing Then
                Return
            End If

            ' A clipboard failure is swallowed here, so a busy clipboard does not reach the
            ' general error handler.
            Try
                Clipboard.Clear()
                Clipboard.SetText(io_ucCategoryTreeView.tvCategories.SelectedNode.Text)
            Catch ex As Exception
                'just do nothing (unable to copy text to clipboard - probably another event holding clipboard at the moment)
            End Try

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmEditNode_CancelMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmEditNode_CancelMenuItem.Click

    End Sub

    Private Sub cmMoveNode_AboveMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmMoveNode_AboveMenuItem.Click
        Try
            processMoveAsSibling(False)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmMoveNode_BelowMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmMoveNode_BelowMenuItem.Click
        Try
            processMoveAsSibling(True)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmMoveNode_AsChildOfMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmMoveNode_AsChildOfMenuItem.Click
        Try
            processMoveAsChild()
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub cmMoveNode_CancelMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmMoveNode_CancelMenuItem.Click

    End Sub

    ''' <summary>
    ''' Shared handler for every checkbox in gbValidLevels. It does nothing while
    ''' ib_loadingSavedValues is set.
    ''' </summary>
    Private Sub gbValidLevels_chk_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lo_control As Control, lb_allChecked As Boolean, lo_checkBox As CheckBox
        Try

            If Not ib_loadingSavedValues And TypeOf (sender) Is CheckBox Then
                lo_checkBox = CType(sender, CheckBox)
                ' An untagged box is the ALL box. Its state is copied to every checkbox in the
                ' group. Each tagged box then re-enters this handler and records its own level
                ' change, while ib_checkingAll stops them from recomputing ALL.
                If (lo_checkBox.Tag Is Nothing OrElse String.IsNullOrEmpty(lo_checkBox.Tag)) And Not ib_checkingAll Then
                    'i.e. ALL has changed!!

                    ib_checkingAll = True

                    For Each lo_control In Me.gbValidLevels.Controls
                        If TypeOf (lo_control) Is CheckBox Then
                            CType(lo_control, CheckBox).Checked = lo_checkBox.Checked
                        End If
                    Next
                    ib_checkingAll = False

                ElseIf Not lo_checkBox.Tag Is Nothing OrElse Not String.IsNullOrEmpty(lo_checkBox.Tag) Then
                    ' Records the level change, then recomputes ALL from the tagged boxes unless
                    ' an ALL cascade is running. For example, unchecking any one level clears ALL,
                    ' and checking the last unchecked one sets it.
                    Me.processValidLevelChange(CStr(lo_checkBox.Tag), lo_checkBox.Checked)
                    If Not Me.ib_checkingAll Then
                        'Update ALL if necessary...
                        lb_allChecked = True
                        For Each lo_control In Me.gbValidLevels.Controls
                            If TypeOf (lo_control) Is CheckBox Then
                                lo_checkBox = CType(lo_control, CheckBox)
                                If Not lo_checkBox.Tag Is Nothing AndAlso Not String.IsNullOrEmpty(lo_checkBox.Tag) Then
                                    If Not lo_checkBox.Checked Then
                                        lb_allChecked = False
                                    End If
                                End If
                            End If
                        Next
                        'Set ALL box to match the individual boxes:
                        ib_checkingAll = True
                        ' ib_checkingAll is set so this change to ALL does not cascade back to the
                        ' level boxes.
                        chkAllLevels.Checked = lb_allChecked
                        ib_checkingAll = False
                    End If
                End If


            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Escape closes the form with Cancel only when no node is being named or edited. Otherwise it
    ''' is left to cancel the label edit. The key is always passed on to the base class.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            'Make sure press escape while editing node text does not close form:
            If Not Me.ib_addingNewNode AndAlso (io_ucCategoryTreeView.tvCategories.SelectedNode Is Nothing OrElse Not _
                io_ucCategoryTreeView.tvCategories.SelectedNode.IsEditing) Then

                'Not currently editing a node - so close form:
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Right-clicking the empty-tree hint opens the same new-category menu as right-clicking empty
    ''' tree space.
    ''' </summary>
    Private Sub lblNewTreeInstructions_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblNewTreeInstructions.MouseDown
        Try
            If e.Button = MouseButtons.Right Then
                'Right click on white space - show header menu for adding new category:
                Me.cmNewCategory.Show(io_ucCategoryTreeView.tvCategories, e.X, e.Y)
            End If

        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
