' Applies the current theme's colours, fonts and sizes to Telerik ribbon bars and to every tab,
' group, button, drop-down and menu item inside them. ApplyStyles is the entry point: it sets the
' Windows8 theme, styles the caption buttons, subscribes event handlers, then walks the existing
' tabs and contextual groups, each of which styles its own children in turn. Each Style method
' also subscribes to its collection's ItemsChanged event, so items inserted later reach the same
' Style method through a handler. Tab selection colours are tracked per ribbon bar in two
' dictionaries, which ApplyStyles seeds and the tab-strip selection handler keeps current.
Imports System.Runtime.CompilerServices
Imports WeldaVan.Core
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Utilities
Imports Telerik.WinControls
Imports Telerik.WinControls.Primitives
Imports Telerik.WinControls.Themes
Imports Telerik.WinControls.UI

Namespace Themes
Partial Public Class RibbonThemer

    ''' <summary>
    ''' The theme supplied by the constructor; every colour and font used below is read from it, so
    ''' it must be set before ApplyStyles runs.
    ''' </summary>
    Private _currentTheme As Theme

    Public Sub New(theme As Theme)
        _currentTheme = theme
    End Sub

    ''' <summary>
    ''' Creating the Windows8Theme component loads that theme so the "Windows8" ThemeName set in
    ''' ApplyStyles can be resolved.
    ''' </summary>
    Private Shared Theme As New Windows8Theme

    ''' <summary>
    ''' Applies styles to all components of the specified RibbonBar.
    ''' </summary>
    ''' <param name="ribbonBar">RibbonBar to apply styling tothe currently selected theme to.</param>
    Public Sub ApplyStyles(ribbonBar As RadRibbonBar)

        ''Set up theming
        ribbonBar.ThemeName = "Windows8"

        StyleRibbon(ribbonBar)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Styling for the 'System menu'
        StyleSystemMenuButtons(ribbonBar)

        ' The lambda captures ribbonBar so the shared selection handler knows which bar's entries
        ' to use in the per-bar dictionaries.
        AddHandler CType(ribbonBar.RibbonBarElement.TabStripElement, RadPageViewElement).ItemSelected, Sub(sender, e) RibbonBarTabStrip_ItemSelected(ribbonBar, sender, e)

        AddHandler ribbonBar.ExpandedStateChanged, AddressOf ribbonBar_ExpandedStateChanged

        AddHandler ribbonBar.CommandTabs.CollectionChanged, AddressOf RibbonBar_TabCollectionChanged
        AddHandler ribbonBar.ContextualTabGroups.ItemsChanged, AddressOf RibbonBar_ContextualTabItemsChanged

        AddSysMenuHandlers(ribbonBar)

#Region "RibbonTabs"
        'Style the default tabs.
        For Each tab As RibbonTab In ribbonBar.CommandTabs
            StyleTab(tab)
        Next

        For Each contextualGroup As ContextualTabGroup In ribbonBar.ContextualTabGroups
            StyleContextualTabGroup(contextualGroup)
        Next
#End Region

        'If a tab is currently selected, set its colour
        If CType(ribbonBar.RibbonBarElement.TabStripElement, RadPageViewElement).SelectedItem IsNot Nothing Then

            ' Seeds the selection state for a tab that is already selected, storing Transparent as
            ' the background it gets back once another tab is picked.
            _lastSelectedBg.AddOrUpdate(ribbonBar, Color.Transparent)
            _lastSelectedPage.AddOrUpdate(ribbonBar, CType(ribbonBar.RibbonBarElement.TabStripElement, RadPageViewElement).SelectedItem)
            CType(ribbonBar.RibbonBarElement.TabStripElement, RadPageViewElement).SelectedItem.BackColor = _currentTheme.BackgroundColour
            CType(ribbonBar.RibbonBarElement.TabStripElement, RadPageViewElement).SelectedItem.ForeColor = _currentTheme.ForegroundColour
        End If
    End Sub

    Private Sub AddSysMenuHandlers(ribbonBar As RadRibbonBar)
        ' Every RadButtonElement that shares a parent with the caption's minimize button gets the
        ' same hover, leave and press handlers.
        For Each element In ribbonBar.RibbonBarElement.RibbonCaption.MinimizeButton.Parent.Children.OfType(Of RadButtonElement)()
            AddHandler element.MouseEnter, AddressOf SysMenuButton_MouseEnter
            AddHandler element.MouseLeave, AddressOf SysMenuButton_MouseLeave

            AddHandler element.MouseDown, AddressOf SysMenuButton_MouseDown
        Next
    End Sub

    ''' <summary>
    ''' Resizes a Button that contains a DropDownList, so it is as wide as its widest item.
    ''' </summary>
    Private Sub ResizeDropDownList(dropDown As RadDropDownListElement)
        ' An empty list still gets a fixed 50-pixel width so the element doesn't collapse.
        ' Otherwise the width is the widest item plus 30. For example, text measuring 80 with a
        ' 16-wide image gives 80 + 16 + 10 = 106, plus 30 = 136, at the list's item height.
        If dropDown.Items.Count = 0 Then
            dropDown.Size = New Size(50, dropDown.ItemHeight)
        Else
            'Size the button so it completely encloses the widest dropdown item
            dropDown.Size = New Size(dropDown.Items.Max(Function(r) TextRenderer.MeasureText(r.Text, r.Font).Width + If((r.Image IsNot Nothing), r.Image.Width + 10, 0)) + 30, dropDown.ItemHeight)
        End If
    End Sub

    ''' <summary>
    ''' Styles the 'System menu' buttons.
    ''' </summary>
    ''' <param name="ribbonBar">RibbonBar to style</param>
    Private Sub StyleSystemMenuButtons(ribbonBar As RadRibbonBar)
        ' Gives each caption button a 36x22 minimum, a centred image of natural size and a
        ' transparent single-colour fill with no border. The hover handlers below then only need
        ' to change the fill colour.
        For Each element In ribbonBar.RibbonBarElement.RibbonCaption.MinimizeButton.Parent.Children.OfType(Of RadButtonElement)()
            element.MinSize = New Size(36, 22)
            element.StretchHorizontally = True
            element.ImagePrimitive.AutoSize = True
            element.ImagePrimitive.Padding = New Padding(0)
            element.ImagePrimitive.StretchVertically = False
            element.ImagePrimitive.StretchHorizontally = False
            element.BorderElement.Visibility = ElementVisibility.Collapsed
            element.ButtonFillElement.BackColor = Color.Transparent
            element.ButtonFillElement.NumberOfColors = 1
            element.ImageAlignment = ContentAlignment.MiddleCenter
        Next
    End Sub


#Region "Button theming methods"

    ''' <summary>
    '''  Styles a small button, with a width of 55, and image to the left of its text.
    ''' </summary>
    ''' <param name="button">The 'small' button (element) to style.</param>
    Public Sub StyleSmallButton(button As RadButtonElement)
        ' StyleButton runs first, so the alignment, padding and MaxSize set below override
        ' anything it applied to an image-above-text button.
        StyleButton(button)
        button.TextAlignment = ContentAlignment.MiddleLeft

        button.ImageAlignment = ContentAlignment.MiddleLeft
        button.TextImageRelation = TextImageRelation.ImageBeforeText

        ' Replaces any padding from StyleButton, including its extra 10 at the bottom, with a
        ' 2-pixel gap between image and text.
        button.ImagePrimitive.Padding = New Padding(0, 0, 2, 0)

        ' An empty size removes the 100x78 cap StyleButton may have set.
        button.MaxSize = New Size()
    End Sub

    ''' <summary>
    ''' Styles a 'standard' button.
    ''' </summary>
    ''' <param name="button">The standard button to style</param>
    Public Sub StyleStandardButton(button As RadButtonElement)
        StyleButton(button)

        ' Keeps the button's current height but makes it at least 60 wide.
        button.MinSize = New Size(60, button.Size.Height)
    End Sub

#End Region

#Region "MenuItem theming methods"

    ''' <summary>
    ''' Styles the item and then recurses into its RadMenuItem children, so a whole submenu tree is
    ''' themed in one call.
    ''' </summary>
    Public Sub StyleMenuItem(item As RadMenuItemBase)
        StyleRadItem(item)

        If TypeOf item Is RadMenuItem Then
            ' Only RadMenuItem exposes FillPrimitive, so other RadMenuItemBase types keep their
            ' own fill.
            CType(item, RadMenuItem).FillPrimitive.BackColor = _currentTheme.BackgroundColour
        End If

        ' Only RadMenuItem children are styled; separators and other sub-items are skipped.
        For Each child As RadMenuItem In item.Items.OfType(Of RadMenuItem)()
            StyleMenuItem(child)
        Next

        ' Menu items added later are styled through MenuItem_ItemsChanged.
        AddHandler item.Items.ItemsChanged, AddressOf MenuItem_ItemsChanged
    End Sub

#End Region

#Region "Ribbon Bar Tab styling methods"
    ''' <summary>
    ''' Shared by the small and standard button styles.
    ''' </summary>
    Private Sub StyleButton(button As RadButtonElement)
        'Set to true so long text is wrapped
        button.TextWrap = True

        ''' Clip the drawing at the length specified by MaxSize. See https://www.telerik.com/blogs/how-to-truncate-text-in-radbuttonelement for context
        button.ClipDrawing = True

        'Add some padding at the bottom of the image, as there's too much text.
        If button.TextImageRelation = TextImageRelation.ImageAboveText Then
            ' Image-above-text buttons are capped at 100x78, and ClipDrawing cuts off text past
            ' that size. Their image gets 10 more pixels of bottom padding: for example, padding
            ' (0,0,0,0) becomes (0,0,0,10).
            button.MaxSize = New Size(100, 78)
            button.ImagePrimitive.Padding = New Padding(button.ImagePrimitive.Padding.Left, button.ImagePrimitive.Padding.Top, button.ImagePrimitive.Padding.Right, button.ImagePrimitive.Padding.Bottom + 10)
        End If
    End Sub

    ''' <summary>
    ''' Drop-down buttons in a ribbon group show the image above the text with the arrow on the
    ''' right.
    ''' </summary>
    Public Sub StyleDropDownButton(dropDown As RadDropDownButtonElement)
        dropDown.ArrowPosition = DropDownButtonArrowPosition.Right
        dropDown.ImageAlignment = ContentAlignment.MiddleCenter

        dropDown.TextImageRelation = TextImageRelation.ImageAboveText

        ' Width is held between 50 and 75; the 0 height leaves height free.
        dropDown.MinSize = New Size(50, 0)
        dropDown.MaxSize = New Size(75, 0)

        ' Menu items are styled as menu items; after that, every RadItem, menu items included,
        ' gets the base theme colours and font.
        For Each item In dropDown.Items.OfType(Of RadMenuItemBase)()
            StyleMenuItem(item)
        Next

        For Each item In dropDown.Items.OfType(Of RadItem)()
            StyleRadItem(item)
        Next

        ' Items added later are styled by DropDownButton_ItemsChanged, but only when they are
        ' RadMenuItem.
        AddHandler dropDown.Items.ItemsChanged, AddressOf DropDownButton_ItemsChanged
    End Sub

    Public Sub StyleRadItem(item As RadItem)
        item.BackColor = _currentTheme.BackgroundColour
        item.ForeColor = _currentTheme.ForegroundColour
        ' Keeps the item's current font size and takes only the family and regular style from the
        ' theme.
        item.Font = _currentTheme.GetFont(item.Font.Size, FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' The selected tab gets the theme background and foreground; other tabs stay transparent with
    ''' the primary foreground colour, which the hover handlers restore.
    ''' </summary>
    Public Sub StyleTab(tab As RibbonTab)
        tab.BackColor = Color.Transparent
        tab.DrawBorder = False
        'Add highlighting to the tabs
        AddHandler tab.MouseEnter, AddressOf RibbonTab_MouseOver
        AddHandler tab.MouseLeave, AddressOf RibbonTab_MouseLeave

        tab.Padding = New Padding(11, 4, 11, 4)

        'If the tab is the selected tab, set the colours appropriately
        If tab.IsSelected Then
            StyleRadItem(tab)
        Else
            tab.BackColor = Color.Transparent
            tab.ForeColor = _currentTheme.PrimaryForegroundColour
        End If

        ' Each item in tab.Items is cast to RadRibbonBarGroup, so another item type there would
        ' throw an InvalidCastException.
        For Each group As RadRibbonBarGroup In tab.Items
            StyleGroup(group)
        Next

        AddHandler tab.Items.ItemsChanged, AddressOf RibbonTab_ItemsChanged
    End Sub

    ''' <summary>
    ''' Only the right edge of the group border is coloured. The group body and caption are made
    ''' transparent so the tab background shows through.
    ''' </summary>
    Public Sub StyleGroup(group As RadRibbonBarGroup)
        'Set properties for ribbongroup
        group.GroupBorder.RightColor = _currentTheme.BorderColour
        group.BackColor = Color.Transparent
        group.BodyFill.BackColor2 = Color.Transparent
        group.CaptionFill.BackColor = Color.Transparent
        group.CaptionFill.BackColor2 = Color.Transparent

        For Each child In group.Items
            StyleGroupChild(child)
        Next

        AddHandler group.Items.ItemsChanged, AddressOf RibbonBarGroup_ItemsChanged
    End Sub

    ''' <summary>
    ''' Dispatches on the item's runtime type; other item types are left untouched. The narrowing
    ''' from RadItem to each method's parameter type is implicit.
    ''' </summary>
    Public Sub StyleGroupChild(target As RadItem)
        If TypeOf target Is RadButtonElement Then
            StyleStandardButton(target)
        ElseIf TypeOf target Is RadRibbonBarButtonGroup Then
            StyleButtonGroup(target)
        ElseIf TypeOf target Is RadDropDownButtonElement Then
            StyleDropDownButton(target)
        End If
    End Sub

    ''' <summary>
    ''' The handler is subscribed before the existing children are styled, so items inserted later
    ''' are caught.
    ''' </summary>
    Public Sub StyleButtonGroup(group As RadRibbonBarButtonGroup)
        AddHandler group.Items.ItemsChanged, AddressOf ButtonGroup_ItemsChanged

        For Each child In group.Items
            StyleButtonGroupChild(child)
        Next
    End Sub

    ''' <summary>
    ''' Inside a button group, buttons use the compact small-button style rather than the standard
    ''' one.
    ''' </summary>
    Public Sub StyleButtonGroupChild(target As RadItem)
        If TypeOf target Is RadButtonElement Then
            StyleSmallButton(target)
        ElseIf TypeOf target Is RadDropDownListElement Then
            StyleDropDownList(target)
        End If
    End Sub

    ''' <summary>
    ''' Contextual groups get a solid primary-colour background and a 4-pixel top stripe in the
    ''' highlight colour.
    ''' </summary>
    Public Sub StyleContextualTabGroup(contextualGroup As ContextualTabGroup)
        contextualGroup.BackColor = _currentTheme.PrimaryBackgroundColour
        contextualGroup.BaseColor = _currentTheme.PrimaryBackgroundColour

        contextualGroup.Font = _currentTheme.GetFont(8.25F, FontStyle.Regular)

        contextualGroup.PositionOffset = New SizeF(0, 2)
        contextualGroup.StretchVertically = False

        ' The three GetChildAt casts expect the fill, border and text primitives in positions 0, 1
        ' and 2; any other layout makes a cast throw.
        Dim bg = CType(contextualGroup.GetChildAt(0), FillPrimitive)
        bg.BackColor = _currentTheme.PrimaryBackgroundColour
        bg.NumberOfColors = 1

        bg.GradientStyle = Telerik.WinControls.GradientStyles.Solid

        Dim borderElement = CType(contextualGroup.GetChildAt(1), BorderPrimitive)
        borderElement.BoxStyle = BorderBoxStyle.FourBorders
        borderElement.LeftWidth = 0
        borderElement.TopWidth = 4
        borderElement.RightWidth = 0
        borderElement.BottomWidth = 0
        borderElement.TopColor = _currentTheme.ContextualTabHighlightColour
        borderElement.GradientStyle = GradientStyles.Solid

        Dim elem = CType(contextualGroup.GetChildAt(2), TextPrimitive)
        elem.StretchHorizontally = True
        elem.StretchVertically = False
        elem.TextAlignment = ContentAlignment.MiddleCenter
        elem.BackColor = Color.Transparent
        ' Pulls the caption text 4 pixels up, which offsets the group's own 2-pixel downward
        ' shift.
        elem.PositionOffset = New SizeF(0, -4)
    End Sub

#End Region

#Region "Other theme methods"

    ''' <summary>
    ''' Makes the list non-editable and sizes it to its widest item.
    ''' </summary>
    Public Sub StyleDropDownList(dropDown As RadDropDownListElement)
        dropDown.DropDownStyle = RadDropDownStyle.DropDownList

        'Styling for the PopupEditorElement its comprised of
        dropDown.AutoSize = False
        dropDown.Margin = New Padding(0, 0, 0, 5)


        ResizeDropDownList(dropDown)

        ' The element is resized again whenever its list items change, so the width keeps
        ' following the widest item.
        AddHandler dropDown.ListElement.ItemsChanged, Sub() ResizeDropDownList(dropDown)
    End Sub

#End Region

#Region "Ribbons, tabs, groups, buttons etc"

#Region "Windows/System menu handlers"
    ''' <summary>
    ''' Each mouse handler catches every exception and passes it to ExceptionManager, so a styling
    ''' error doesn't escape from the UI event.
    ''' </summary>
    Private Sub SysMenuButton_MouseEnter(sender As Object, e As EventArgs)
        Try
            Dim button = CType(sender, RadButtonElement)
            button.ButtonFillElement.BackColor = _currentTheme.HighlightBackgroundColour
            button.ShowBorder = False
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub SysMenuButton_MouseLeave(sender As Object, e As EventArgs)
        Try
            Dim button = CType(sender, RadButtonElement)
            button.ButtonFillElement.BackColor = Color.Transparent
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub SysMenuButton_MouseDown(sender As Object, e As MouseEventArgs)
        Try
            Dim button = CType(sender, RadButtonElement)
            ' A pressed caption button shows a lighter version of the primary background colour.
            button.ButtonFillElement.BackColor = ControlPaint.Light(_currentTheme.PrimaryBackgroundColour)
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Per ribbon bar, these hold the last selected tab and the background it had before it was
    ''' highlighted, so that background can be restored when the selection moves.
    ''' </summary>
    Private _lastSelectedBg As New Dictionary(Of RadRibbonBar, Color)
    Private _lastSelectedPage As New Dictionary(Of RadRibbonBar, RadPageViewItem)
    ''' <summary>
    ''' For example, with tab A selected, picking B gives A back its stored background (Transparent
    ''' from ApplyStyles or StyleTab) and the primary foreground. B's current background is then
    ''' recorded before B is repainted in the theme colours.
    ''' </summary>
    Private Sub RibbonBarTabStrip_ItemSelected(ribbonBar As RadRibbonBar, sender As Object, e As RadPageViewItemSelectedEventArgs)

        Try
            Dim lastTab As RadPageViewItem = Nothing
            ' Before any tab has been selected, no entry exists and there is nothing to restore.
            If _lastSelectedPage.ContainsKey(ribbonBar) Then
                lastTab = _lastSelectedPage(ribbonBar)
            End If
            If lastTab IsNot Nothing Then
                lastTab.BackColor = _lastSelectedBg(ribbonBar)
                lastTab.ForeColor = _currentTheme.PrimaryForegroundColour
            End If
            If e.SelectedItem IsNot Nothing Then
                _lastSelectedBg.AddOrUpdate(ribbonBar, CType(sender, RibbonTabStripElement).SelectedItem.BackColor)
                _lastSelectedPage.AddOrUpdate(ribbonBar, e.SelectedItem)
                e.SelectedItem.BackColor = _currentTheme.BackgroundColour
                e.SelectedItem.ForeColor = _currentTheme.ForegroundColour
            End If

            ' The content area is repainted on every selection change, not only the first.
            CType(ribbonBar.RibbonBarElement.TabStripElement, RadPageViewElement).ContentArea.BackColor = _currentTheme.BackgroundColour
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub RibbonTab_MouseOver(sender As Object, e As EventArgs)
        Try
            Dim tab = CType(sender, RibbonTab)
            ' The selected tab keeps its theme colours; only unselected tabs change text colour on
            ' hover, here using the highlight colour.
            If Not tab.IsSelected Then tab.ForeColor = _currentTheme.HighlightBackgroundColour
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub RibbonTab_MouseLeave(sender As Object, e As EventArgs)
        Try
            Dim tab = CType(sender, RibbonTab)
            ' Restores the same foreground colour StyleTab gives unselected tabs.
            If Not tab.IsSelected Then tab.ForeColor = _currentTheme.PrimaryForegroundColour
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Only insertions are handled, and args.Target is passed to StyleTab as a RibbonTab.
    ''' </summary>
    Private Sub RibbonBar_TabCollectionChanged(sender As System.Collections.CollectionBase, args As CollectionChangedEventArgs)
        Try
            ' Only inserted tabs are styled, and Target is treated as a RibbonTab.
            If args.Operation = ItemsChangeOperation.Inserted Then
                StyleTab(args.Target)
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub RibbonBar_ContextualTabItemsChanged(changed As RadItemCollection, target As RadItem, operation As ItemsChangeOperation)
        Try
            If operation = ItemsChangeOperation.Inserted Then
                ' A newly inserted contextual group gets the same styling as the groups present
                ' when ApplyStyles ran.
                StyleContextualTabGroup(target)
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ribbonBar_ExpandedStateChanged(sender As Object, e As EventArgs)
        Try
            Dim ribbonBar = CType(sender, RadRibbonBar)

            ' The expand button shows the unpin icon while the ribbon is expanded and the pin icon
            ' while it is collapsed.
            If ribbonBar.Expanded Then
                ribbonBar.ExpandButton.Image = Resources.PSCRM10.icons_general_unpin_10_unpin_png
            Else
                ribbonBar.ExpandButton.Image = Resources.PSCRM10.icons_general_pin_10_pin_png
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub RibbonTab_ItemsChanged(changed As RadItemCollection, target As RadItem, operation As ItemsChangeOperation)
        Try
            ' Only inserted RadRibbonBarGroup items are styled; removals and other types are
            ' ignored.
            If operation = ItemsChangeOperation.Inserted Then
                If TypeOf target Is RadRibbonBarGroup Then
                    StyleGroup(target)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub RibbonBarGroup_ItemsChanged(changed As RadItemCollection, target As RadItem, operation As ItemsChangeOperation)
        Try
            If operation = ItemsChangeOperation.Inserted Then
                ' Inserted group children go through the same type dispatch as existing ones.
                StyleGroupChild(target)
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub ButtonGroup_ItemsChanged(changed As RadItemCollection, target As RadItem, operation As ItemsChangeOperation)
        Try
            If operation = ItemsChangeOperation.Inserted Then
                ' Inserted button-group children get the small-button or drop-down-list styling.
                StyleButtonGroupChild(target)
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub DropDownButton_ItemsChanged(changed As RadItemCollection, target As RadItem, operation As ItemsChangeOperation)
        Try
            ' Only inserted RadMenuItem items are styled here, so other RadMenuItemBase types
            ' added later keep their own look.
            If TypeOf target Is RadMenuItem Then
                If operation = ItemsChangeOperation.Inserted Then
                    StyleMenuItem(target)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Sub MenuItem_ItemsChanged(changed As RadItemCollection, target As RadItem, operation As ItemsChangeOperation)
        Try
            If TypeOf target Is RadMenuItem Then
                ' This handler is subscribed by StyleMenuItem, so a submenu inserted here gets its
                ' own handler and its later children are styled too.
                If operation = ItemsChangeOperation.Inserted Then
                    StyleMenuItem(target)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub
#End Region

End Class

#Region "Extension methods"

#End Region
End Namespace
