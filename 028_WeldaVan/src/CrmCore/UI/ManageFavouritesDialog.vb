' Lets the user build a favourites list of report menu items in one tree from the report menu in
' another tree, then writes that list back to storage. Load reloads the report menu, fills both
' trees and wires three drag-drop helpers: menu to favourites copies, favourites to favourites
' reorders, and favourites to menu removes. Copying an item that is already a favourite replaces
' the older copy, so each item Id appears once at the top level. Save replaces the user's stored
' favourites with the current top-level nodes in their on-screen order, and closing disposes every
' node image in both trees.
Imports WeldaVan.DataWindow
Imports WeldaVan.CrmCore.UI.CustomTreeView

Namespace CrmCore.UI
Friend Class ManageFavouritesDialog
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Icon = CrmHostForm.Instance.Icon
    End Sub

    ''' <summary>
    ''' Copies menu nodes into the favourites tree; its NodeSent event drives duplicate removal.
    ''' </summary>
    Private WithEvents _menuDD As TreeViewDragDropHelper(Of CustomTreeView, CustomTreeNode)
    ''' <summary>
    ''' Reorders nodes within the favourites tree.
    ''' </summary>
    Private WithEvents _favDD As TreeViewDragDropHelper(Of CustomTreeView, CustomTreeNode)
    ''' <summary>
    ''' Dropping a favourite back on the menu removes it from favourites rather than adding it to
    ''' the menu.
    ''' </summary>
    Private WithEvents _favToMenuDD As TreeViewDragDropHelper(Of CustomTreeView, CustomTreeNode)
    Private Sub ManageFavouritesDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.DisposeImages(tvFavourites.Nodes)
        Me.DisposeImages(tvMenu.Nodes)
    End Sub
    ''' <summary>
    ''' Walks the whole subtree, so images on nested nodes are freed too, not only those on
    ''' top-level nodes.
    ''' </summary>
    Private Sub DisposeImages(ByVal nodes As IList(Of CustomTreeView.CustomTreeNode))
        For Each node As CustomTreeView.CustomTreeNode In nodes
            If node.Image IsNot Nothing Then
                node.Image.Dispose()
            End If
            Me.DisposeImages(node.Nodes)
        Next
    End Sub
    Private Sub ManageFavouritesDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reloads before building the trees so both reflect current stored data.
        ReportMenu.Reload()

        Dim objIDMap As New Dictionary(Of String, CustomTreeView.CustomTreeNode)
        Dim objUsed As New List(Of CustomTreeView.CustomTreeNode)
        _menuDD = New TreeViewDragDropHelper(Of CustomTreeView, CustomTreeView.CustomTreeNode)(tvMenu, tvFavourites, NodeMoveMethod.Clone)
        _favDD = New TreeViewDragDropHelper(Of CustomTreeView, CustomTreeView.CustomTreeNode)(tvFavourites, tvFavourites, NodeMoveMethod.Move)
        _favToMenuDD = New TreeViewDragDropHelper(Of CustomTreeView, CustomTreeView.CustomTreeNode)(tvFavourites, tvMenu, NodeMoveMethod.Remove) With {
            .DrawLine = False
        }
        For Each objNode As CustomTreeView.CustomTreeNode In ReportMenu.GetMenuNodes(WeldaVan.UI.Resources.ResourceManager.ImageSize.Size_16)
            tvMenu.Nodes.Add(objNode)
        Next
        For Each objNode As CustomTreeView.CustomTreeNode In ReportMenu.GetFavouritesNodes(False, WeldaVan.UI.Resources.ResourceManager.ImageSize.Size_16)
            tvFavourites.Nodes.Add(objNode)
        Next

        ' Keeps the dialog open until Save or Cancel sets a result.
        Me.DialogResult = DialogResult.None
    End Sub
    Private Sub _menuDD_NodeSent(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles _menuDD.NodeSent
        Dim objNewNode As TreeNode = Nothing

        ' Stores the image on the node that arrived in favourites.
        CType(e.Node, CustomTreeNode).StoreImage()
        ' Only top-level favourites are checked, and the node just sent is skipped so the lookup
        ' finds the older copy with the same Id.
        For Each objNode As TreeNode In tvFavourites.Nodes
            If objNode IsNot e.Node AndAlso CType(objNode.Tag, ReportMenu.Item).Id = CType(e.Node.Tag, ReportMenu.Item).Id Then
                objNewNode = objNode
                Exit For
            End If
        Next
        If objNewNode IsNot Nothing Then
            objNewNode.Remove()
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Try
            If Me.tvMenu.SelectedNode IsNot Nothing Then
                Dim node As New CustomTreeNode(Me.tvMenu.SelectedNode.Text)
                node.Tag = Me.tvMenu.SelectedNode.Tag
                ' Runs the same drop path as a drag, so the NodeSent duplicate removal applies
                ' here as well.
                Me._menuDD.TriggerDrop(Me.tvMenu, Me.tvMenu.SelectedNode, DragDropEffects.All)
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try

        ' Resets the result so this click does not close the dialog, even after an error.
        Me.DialogResult = DialogResult.None
    End Sub
    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If Me.tvFavourites.SelectedNode IsNot Nothing Then
            Me.tvFavourites.SelectedNode.Remove()
        End If
    End Sub
    Private Sub btnRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAll.Click
        Me.tvFavourites.Nodes.Clear()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            Using ds As WeldaVan.DataWindow.DataStore = New DataStore("d_list_system_reportsfavs_save", App.SharedInstance)
                ' A negative Retrieve result counts as failure; the exception goes to the handler
                ' below and the dialog stays open.
                If ds.Retrieve() < 0 Then
                    Throw New ApplicationException("Error retrieving favourites report")
                End If

                ' Rows are deleted one at a time from row 1 until none are left, so the whole
                ' stored list is cleared before rewriting.
                Do While ds.RowCount > 0
                    ds.DeleteRow(1)
                Loop

                ' Only top-level favourites are saved; child nodes are ignored.
                For Each objNode As CustomTreeNode In Me.tvFavourites.Nodes
                    Dim objItem As ReportMenu.Item = objNode.GetTag(Of ReportMenu.Item)()
                    Dim i As Integer = ds.InsertRow(0)
                    ds.SetItem(i, "menuitemid", objItem.Id)
                    ds.SetItem(i, "userid", App.SharedInstance.GetUserID())
                    ' RowCount includes the row just inserted and all old rows are gone, so the
                    ' first favourite gets "10", the second "20", and so on, keeping tree order.
                    ds.SetItem(i, "sequence", CStr(ds.RowCount * 10))
                Next
                ds.Save(True)
            End Using

            ' Reached only if the save raised no exception.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
