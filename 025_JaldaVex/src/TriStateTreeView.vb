''' <summary>
''' Tree view whose check boxes have three states, kept in StateImageIndex: 0 unchecked, 1 checked,
''' 2 partly checked (Checked is True, but not every child is fully checked). Checking or
''' unchecking a node does the same to its loaded descendants and updates its ancestors.
''' BeforeNodeClicked lets the owner cancel a check box click.
''' </summary>
Public Class TriStateTreeView
    Inherits TreeView

    Public Event BeforeNodeClicked(ByVal ao_node As TreeNode, ByRef ab_cancel As Boolean)

    Private ib_updating As Boolean

    Public Sub New()
        Me.StateImageList = New ImageList()
        For Each lo_state As ButtonState In {ButtonState.Normal, ButtonState.Checked, ButtonState.Checked Or ButtonState.Inactive}
            Dim lo_image As New Bitmap(16, 16)
            Using lo_graphics As Graphics = Graphics.FromImage(lo_image)
                ControlPaint.DrawCheckBox(lo_graphics, 2, 2, 12, 12, lo_state Or ButtonState.Flat)
            End Using
            Me.StateImageList.Images.Add(lo_image)
        Next
    End Sub

    Protected Overrides Sub OnBeforeCheck(ByVal e As TreeViewCancelEventArgs)
        If Not ib_updating AndAlso e.Action <> TreeViewAction.Unknown Then
            Dim lb_cancel As Boolean = False
            RaiseEvent BeforeNodeClicked(e.Node, lb_cancel)
            e.Cancel = lb_cancel
        End If
        MyBase.OnBeforeCheck(e)
    End Sub

    Protected Overrides Sub OnAfterCheck(ByVal e As TreeViewEventArgs)
        If Not ib_updating Then
            ib_updating = True
            Try
                setState(e.Node, e.Node.Checked)
                Dim lo_parent As TreeNode = e.Node.Parent
                While lo_parent IsNot Nothing
                    Dim li_full As Integer = 0, li_any As Integer = 0
                    For Each lo_child As TreeNode In lo_parent.Nodes
                        If lo_child.Checked Then li_any += 1
                        If lo_child.Checked AndAlso lo_child.StateImageIndex <> 2 Then li_full += 1
                    Next
                    lo_parent.Checked = li_any > 0
                    lo_parent.StateImageIndex = If(li_any = 0, 0, If(li_full = lo_parent.Nodes.Count, 1, 2))
                    lo_parent = lo_parent.Parent
                End While
            Finally
                ib_updating = False
            End Try
        End If
        MyBase.OnAfterCheck(e)
    End Sub

    Private Sub setState(ByVal ao_node As TreeNode, ByVal ab_checked As Boolean)
        ao_node.StateImageIndex = If(ab_checked, 1, 0)
        For Each lo_child As TreeNode In ao_node.Nodes
            lo_child.Checked = ab_checked
            setState(lo_child, ab_checked)
        Next
    End Sub

End Class
