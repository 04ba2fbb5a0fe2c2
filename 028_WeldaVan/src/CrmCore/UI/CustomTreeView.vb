' Extends the WinForms TreeView so child collections are exposed as BindingList snapshots of
' CustomTreeNode, and images carried by nodes are copied into the tree's own ImageList under each
' node's ImageKey. Reading Nodes, on the tree or on a node, builds a new list and hooks its
' ListChanged event. Adds, deletes and resets made through that list are then replayed on the
' underlying TreeNodeCollection, and adds also register images down the subtree. ImageSize creates
' and disposes the ImageList, BeforeSelect keeps the selected image equal to the node image, and
' handle creation applies the Explorer theme.
Imports System.ComponentModel
Imports System.Drawing
Imports WeldaVan.UI.Native

Namespace CrmCore.UI
  Friend Class CustomTreeView
    Inherits TreeView


#Region "Declarations"


    Public Class CustomTreeNode
      Inherits TreeNode

      Private _Image As Image
      ''' <summary>
      ''' Last list handed out by Nodes; only this one is hooked, so edits made to older snapshots
      ''' no longer reach the tree.
      ''' </summary>
      Private _bindingList As BindingList(Of CustomTreeNode)

#Region "Constructors"

      Public Sub New()
        MyBase.New()
      End Sub

      Public Sub New(text As String)
        MyBase.New(text)
      End Sub

#End Region

      Public Property Image() As Image
        Get
          Return Me._Image
        End Get
        Set(value As Image)
          Me._Image = value
        End Set
      End Property

      Public ReadOnly Property TreeView() As CustomTreeView
        Get
          Return DirectCast(MyBase.TreeView, CustomTreeView)
        End Get
      End Property

      <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
      <DefaultValue(GetType(BindingList(Of CustomTreeNode)), Nothing)>
      Public Shadows Property Nodes() As IList(Of CustomTreeNode)
        Get
          ' Each read detaches the previous snapshot and copies the current children. OfType skips
          ' children that are not CustomTreeNode, so snapshot indices match MyBase.Nodes only when
          ' every child is a CustomTreeNode.
          If _bindingList IsNot Nothing Then
            RemoveHandler _bindingList.ListChanged, AddressOf _bindingList_ListChanged
          End If
          _bindingList = New BindingList(Of CustomTreeNode)(
              (From node As CustomTreeNode In MyBase.Nodes.OfType(Of CustomTreeNode)() Select node).ToList())
          AddHandler _bindingList.ListChanged, AddressOf _bindingList_ListChanged
          Return _bindingList
        End Get

        Set(value As IList(Of CustomTreeNode))
          ' The setter replaces all children directly and leaves _bindingList untouched, so no
          ' ListChanged handling or StoreImage runs for these nodes.
          MyBase.Nodes.Clear()
          MyBase.Nodes.AddRange((From node As CustomTreeNode In value Select node).ToArray())
        End Set
      End Property

      ''' <summary>
      ''' Casts Tag with VB conversion rules; a Tag that cannot convert to TData throws
      ''' InvalidCastException.
      ''' </summary>
      Public Function [GetTag](Of TData)() As TData
        Return CType(Tag, TData)
      End Function

#Region "BindingList event handling"

      ''' <summary>
      ''' BindingList has already placed the item at NewIndex, so the same index is used for the
      ''' base collection. The image is stored only after insertion, because StoreImage needs
      ''' TreeView to be set. Other change types are ignored.
      ''' </summary>
      Private Sub _bindingList_ListChanged(sender As Object, e As ListChangedEventArgs)
        Select Case e.ListChangedType
          Case ListChangedType.ItemAdded
            MyBase.Nodes.Insert(e.NewIndex, _bindingList(e.NewIndex))
            _bindingList(e.NewIndex).StoreImage()
          Case ListChangedType.ItemDeleted
            MyBase.Nodes.RemoveAt(e.OldIndex)
          Case ListChangedType.Reset
            MyBase.Nodes.Clear()
        End Select
      End Sub

#End Region

      ''' <summary>
      ''' The base clone does not know the _Image field, so it is copied here; both nodes share the
      ''' same Image object.
      ''' </summary>
      Public Overrides Function Clone() As Object
        Dim clonedNode As CustomTreeNode = DirectCast(MyBase.Clone(), CustomTreeNode)
        clonedNode.Image = Me.Image
        Return clonedNode
      End Function

      ''' <summary>
      ''' Does nothing until the node belongs to a tree. If the key already exists, the first image
      ''' added under it is kept. Recursion covers the whole subtree.
      ''' </summary>
      Friend Sub StoreImage()
        If TreeView IsNot Nothing Then
          If TreeView.ImageList IsNot Nothing AndAlso Image IsNot Nothing AndAlso Not TreeView.ImageList.Images.ContainsKey(ImageKey) Then
            TreeView.ImageList.Images.Add(ImageKey, Image)
          End If
          For Each node As CustomTreeNode In Nodes
            node.StoreImage()
          Next
        End If
      End Sub


    End Class


#End Region


#Region "Constructor"


    Public Sub New()

    End Sub


#End Region


#Region "Properties"


    ''' <summary>
    ''' Read only by OnMouseMove.
    ''' </summary>
    Private _ShowHand As Boolean = False
    <DefaultValue(False)>
    Public Property ShowHand As Boolean
      Get
        Return _ShowHand
      End Get
      Set(value As Boolean)
        _ShowHand = value
      End Set
    End Property

    Private _bindingList As BindingList(Of CustomTreeNode)
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <DefaultValue(GetType(BindingList(Of CustomTreeNode)), Nothing)>
    Public Shadows Property Nodes() As IList(Of CustomTreeNode)
      Get
        If _bindingList IsNot Nothing Then RemoveHandler _bindingList.ListChanged, AddressOf _bindingList_ListChanged
        _bindingList = New BindingList(Of CustomTreeNode)((From node As CustomTreeNode In MyBase.Nodes.OfType(Of CustomTreeNode)() Select node).ToList())
        AddHandler _bindingList.ListChanged, AddressOf _bindingList_ListChanged
        Return _bindingList
      End Get
      Set(value As IList(Of CustomTreeNode))
        MyBase.Nodes.Clear()
        MyBase.Nodes.AddRange((From node As CustomTreeNode In value Select node).ToArray())
      End Set
    End Property

    Public Shadows Property SelectedNode() As CustomTreeNode
      Get
        Return DirectCast(MyBase.SelectedNode, CustomTreeNode)
      End Get
      Set(value As CustomTreeNode)
        MyBase.SelectedNode = value
      End Set
    End Property

    Public Shadows Property ImageSize() As Size
      Get
        ' Reports 0x0 when no list exists.
        If Me.ImageList Is Nothing Then Return New Size(0, 0)
        Return Me.ImageList.ImageSize
      End Get
      Set
        ' Any previous list is disposed, so images already added are lost and must be stored
        ' again. A size with a zero width or height leaves the tree without any ImageList. For
        ' example, setting 16x16 builds an empty 32-bit list that also serves as StateImageList.
        If Me.ImageList IsNot Nothing Then
          Me.ImageList.Dispose()
          Me.ImageList = Nothing
        End If
        If Value.Width <> 0 AndAlso Value.Height <> 0 Then
          Me.ImageList = New ImageList()
          Me.ImageList.ColorDepth = ColorDepth.Depth32Bit
          Me.ImageList.ImageSize = Value
          Me.StateImageList = Me.ImageList
        End If
      End Set
    End Property


    Private _horizontalScrollbar As Boolean = True

    <Category("Appearance")>
    <Description("Whether to enable a horizontal scrollbar")>
    <DefaultValue(True)>
    Public Property HorizontalScrollbar As Boolean
      Get
        Return _horizontalScrollbar
      End Get
      Set(value As Boolean)
        _horizontalScrollbar = value
        ' CreateParams is read only when the handle is created. At run time the new style
        ' therefore takes effect only on the next handle recreation, and Invalidate merely
        ' repaints.
        If Me.DesignMode Then
          Me.RecreateHandle()
        Else
          Me.Invalidate()
        End If
      End Set
    End Property

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
      Get
        Dim cp As CreateParams = MyBase.CreateParams
        If Not _horizontalScrollbar Then 'TVS_NOHSCROLL 0x8000
          cp.Style = cp.Style Or &H8000
        End If

        Return cp
      End Get
    End Property


#End Region


#Region "Methods"


    ''' <summary>
    ''' Both calls act on the window handle, so they are repeated every time a handle is created.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(e As EventArgs)
      MyBase.OnHandleCreated(e)

      NativeMethods.SetWindowTheme(Me.Handle, "Explorer", Nothing)
      NativeMethods.SendMessage(Me.Handle, &H112C, CType(4, IntPtr), CType(4, IntPtr))
    End Sub

    ''' <summary>
    ''' When ShowHand is False the cursor is left as it was last set, which may still be the hand.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
      MyBase.OnMouseMove(e)
      If Me.ShowHand Then
        Dim info As TreeViewHitTestInfo = Me.HitTest(e.Location)
        If info.Node IsNot Nothing AndAlso info.Location = TreeViewHitTestLocations.Label Then
          Me.Cursor = Cursors.Hand
        Else
          Me.Cursor = Cursors.Default
        End If
      End If
    End Sub

#Region "BindingList event handling"

    ''' <summary>
    ''' Same replay as the node-level handler, but the added node's own image is stored inline and
    ''' only its children go through StoreImage.
    ''' </summary>
    Private Sub _bindingList_ListChanged(sender As Object, e As ListChangedEventArgs)
      Select Case e.ListChangedType
        Case ListChangedType.ItemAdded
          MyBase.Nodes.Insert(e.NewIndex, _bindingList(e.NewIndex))
          If Me.ImageList IsNot Nothing AndAlso _bindingList(e.NewIndex).Image IsNot Nothing AndAlso Not Me.ImageList.Images.ContainsKey(_bindingList(e.NewIndex).ImageKey) Then
            Me.ImageList.Images.Add(_bindingList(e.NewIndex).ImageKey, _bindingList(e.NewIndex).Image)
          End If

          For Each node As CustomTreeNode In _bindingList((e.NewIndex)).Nodes
            node.StoreImage()
          Next
        Case ListChangedType.ItemDeleted
          MyBase.Nodes.RemoveAt(e.OldIndex)
        Case ListChangedType.Reset
          MyBase.Nodes.Clear()
      End Select
    End Sub

#End Region

    Private Sub CustomTreeView_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles Me.BeforeSelect
      ' IndexOfKey returns -1 when the key is absent.
      If ImageList IsNot Nothing Then e.Node.SelectedImageIndex = ImageList.Images.IndexOfKey(e.Node.ImageKey)
    End Sub


#End Region

  End Class
End Namespace
