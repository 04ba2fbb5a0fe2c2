Namespace CrmCore.UI

  ''' <summary>
  ''' Source and Destination may be the same tree, which reorders nodes. Handlers are attached in
  ''' the constructor and never detached.
  ''' </summary>
  Friend Class TreeViewDragDropHelper(Of TTreeView As TreeView, TTreeNode As TreeNode)
#Region "Constructor"

    Public Sub New(source As TTreeView, destination As TTreeView, method As NodeMoveMethod)
      ' Initialize variables. 
      ' Set Options
      Me.Source = source
      Me.Destination = destination
      Me.Method = method
      Me.DrawLine = True

      ' Enable dragging
      AddHandler source.ItemDrag, AddressOf source_ItemDrag

      ' Enable Drag & Drop
      AddHandler destination.DragEnter, AddressOf destination_DragEnter
      AddHandler destination.DragDrop, AddressOf destination_DragDrop

      ' Show line
      AddHandler destination.DragOver, AddressOf destination_DragOver
      AddHandler destination.DragLeave, AddressOf destination_DragLeave
    End Sub

#End Region

    Public Event NodeSent As TreeViewEventHandler

    Public Property DrawLine As Boolean

    Private _source As TTreeView
    Public Property Source As TTreeView
      Get
        Return _source
      End Get
      Private Set(value As TTreeView)
        _source = value
      End Set
    End Property

    Private _destination As TTreeView
    Public Property Destination As TTreeView
      Get
        Return _destination
      End Get
      Private Set(value As TTreeView)
        _destination = value
      End Set
    End Property

    Private _method As NodeMoveMethod
    Public Property Method As NodeMoveMethod
      Get
        Return _method
      End Get
      Private Set(value As NodeMoveMethod)
        _method = value
      End Set
    End Property

    ''' <summary>
    ''' -1 means no insertion line is currently drawn.
    ''' </summary>
    Private _lastY As Integer = -1
    ''' <summary>
    ''' Set during DragOver and read at drop time to choose before or after the target.
    ''' </summary>
    Private _above As Boolean = False
    ''' <summary>
    ''' Tree the dragged node came from, recorded at DragEnter; a drop is acted on only when it is
    ''' Source.
    ''' </summary>
    Private _eventSource As TTreeView

    Private Sub destination_DragLeave([sender] As Object, e As EventArgs)
      Dim tree As TreeView = DirectCast([sender], TreeView)
      ' Clean up last line when mouse leaves the control.
      tree.Invalidate(New Rectangle(0, _lastY - 1, tree.Width, 3))
      _lastY = -1
    End Sub

    Private Sub destination_DragOver([sender] As Object, e As DragEventArgs)
      Dim node As TreeNode = TryCast(e.Data.GetData(GetType(TTreeNode)), TreeNode)
      Dim tree As TreeView = DirectCast([sender], TreeView)

      ' Only nodes retrieved as TTreeNode and coming from Source are handled; for anything else
      ' Effect is left unchanged.
      If node IsNot Nothing AndAlso node.TreeView Is Source Then ' Move/Copy
        e.Effect = DragDropEffects.Move
        ' draw line 
        ' Get the point. 
        Dim pt As Point = tree.PointToClient(Cursor.Position)
        ' See if there is a node underneath.
        Dim destinationNode As TreeNode = tree.GetNodeAt(pt)

        ' If empty, try find closest first visible node. 
        If destinationNode Is Nothing AndAlso tree.Nodes.Count > 0 Then
          ' Check if mouse is above the first node 
          If pt.Y < tree.Nodes(0).Bounds.Top Then
            ' Get first visible node. 
            destinationNode = tree.Nodes(0)
          Else
            ' Get last visible node. 
            destinationNode = tree.Nodes(tree.Nodes.Count - 1)
          End If
        End If

        ' Draw the line. 
        Using g As Graphics = tree.CreateGraphics()
          ' Handle no nodes found. 
          If destinationNode Is Nothing Then
            ' Empty tree: a bar as wide as the dragged node at a fixed position.
            g.FillRectangle(Brushes.Black, 2, 10, node.Bounds.Width, 2)
          Else
            ' Get part of header above node 
            Dim part As Integer = pt.Y - destinationNode.Bounds.Y
            ' A cursor above the chosen node counts as its top half. With a 16-pixel node, part 9
            ' or more selects the bottom edge, 8 or less the top.
            If part < 0 Then
              part = 0
            End If

            ' Init y
            Dim y As Integer = -1

            ' See if the item is in the top/bottom/middle of the node. 
            ' Dividing the height by 2 gives us the middle 
            If part > destinationNode.Bounds.Height / 2 Then
              ' Cursor in bottom half, draw at bottom. 
              _above = False
              ' Draw Bottom 
              If destinationNode.Bounds.Bottom <> _lastY Then
                ' y stays -1 when the line already sits on this edge, which skips redrawing.
                y = destinationNode.Bounds.Bottom
              End If
            Else
              ' Cursor in top half, draw at top  
              _above = True
              If destinationNode.Bounds.Top <> _lastY Then
                y = destinationNode.Bounds.Top
              End If
            End If

            ' draw line
            ' http://msdn.microsoft.com/en-us/library/system.windows.forms.control.invalidate.aspx
            If Me.DrawLine AndAlso y <> -1 Then
              ' A line at row 0 was drawn without the one-pixel shift, so its band starts at 0.
              If _lastY = 0 Then
                tree.Invalidate(New Rectangle(0, _lastY, tree.Width, 2))
              Else
                tree.Invalidate(New Rectangle(0, _lastY - 1, tree.Width, 2))
              End If
              _lastY = y

              ' Shifts the 2-pixel line to straddle the edge; a bottom of 48 fills rows 47 and 48.
              If y > 0 Then
                y = y - 1
              End If
              ' Draw line 
              g.FillRectangle(Brushes.Black, destinationNode.Bounds.Left, y, destinationNode.Bounds.Width, 2)
            End If
          End If
        End Using
      End If
    End Sub

    ''' <summary>
    ''' Also callable directly; a Nothing sourceTree keeps the source recorded at DragEnter. The
    ''' target comes from the current cursor position, not from a drop event.
    ''' </summary>
    Public Sub TriggerDrop(sourceTree As TTreeView, node As TTreeNode, effect As DragDropEffects)
      ' Get the point. 
      Dim pt As Point = Destination.PointToClient(Cursor.Position)

      ' Assign to the property
      If sourceTree IsNot Nothing Then
        _eventSource = sourceTree
      End If

      ' Remove the line. 
      Destination.Invalidate(New Rectangle(0, _lastY - 1, Destination.Width, 3))

      ' Reset last line y-location 
      _lastY = -1

      If _eventSource Is Source AndAlso effect <> DragDropEffects.None Then
        ' is move/copy, get the destination node
        ' See if there is a node underneath.
        Dim destinationNode As TreeNode = Destination.GetNodeAt(pt)

        'CHECK 3. Attempt REMOVE if flag
        ' With removal, we do not care about the destinationNode at all.
        If Me.Method = NodeMoveMethod.Remove Then
          ' Remove mode deletes the node and inserts nothing; NodeSent is not raised.
          node.Remove()

          'CHECK 1. Dropping on itself.
        ElseIf destinationNode Is CType(node, TreeNode) Then
          Return

          'begin the appropriate action.
        Else
          '2 possibilities now raming: Clone and Move.

          'Attempts to CLONE
          If Me.Method = NodeMoveMethod.Copy Then
            ' Copy leaves the original in place.
            node = DirectCast(node.Clone(), TTreeNode)

          ElseIf Me.Method = NodeMoveMethod.Move Then
            'Attempts MOVE flag aka REMOVE then COPY
            ' Only root nodes of Destination are valid targets; leave the node in place otherwise.
            If destinationNode IsNot Nothing AndAlso Destination.Nodes.IndexOf(destinationNode) = -1 Then Return
            node.Remove()
          Else
          ' this is not supported.
          Throw New NotImplementedException
          End If

          ' Drop on a node. 
          If destinationNode IsNot Nothing Then
            ' Get node index. 
            If Destination.Nodes.IndexOf(destinationNode) = -1 Then Return
            ' Only root nodes of Destination get this far. For Move the node was already removed,
            ' so these indexes exclude it when reordering within one tree.
            If _above Then
              ' Result: Insert before the node. 
              Destination.Nodes.Insert(Destination.Nodes.IndexOf(destinationNode), node)
            Else
              ' Result: Add after the selected node. 
              Destination.Nodes.Insert(Destination.Nodes.IndexOf(destinationNode) + 1, node)
            End If
          Else
            ' No node under the cursor: _above from the last DragOver decides start or end.
            If _above Then
              ' Add as first item.
              Destination.Nodes.Insert(0, node)
            Else
              Destination.Nodes.Add(node)
            End If
          End If

          ' Raise event
          RaiseEvent NodeSent(Destination, New TreeViewEventArgs(node))
        End If
      End If
    End Sub

    Private Sub destination_DragDrop(sender As Object, e As DragEventArgs)
      Dim node As TTreeNode = TryCast(e.Data.GetData(GetType(TTreeNode)), TTreeNode)
      Dim sourceTree As TTreeView = DirectCast(sender, TTreeView)

      ' Passing Nothing makes TriggerDrop use the source recorded at DragEnter.
      Me.TriggerDrop(Nothing,node,e.Effect)
    End Sub

    Private Sub destination_DragEnter(sender As Object, e As DragEventArgs)
      Dim node As TreeNode = TryCast(e.Data.GetData(GetType(TTreeNode)), TreeNode)

      ' We don't want users move nodes between trees, do we? 
      If node IsNot Nothing Then
        If node.TreeView Is Source Then
          ' Move 
          e.Effect = DragDropEffects.Move
        End If
        ' Recorded even for nodes from other trees, which TriggerDrop then ignores.
        _eventSource = DirectCast(node.TreeView, TTreeView)
      End If
    End Sub

    Private Sub source_ItemDrag(sender As Object, e As ItemDragEventArgs)
      ' Only Move is offered; copying or removing follows Method at drop time, not the effect. The
      ' node itself is the payload, read back by TTreeNode type.
      Source.SelectedNode = DirectCast(e.Item, TreeNode)
      ' Set payload and begin drag-drop 
      Source.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub
  End Class
End Namespace
