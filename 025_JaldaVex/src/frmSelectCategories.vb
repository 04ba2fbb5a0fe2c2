''' <summary>
''' Picks categories on a tree with check boxes: a record's memberships (saved on OK as the
''' difference from what it had) or a profile's member-of / not-member-of criteria (the caller
''' saves NodesCheckedByCategoryID).
''' </summary>
Public Class frmSelectCategories
    Inherits System.Windows.Forms.Form

    Private io_member As Member
    Private WithEvents io_tree As ucCategoryTreeView
    ''' <summary>
    ''' Filled by LeafNodeChecked and keyed by category ID, so a second event for the same category
    ''' replaces the first. It keeps nodes that are now unchecked too, which lets btnOK_Click spot
    ''' removals.
    ''' </summary>
    Private io_leafNodes As New Dictionary(Of Integer, TreeNode)
    ''' <summary>
    ''' Stays -1 unless FindAndSelectCategoryOnLoad is called first; Load then finds no node to
    ''' select unless one is named "-1".
    ''' </summary>
    Private ii_categoryToSelect As Integer = -1
    Private WithEvents btnOK As New Button With {.Text = "OK", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Private btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    Public Sub New(ByVal ao_member As Member)
        ' Offers the member's own level and the levels above it. For example, CONTACT gives
        ' COMPANY, DIVISION and CONTACT, in that order.
        Me.New(ao_member, New ucCategoryTreeView(ucCategoryTreeView.ControlMode.SelectItems, GetCategoryLevelsForThisAndAbove(ao_member.MemberType)))
    End Sub

    ''' <summary>Only the given categories are offered as roots.</summary>
    Public Sub New(ByVal ao_member As Member, ByVal ao_categoryIDs As Integer())
        Me.New(ao_member, New ucCategoryTreeView(ucCategoryTreeView.ControlMode.SelectItems, ao_categoryIDs))
    End Sub

    Public Sub New(ByVal ao_profile As Profile, ByVal ab_memberOf As Boolean, ByVal ab_notMemberOf As Boolean)
        ' With no member, the private constructor skips LoadSelectedForMember and OK saves
        ' nothing. The profile's criteria are loaded afterwards instead.
        Me.New(Nothing, New ucCategoryTreeView(ucCategoryTreeView.ControlMode.ProfileMgr, AllCategoryLevels))
        io_tree.LoadSelectedForProfile(ao_profile, ab_memberOf, ab_notMemberOf, New List(Of Category))
    End Sub

    Private Sub New(ByVal ao_member As Member, ByVal ao_tree As ucCategoryTreeView)
        io_member = ao_member
        ' Assigning to the WithEvents field hooks LeafNodeChecked before the loading at the end of
        ' this constructor. Any node reported while loading therefore reaches io_leafNodes.
        io_tree = ao_tree
        Me.Text = "Select Categories"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(320, 460)
        io_tree.SetBounds(0, 0, 320, 420)
        io_tree.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        btnOK.SetBounds(152, 428, 75, 23)
        btnCancel.SetBounds(236, 428, 75, 23)
        Me.Controls.AddRange(New Control() {io_tree, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        If io_member IsNot Nothing Then io_tree.LoadSelectedForMember(io_member)
    End Sub

    ''' <summary>The checked leaf categories, by category ID.</summary>
    Public ReadOnly Property NodesCheckedByCategoryID() As Dictionary(Of Integer, TreeNode)
        Get
            ' Returns a new, filtered dictionary, so changing it does not affect io_leafNodes.
            Return io_leafNodes.Where(Function(lo_kvp) lo_kvp.Value.Checked).ToDictionary(Function(lo_kvp) lo_kvp.Key, Function(lo_kvp) lo_kvp.Value)
        End Get
    End Property

    ''' <summary>
    ''' Call this before the form is shown, because Load reads the ID only once.
    ''' </summary>
    Public Sub FindAndSelectCategoryOnLoad(ByVal ai_categoryID As Integer)
        ii_categoryToSelect = ai_categoryID
    End Sub

    Private Sub frmSelectCategories_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Find matches on node Name across all depths, so the tree must name each node with its
        ' category ID as text.
        Dim la_nodes() As TreeNode = io_tree.tvCategories.Nodes.Find(ii_categoryToSelect.ToString, True)
        If la_nodes.Length > 0 Then
            io_tree.tvCategories.SelectedNode = la_nodes(0)
            la_nodes(0).EnsureVisible()
        End If
    End Sub

    Private Sub io_tree_LeafNodeChecked(ByVal ao_node As TreeNode) Handles io_tree.LeafNodeChecked
        ' The Tag must hold a Category, or DirectCast throws.
        io_leafNodes(DirectCast(ao_node.Tag, Category).ID) = ao_node
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            If io_member IsNot Nothing Then
                ' Saves only the difference. With memberships {3, 5} and entries 3 unchecked, 5
                ' checked and 7 checked, it removes 3, adds 7 and leaves 5 alone.
                Dim lo_before As List(Of Integer) = DataSource.GetActualSelectedCategoriesForMember(io_member)
                Dim lo_members As New List(Of Member) From {io_member}
                For Each lo_kvp As KeyValuePair(Of Integer, TreeNode) In io_leafNodes
                    If lo_kvp.Value.Checked AndAlso Not lo_before.Contains(lo_kvp.Key) Then
                        DataSource.AddMembershipsToCategory(DirectCast(lo_kvp.Value.Tag, Category), lo_members)
                    ElseIf Not lo_kvp.Value.Checked AndAlso lo_before.Contains(lo_kvp.Key) Then
                        DataSource.RemoveMembershipsFromCategory(DirectCast(lo_kvp.Value.Tag, Category), lo_members)
                    End If
                Next
            End If
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            ' DialogResult is not set when an error is handled, so the dialog stays open.
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

End Class
