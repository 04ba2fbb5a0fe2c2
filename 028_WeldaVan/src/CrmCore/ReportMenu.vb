' Builds the reports menu from a cached data store into an in-memory tree of Item objects, then
' turns that tree into tree-view nodes. Reload must run first, because it fills the shared menu
' and favourites lists that GetMenuNodes and GetFavouritesNodes read. Each Item can also convert
' itself into a ReportStructure and launch itself through the CRM action dispatcher.
Imports WeldaVan.CrmCore.Application
Imports WeldaVan.CrmCore.UI
Imports WeldaVan.BusinessObjects.Core
Imports WeldaVan.Core
Imports WeldaVan.CrmCore.UI.CustomTreeView
Imports WeldaVan.UI.Resources.ResourceManager
Imports WeldaVan.UI.Utilities
Imports WeldaVan.UI.Utilities.Customiser

Namespace CrmCore

	Friend NotInheritable Class ReportMenu

		Public Shared ReadOnly Property MenuItems As List(Of Item)
			Get
				Return _menuItems
			End Get
		End Property
		Public Shared ReadOnly Property Favourites As List(Of Item)
			Get
				Return _favourites
			End Get
		End Property

		Private Sub New()
		End Sub

		''' <summary>
		''' Both lists stay Nothing until Reload runs; _menuItems holds every group and item, while
		''' _favourites holds the rows flagged as favourites.
		''' </summary>
		Private Shared _menuItems, _favourites As List(Of Item)

		Public Shared Sub Reload()
			' Rows are keyed by id in a dictionary, so a group or item named by several rows
			' resolves to one shared Item object.
			Using result As DataWindow.DataStore = Globals.CacheManager.GetReportsMenuReport(True)
				Dim hash As New Dictionary(Of String, Item)
				Dim favsList As New List(Of Item)

				'Loop through and build your menu structure
				'If the item is not in the hash then add it. Else get it from the hash
				'When you add a parent item to its parent's children check the main table to see if that item is a favourite.
				'If so, add it to the favourites, so it will be displayed in both the favourites and under its parent heading
				Dim itemsMenu As Dictionary(Of String, CustomiserItem) = GetCustomiserObjects()
				Dim customisation As CustomiserItem

				Dim rowCount As Integer = result.RowCount
				For row As Integer = 1 To rowCount
					Dim pluginId As String = result.GetItem(row, "system_reportsmenu_plugindependency")
					' A blank dependency is always kept; otherwise a loaded plugin must match
					' case-insensitively, by PluginId alone or by PluginId followed by
					' DeveloperId, e.g. "abcdev" matches PluginId "abc" with DeveloperId "dev".
					If String.IsNullOrWhiteSpace(pluginId) OrElse Application.PluginManager.Plugins.Any(Function(p) pluginId.Equals(p.PluginId, StringComparison.OrdinalIgnoreCase) OrElse pluginId.Equals(p.PluginId & p.DeveloperId, StringComparison.OrdinalIgnoreCase)) Then

						Dim itemId As String = result.GetItem(row, "system_reportsmenu_menuitemid")
						Dim parentItem As String = result.GetItem(row, "system_reportsmenu_parentitem")

						'Work out the group
						Dim parentItemObject As Item
						' Groups are created on first sight, with the parent column value as their
						' Id.
						If Not hash.ContainsKey(parentItem) Then
							parentItemObject = New Item(parentItem)
							parentItemObject.Id = parentItem
							hash.Add(parentItem, parentItemObject)
						Else
							parentItemObject = hash(parentItem)
						End If

						' Customisations are keyed by "MENU." plus the upper-cased item id, so
						' item "sales" looks up "MENU.SALES".
						Dim menuItemId As String = "MENU." & UCase(itemId)
						If itemsMenu.ContainsKey(menuItemId) Then
							customisation = itemsMenu(menuItemId)
						Else
							customisation = Nothing
						End If

						'Only continue if the report is visible
						If customisation Is Nothing OrElse customisation.Visible Then
							Dim menuItemObject As Item
							If Not hash.ContainsKey(itemId) Then
								menuItemObject = New Item(itemId)
								hash.Add(itemId, menuItemObject)
							Else
								menuItemObject = hash(itemId)
							End If
							' A non-blank customised text overrides the display name from the data
							' store.
							If customisation IsNot Nothing AndAlso Trim(customisation.Text) <> "" Then
								menuItemObject.Description = Trim(customisation.Text)
							Else
								menuItemObject.Description = result.GetItem(row, "system_reportsmenu_displayname")
							End If
							menuItemObject.Parent = parentItemObject
							menuItemObject.ImagePath = result.GetItem(row, "system_image_multiformaticon")

							menuItemObject.ReportId = result.GetItem(row, "system_reportsmenu_reportid")
							menuItemObject.ArgumentsForm = result.GetItem(row, "system_reportsmenu_argumentsform")
							menuItemObject.SystemOption = result.GetItem(row, "system_reportsmenu_systemwindow")
							menuItemObject.MenuType = result.GetItem(row, "system_reportsmenu_menutype")
							menuItemObject.QueryMode = CInt(result.GetItem(row, "system_reportsmenu_querymode"))
							menuItemObject.Parameters = result.GetItem(row, "system_reportsmenu_parameters")

							' A favourite row is not attached to its group, so an item shown under
							' both headings needs two rows with the same id; the shared Item then
							' takes Sequence from one row and FavSequence from the other.
							If result.GetItem(row, "favourites") = "0" Then
								parentItemObject.Children.Add(menuItemObject)
								menuItemObject.Sequence = CInt(result.GetItem(row, "system_reportsmenu_sequence"))
							Else
								favsList.Add(menuItemObject)
								menuItemObject.FavSequence = CInt(result.GetItem(row, "system_reportsmenu_sequence"))
							End If
						End If
					End If
				Next
				_favourites = favsList
				_menuItems = hash.Values.ToList()
			End Using
		End Sub

		''' <summary>
		''' With includeChildren False, each favourite becomes a single node without its sub-items.
		''' </summary>
		Public Shared Function GetFavouritesNodes(ByVal includeChildren As Boolean, ByVal imageSize As ImageSize) As List(Of CustomTreeNode)
			Dim nodes As New List(Of CustomTreeNode)()
			For Each fav In _favourites
				nodes.Add(CreateTreeNode(fav, imageSize, includeChildren))
			Next
			Return nodes
		End Function

		Public Shared Function GetMenuNodes(ByVal imageSize As ImageSize) As List(Of CustomTreeNode)
			Dim nodes As New List(Of CustomTreeNode)()
			' Only groups with no parent and an empty Id count as roots; their children become the
			' top-level nodes, and the roots themselves are not shown.
			Dim parentItems = _menuItems.FindAll(Function(x) x.Parent Is Nothing And x.Id = "")
			For Each parentItem In parentItems
				For Each menuItem In parentItem.Children
					If menuItem.Id = "MyFavourites" Then Continue For
					' Entries with neither a report nor children would be empty leaves, so they
					' are left out.
					If Not String.IsNullOrEmpty(menuItem.ReportId) OrElse menuItem.Children.Count > 0 Then nodes.Add(CreateTreeNode(menuItem, imageSize))
				Next
			Next
			Return nodes
		End Function

		Private Shared Function CreateTreeNode(ByVal menuItem As Item, ByVal imageSize As ImageSize, Optional ByVal buildTree As Boolean = True) As CustomTreeNode
			Dim node As New CustomTreeNode(menuItem.Description)
			node.Image = menuItem.GetImage(imageSize)
			' GetImage tags each image with its resolved path, which also serves as the node's
			' image key.
			node.ImageKey = CStr(node.Image.Tag)
			node.Tag = menuItem
			If buildTree Then
				For Each child In menuItem.Children
					node.Nodes.Add(CreateTreeNode(child, imageSize, True))
				Next
			End If
			Return node
		End Function

#Region "Items"

		Public Class Item
			Public Sub New(ByVal id As String)
				Me.Id = id
			End Sub

			Public Sub New()
			End Sub

			Public Function GetImage(ByVal imageSize As ImageSize) As Image
				' The size folder is swapped: with ImagePath "icons\16\a.png" and a size whose
				' value is 32, the two GetDirectoryName calls give "icons", and the result is
				' "icons\32\a.png".
				Dim fullPath As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(ImagePath))
				fullPath &= "\" & CType(imageSize, Integer).ToString & "\" & System.IO.Path.GetFileName(ImagePath)
				Dim img As Image = WeldaVan.UI.Resources.ResourceManager.GetImage(fullPath)
				img.Tag = fullPath
				Return img
			End Function

			Public Function GetStructure() As ReportStructure
				Dim [structure] As New ReportStructure
				' QueryMode 1 selects query mode; only in other modes is an arguments form passed
				' on.
				If Me.QueryMode = 1 Then
					[structure].UseQueryMode = True
				Else
					[structure].UseQueryMode = False
					[structure].ArgumentsForm = Me.ArgumentsForm
				End If

				[structure].MenuType = Me.MenuType

				' For "system" or "exe" menu types, compared case-insensitively, SystemOption
				' names the window to open; all other types use the report id.
				If LCase(Me.MenuType) = "system" OrElse LCase(Me.MenuType) = "exe" Then
					[structure].DataWindow = Me.SystemOption
				Else
					[structure].DataWindow = Me.ReportId
				End If
				[structure].Title = Me.Description
				[structure].Parameters = Me.Parameters
				[structure].Arg1 = Nothing
				[structure].InternalReport = True

				Return [structure]
			End Function

			Public Sub PerformAction()
				' The "ManageFavourites" entry is a command rather than a report, so it opens the
				' favourites manager instead of building a structure.
				If Me.Id = "ManageFavourites" Then
					PanelManager.Favourites.ManageFavourites()
				Else
					CRM.LastReportStructure = GetStructure() 'Set this because I can't pass reportstructure objects via vbs, only the id, which is fine, but it will fail to find the item!
					CRM.DoAction("menuitem", "N/A")
				End If
			End Sub

			Public Property ReportId As String
			Public Property Id As String
			Public Property Sequence As Integer
			Public Property FavSequence As Integer
			Public Property ImagePath As String
			''' <summary>
			''' Each new item gets its own list, so Children is never Nothing on creation and can be
			''' appended to directly.
			''' </summary>
			Public Property Children As New List(Of Item)
			Public Property Description As String
			Public Property Parent As Item

			Public Property SystemOption As String
			Public Property MenuType As String
			Public Property QueryMode As Integer
			Public Property Parameters As String
			Public Property ArgumentsForm As String
			Public Property PbWindowName As String
		End Class

#End Region
	End Class

End Namespace
