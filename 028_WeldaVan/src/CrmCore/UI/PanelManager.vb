Imports WeldaVan.UI.Resources

Namespace CrmCore.UI

  ''' <summary>
  ''' The shell's docking panels (tasks, favourites, menu): made once, placed in the main dock
  ''' container where they were last saved, reloaded and toggled by name.
  ''' </summary>
  Friend NotInheritable Class PanelManager

    Private Sub New()
    End Sub

    Private Shared _tasks As TasksControl
    Private Shared _favourites As ReportTreePanel
    Private Shared _menu As ReportTreePanel
    Private Shared ReadOnly _dockers As New Dictionary(Of BaseDockingControl, DockingPanel)

    Private Shared _mainDocContainer As DockContainer

    ''' <summary>
    ''' The host's dock container. A new host (a new container) gets its panels made anew: the old
    ''' ones went with the old host.
    ''' </summary>
    Public Shared Property MainDocContainer As DockContainer
      Get
        Return _mainDocContainer
      End Get
      Set(value As DockContainer)
        If value IsNot _mainDocContainer Then
          _dockers.Clear()
          _tasks = Nothing
          _favourites = Nothing
          _menu = Nothing
        End If
        _mainDocContainer = value
      End Set
    End Property

    Public Shared ReadOnly Property Tasks As TasksControl
      Get
        If _tasks Is Nothing Then _tasks = New TasksControl()
        Return _tasks
      End Get
    End Property

    Public Shared ReadOnly Property Favourites As ReportTreePanel
      Get
        If _favourites Is Nothing Then _favourites = New ReportTreePanel(True)
        Return _favourites
      End Get
    End Property

    Public Shared ReadOnly Property Menu As ReportTreePanel
      Get
        If _menu Is Nothing Then _menu = New ReportTreePanel(False)
        Return _menu
      End Get
    End Property

    ''' <summary>
    ''' Places every panel where it was last saved (hidden ones stay out until toggled).
    ''' </summary>
    Public Shared Sub ReloadLastSaved()
      For Each panel As BaseDockingControl In New BaseDockingControl() {Tasks, Favourites, Menu}
        If Not _dockers.ContainsKey(panel) Then _dockers(panel) = MainDocContainer.AddLastSaved(panel)
      Next
    End Sub

    ''' <summary>
    ''' Reloads the panel named "tasks", "favourites" or "menu" (any case).
    ''' </summary>
    Public Shared Sub RefreshTab(name As String)
      Select Case LCase(Trim(name))
        Case "tasks", "todo"
          Tasks.Reload()
        Case "favourites"
          Favourites.Reload()
        Case "menu"
          Menu.Reload()
      End Select
    End Sub

    Public Shared Sub ToggleShowFavouritesPanel()
      Toggle(Favourites)
    End Sub

    Public Shared Sub ToggleShowTodoPanel()
      Toggle(Tasks)
    End Sub

    Public Shared Sub ToggleShowMenuPanel()
      Toggle(Menu)
    End Sub

    Private Shared Sub Toggle(panel As BaseDockingControl)
      Dim docker As DockingPanel = Nothing
      If Not _dockers.TryGetValue(panel, docker) Then
        docker = MainDocContainer.AddLastSaved(panel)
        _dockers(panel) = docker
        If docker.Parent IsNot Nothing Then Return
      End If
      MainDocContainer.ToggleLastSaved(docker)
    End Sub
  End Class

  ''' <summary>
  ''' A docking panel with the reports menu as a tree: either the user's favourites or the whole
  ''' menu. Double-clicking an entry carries out its action (opens its list).
  ''' </summary>
  Friend Class ReportTreePanel
    Inherits BaseDockingControl

    Private ReadOnly _favouritesOnly As Boolean
    Private WithEvents _tree As New CustomTreeView

    Public Sub New(favouritesOnly As Boolean)
      _favouritesOnly = favouritesOnly
      Me.Text = If(favouritesOnly, "Favourites", "Menu")
      _tree.Dock = DockStyle.Fill
      _tree.BorderStyle = BorderStyle.None
      _tree.ImageSize = New Size(16, 16)
      Me.Controls.Add(_tree)
    End Sub

    Public Overrides Function GetDefaultVisible() As Boolean
      Return _favouritesOnly
    End Function

    Public Overrides Function GetDefaultWidth() As Integer
      Return 250
    End Function

    Public Overrides Function GetDefaultDock() As DockStyle
      Return DockStyle.Left
    End Function

    Protected Overrides Function ReloadPanel() As Integer
      ReportMenu.Reload()
      _tree.BeginUpdate()
      Try
        _tree.Nodes.Clear()
        Dim nodes = If(_favouritesOnly, ReportMenu.GetFavouritesNodes(True, ResourceManager.ImageSize.Size_16), ReportMenu.GetMenuNodes(ResourceManager.ImageSize.Size_16))
        For Each node In nodes
          _tree.Nodes.Add(node)
        Next
      Finally
        _tree.EndUpdate()
      End Try
      Return _tree.Nodes.Count
    End Function

    ''' <summary>
    ''' Opens the favourites manager; after OK the favourites are read again.
    ''' </summary>
    Public Sub ManageFavourites()
      Using dialog As New ManageFavouritesDialog()
        If dialog.ShowDialog(WeldaVan.UI.Config.ParentForm()) = DialogResult.OK Then Reload()
      End Using
    End Sub

    Private Sub _tree_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles _tree.NodeMouseDoubleClick
      Dim item = TryCast(e.Node.Tag, ReportMenu.Item)
      If item IsNot Nothing AndAlso (Not String.IsNullOrEmpty(item.ReportId) OrElse item.Id = "ManageFavourites") Then item.PerformAction()
    End Sub
  End Class

End Namespace
