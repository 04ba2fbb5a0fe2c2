' Builds the ribbon from admin datastores, in three passes: tabs, then groups, then buttons. Each
' pass keeps rows whose user is '%' or the current user, checks them against module licences,
' plugin state and customiser overrides, and attaches them by parent code. Each level starts
' collapsed until something is added beneath it. Clicks route through OnPerformAction, which wraps
' the PerformAction event between a cancellable before event and an after event. Contextual tab
' groups are shown or hidden by matching the active window name, and the nested RibbonReportDDL
' subclasses refill two contextual drop-down buttons from per-window reports. BuildDatabaseTabs
' must run before BuildFavouritesTab, ShowContextualTab and the button lookups, since it fills the
' tab, context and button collections they read.
Imports WeldaVan.XmlApi
Imports WeldaVan.CrmCore.Application
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports WinPb = WeldaVan.DataWindow

Namespace CrmCore.UI
Friend Class RibbonHelper
    ''' <summary>
    ''' Tag value written onto contextual tabs. AddControlToTab checks for it so that adding a
    ''' button never makes such a tab visible, leaving its visibility to ShowContextualTab.
    ''' </summary>
    Private Const CONTEXT_TAG_MARKER As String = "CONTEXTUAL"

#Region "Events"
    ''' <summary>
    ''' Raised by OnPerformAction with the clicked element and its non-blank action string, and only
    ''' when the before event has not cancelled.
    ''' </summary>
    Public Event PerformAction(sender As RadElement, action As String)
    ''' <summary>
    ''' Raised at the end of a BuildDatabaseTabs run, after the first visible tab has been selected.
    ''' </summary>
    Public Event TabsBuilt As EventHandler
#End Region

    Private WithEvents _ribbonBar As RadRibbonBar
    Private _homeTab As RibbonTab
    Private _lastSelectedBg As Color
    ''' <summary>
    ''' Maps each context id to its contextual tab group. BuildTabs recreates it, so it is Nothing
    ''' until the ribbon has been built once.
    ''' </summary>
    Private _contextTabs As Dictionary(Of String, ContextualTabGroup)
    ''' <summary>
    ''' Maps each code (upper case for database buttons) to the element created for it. A rebuild
    ''' overwrites entries with the same code rather than adding duplicates. GetRibbonButton reads
    ''' it.
    ''' </summary>
    Private _buttonCache As New Dictionary(Of String, RadElement)
    ''' <summary>
    ''' Refreshed at each build and pasted into every datastore filter expression.
    ''' </summary>
    Private _currentUser As String
    Private _lastSelectedPage As RadPageViewItem
    ''' <summary>
    ''' True while ShowContextualTab has a contextual group showing, so that the next call with no
    ''' match reselects the first normal tab once.
    ''' </summary>
    Private _showingContextualTab As Boolean = False
    Private _prevSelectedTab As RibbonTab
    Private _moduleCache As Dictionary(Of String, Boolean)
    ''' <summary>
    ''' Private copy of the configured background image, drawn right-aligned into a fresh bitmap on
    ''' each resize.
    ''' </summary>
    Private _ribbonImage As Image
    ''' <summary>
    ''' Unfiltered copy of the whole menu button datastore. GetDropDownButtonItems re-filters it per
    ''' parent to find drop-down children.
    ''' </summary>
    Private _buttonFilterList As WinPb.DataStore
    ''' <summary>
    ''' Tab recorded by the last ShowContextualTab call that matched, or Nothing.
    ''' FindContextualRibbonButton searches only this tab.
    ''' </summary>
    Private _visibleContextualTab As RibbonTab
    ''' <summary>
    ''' Element of the most recent click that passed the before event, set by OnPerformAction.
    ''' </summary>
    Private _lastClickedItem As RadItem
    ''' <summary>
    ''' Report-backed drop-downs that UpdateDropDowns refreshes together.
    ''' </summary>
    Private _dropDownLists As New List(Of RibbonReportDDL)
    ''' <summary>
    ''' Lookup from ribbon button to PB item name
    ''' </summary>
    Private _pbNameLookup As New Dictionary(Of String, String)

#Region "Properties"
    Friend ReadOnly Property LastClickedItem As RadItem
        Get
            Return _lastClickedItem
        End Get
    End Property
    Public ReadOnly Property CurrentSelectedTab() As RibbonTab
        Get
            ' Reads straight from the ribbon, so it reflects selection changes made by the user as
            ' well as by this class.
            Return _ribbonBar.SelectedCommandTab
        End Get
    End Property
    Public ReadOnly Property HomeTab() As RibbonTab
        Get
            Return _homeTab
        End Get
    End Property
    Public ReadOnly Property VisibleContextualTab() As RibbonTab
        Get
            Return _visibleContextualTab
        End Get
    End Property

    ''' <summary>
    ''' Values 0 to 3 match the buttontype column. BuildButtons converts that column straight to
    ''' this enum, so any other number matches no Case and the row creates nothing.
    ''' </summary>
    Private Enum ButtonType
        StandardButton
        SmallButton
        DropDownList
        DropDownButton
    End Enum

    Public ReadOnly Property Ribbon() As RadRibbonBar
        Get
            Return Me._ribbonBar
        End Get
    End Property
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Registers the two report drop-downs first, then tries to load an optional background image
    ''' from the FormTheme setting read with GetSetting. Any failure there is swallowed, so the
    ''' ribbon still works without it.
    ''' </summary>
    Public Sub New(ribbon As RadRibbonBar)
        Me._ribbonBar = ribbon

        _dropDownLists.Add(New TelephonyCallList(Me))
        _dropDownLists.Add(New QuickEmailList(Me))

        Try
            Dim ribbonBackground As String = GetSetting(My.Application.Info.AssemblyName, "FormTheme", "backgroundimage", Nothing)

            If String.IsNullOrWhiteSpace(ribbonBackground) = False Then
                ' The file image is copied into a new Bitmap and the original is disposed at the
                ' end of the Using. Only the copy stays alive, and the file is not held open by
                ' Image.FromFile.
                Using image As Image = Drawing.Image.FromFile(ribbonBackground)
                    _ribbonImage = New Bitmap(image)

                    ' The resize handler rebuilds the background at the ribbon's new size. The
                    ' lambda keeps the ribbon and the cached image referenced for as long as the
                    ' handler is attached.
                    AddHandler ribbon.Resize,
                        Sub(a, b)
                            Try
                                ' The previous generated bitmap is disposed before being replaced,
                                ' so repeated resizes do not pile up bitmaps.
                                If ribbon.BackgroundImage IsNot Nothing Then
                                    ribbon.BackgroundImage.Dispose()
                                End If

                                ' A zero width or height would make the Bitmap constructor throw,
                                ' so those sizes skip drawing.
                                If ribbon.Width > 0 AndAlso ribbon.Height > 0 Then
                                    Dim background As New Bitmap(ribbon.Width, ribbon.Height)

                                    Using canvas As Graphics = Graphics.FromImage(background)
                                        ' Drawing at x = ribbon width minus image width anchors
                                        ' the image to the right edge. A 1200-pixel ribbon with a
                                        ' 400-pixel image puts it at x = 800, and a narrower
                                        ' ribbon gives a negative x that clips the image's left
                                        ' side.
                                        canvas.DrawImage(_ribbonImage, ribbon.Width - _ribbonImage.Width, 0)
                                    End Using

                                    ribbon.BackgroundImage = background
                                End If
                            Catch ex As Exception

                            End Try
                        End Sub
                End Using
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Eventing"
    ''' <summary>
    ''' Builds an event id of the form m_master.&lt;name&gt;.clicked.before or .after and processes
    ''' it only if the event manager has it registered. For before events a cancel field is preset
    ''' to "0", and a "1" read back after processing makes the function return False. Unregistered,
    ''' after and uncancelled events all return True. Example: name SAVE_BTN gives
    ''' m_master.SAVE_BTN.clicked.before, with cancel key m_master.SAVE_BTN.cancel.
    ''' </summary>
    Private Function TriggerEvent(name As String, before As Boolean) As Boolean
        Dim em As New EventMessage()
        em.ClearData()

        Dim baseText As String = String.Concat("m_master.", name)
        Dim eventId As String =
            String.Concat(baseText, ".clicked.", If(before, "before", "after"))
        em.SetEventID(eventId)

        If before Then
            em.SetDataString(String.Concat(baseText, ".cancel"), "0")
        End If

        Dim eventManager = CrmHostForm.Instance.GetEventManager()
        If eventManager.IsRegisteredEvent(eventId) Then
            eventManager.ProcessEvent(eventId)

            If before AndAlso em.GetDataValueString(String.Concat(baseText, ".cancel")) = "1" Then
                Return False
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Group dialog buttons carry no action themselves. The owning group, reached through the
    ''' button's parent chain, holds the dialogaction in its Tag.
    ''' </summary>
    Private Sub MenuGroupDialog_Click(sender As Object, e As EventArgs)
        Dim button As RadButtonElement = DirectCast(sender, RadButtonElement)
        ' Relies on the fixed nesting of the dialog button inside the group element. A different
        ' nesting would make the DirectCast throw.
        Dim group As RadRibbonBarGroup = DirectCast(DirectCast(button.Parent.Parent.Parent, RadElement).Parent, RadRibbonBarGroup)
        OnPerformAction(button, group.Tag.ToString())
    End Sub

    ''' <summary>
    ''' The list's Tag is an action template, and every "{VALUE}" in it is replaced by the selected
    ''' text. For example, "filter:{VALUE}" with "Open" selected sends "filter:Open". A cleared
    ''' selection raises nothing.
    ''' </summary>
    Private Sub DropDownList_SelectedIndexChanged(sender As Object, e As Telerik.WinControls.UI.Data.PositionChangedEventArgs)
        Dim dropDownList As RadDropDownListElement = DirectCast(sender, RadDropDownListElement)

        If dropDownList.SelectedItem IsNot Nothing Then
            OnPerformAction(dropDownList, dropDownList.Tag.ToString().Replace("{VALUE}", dropDownList.SelectedItem.Text))
        End If
    End Sub

    ''' <summary>
    ''' A button with no Tag passes Nothing. OnPerformAction treats that as no action but still
    ''' fires its before and after events.
    ''' </summary>
    Private Sub MenuButton_Click(sender As Object, e As EventArgs)
        Dim navButton As RadButtonElement = DirectCast(sender, RadButtonElement)
        OnPerformAction(navButton, If(navButton.Tag Is Nothing, Nothing, navButton.Tag.ToString()))
    End Sub

    ''' <summary>
    ''' Favourites carry a ReportMenu.Item in their Tag and run it directly instead of raising
    ''' PerformAction. They are still wrapped in the same cancellable before/after events, keyed by
    ''' the element name.
    ''' </summary>
    Private Sub FavouritesTabItem_Clicked(sender As Object, e As EventArgs)
        Dim item = DirectCast(sender, RadItem)

        If TriggerEvent(item.Name, True) Then
            Dim menuEntry = DirectCast(item.Tag, ReportMenu.Item)
            menuEntry.PerformAction()

            TriggerEvent(item.Name, False)
        End If
    End Sub

    ''' <summary>
    ''' Used by menu items created with the default handler. The Tag holds the action string passed
    ''' on to OnPerformAction.
    ''' </summary>
    Private Sub Dropdown_ButtonClicked(sender As Object, e As EventArgs)
        Dim menuItem As RadItem = DirectCast(sender, RadItem)
        OnPerformAction(menuItem, menuItem.Tag)
    End Sub

    ''' <summary>
    ''' Central click path. It resolves the event name, fires the cancellable before event, records
    ''' the clicked item, raises PerformAction when the action is non-blank, and then fires the
    ''' after event. The after event still fires for blank actions, but once the before event
    ''' cancels nothing else happens, including the LastClickedItem update.
    ''' </summary>
    Private Sub OnPerformAction(sender As RadItem, action As String)
        Dim pbName As String = Nothing

        If _pbNameLookup.ContainsKey(sender.Name) Then
            pbName = _pbNameLookup(sender.Name)
        Else
            ' Names without a lookup entry, such as favourites, fall back to the name with spaces
            ' turned to underscores; for example, "Quick Email List" becomes "Quick_Email_List".
            pbName = sender.Name.Replace(" ", "_")
        End If

        If TriggerEvent(pbName, True) = False Then
            Return
        End If

        _lastClickedItem = sender

        If String.IsNullOrWhiteSpace(action) = False Then
            RaiseEvent PerformAction(sender, action)
        End If

        TriggerEvent(pbName, False)
    End Sub

#End Region

#Region "Control Creation Methods"
    ''' <summary>
    ''' Puts a tab into the contextual group for its context id. The first time an id is seen, it
    ''' creates that group collapsed and with upper-cased text; later tabs with the same id join the
    ''' existing group. Each tab is tinted with the theme's context background colour.
    ''' </summary>
    Private Sub CreateContextTab(contextId As String, contextText As String, tab As RibbonTab)
        If _contextTabs.ContainsKey(contextId) = False Then
            ' Marking the tab here keeps AddControlToTab from making it visible when buttons are
            ' added.
            tab.Tag = CONTEXT_TAG_MARKER

            Dim contextTabGroup As New ContextualTabGroup()
            contextTabGroup.Name = contextId
            contextTabGroup.Text = contextText.ToUpper()
            contextTabGroup.Visibility = ElementVisibility.Collapsed
            _contextTabs.Add(contextId, contextTabGroup)
            _ribbonBar.ContextualTabGroups.Add(contextTabGroup)
        End If

        _contextTabs(contextId).TabItems.Add(tab)
        tab.BackColor = CrmHostForm.Instance.CurrentTheme().ContextBackgroundColour
    End Sub
    ''' <summary>
    ''' Adds a button to a group on the first tab that contains the parentGroup that is passed in.
    ''' </summary>
    ''' <param name="control">The button to add.</param>
    ''' <param name="parentGroupCode">The parent group to add the button to.</param>
    ''' <param name="image">The image to use if the group is collapsed.</param>
    Private Sub AddControlToTab(control As RadItem, parentGroupCode As String, Optional image As Image = Nothing)
        ' Searches every tab's groups in order and stops at the first group whose name equals the
        ' code; if none matches, the control is silently not placed. The group, and the tab unless
        ' it is marked contextual, are made visible, which is how only populated tabs and groups
        ' appear after a build.
        For Each tab As RibbonTab In _ribbonBar.CommandTabs
            For Each ribbonBarGroup As RadRibbonBarGroup In tab.Items
                If ribbonBarGroup.Name = parentGroupCode Then
                    ribbonBarGroup.Items.Add(control)

                    ribbonBarGroup.Visibility = ElementVisibility.Visible

                    ' The first image supplied for a group becomes its collapsed image; later
                    ' buttons do not replace it.
                    If ribbonBarGroup.CollapsedImage Is Nothing Then
                        ribbonBarGroup.CollapsedImage = image
                    End If

                    'Always show the tab once something has been added to it, unless it is a context tab
                    If CStr(tab.Tag) <> CONTEXT_TAG_MARKER Then
                        tab.Visibility = ElementVisibility.Visible
                    End If

                    Exit Sub
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Gets a button group that has less than 3 items in it.
    ''' </summary>
    ''' <param name="parentGroupCode">The 'home' group that the button group will be added to if a button group is not available.</param>
    ''' <returns>A RadRibbonBarButtonGroup that has less than 3 items in it.</returns>
    Private Function GetButtonGroup(parentGroupCode As String) As RadRibbonBarButtonGroup
        ' Reuses the group's last element when it is a button group with fewer than three items,
        ' so small buttons and lists stack three high in vertical columns; a fourth small button
        ' in a group starts a new column. Any other last element, an empty group or no matching
        ' group leads to a new vertical button group, placed through AddControlToTab.
        For Each tab As RibbonTab In _ribbonBar.CommandTabs
            For Each group As RadRibbonBarGroup In tab.Items
                If group.Name = parentGroupCode Then
                    If group.Items.Count > 0 Then
                        If group.Items.Last.GetType() = GetType(RadRibbonBarButtonGroup) Then
                            Dim btnGroup As RadRibbonBarButtonGroup = DirectCast(group.Items.Last, RadRibbonBarButtonGroup)

                            If btnGroup.Items.Count < 3 Then
                                Return btnGroup
                            End If
                        End If
                    End If

                    ' Only the first group with the matching name is inspected.
                    Exit For
                End If

            Next
        Next

        'return new btn group
        Dim buttonGroup As New RadRibbonBarButtonGroup()
        buttonGroup.Orientation = System.Windows.Forms.Orientation.Vertical
        AddControlToTab(buttonGroup, parentGroupCode)
        Return buttonGroup
    End Function

    ''' <summary>
    ''' Creates a named drop-down button, optionally filled with this code's children from the
    ''' button table. It uses a medium image, or the 32-pixel placeholder when the lookup throws,
    ''' then places the button and records it in the button cache. The element itself gets no Tag;
    ''' each child menu item carries its own action.
    ''' </summary>
    Private Function CreateDropDownButton(parentGroupCode As String, text As String, action As String, name As String, image As String, loadChildren As Boolean) As RadDropDownButtonElement
        Dim button As New RadDropDownButtonElement()

        button.Name = name
        button.Text = text

        If loadChildren Then
            ' Children are added before placement. GetDropDownButtonItems matches them on this
            ' button's Name.
            Dim items() As RadItem = GetDropDownButtonItems(button)

            If items.Length > 0 Then
                button.Items.AddRange(items)
            End If
        End If

        Try
            button.Image = WeldaVan.UI.Resources.ResourceManager.GetImage(image, WeldaVan.UI.Resources.ResourceManager.ImageSize.Medium)
        Catch ex As Exception
            button.Image = WeldaVan.UI.Resources.PSCRM32.icons_general_placeholder_32_placeholder_png
        End Try
        AddControlToTab(button, parentGroupCode)

        ' The indexer assignment replaces an entry left from an earlier build under the same name.
        If _buttonCache.ContainsKey(button.Name) Then
            _buttonCache(button.Name) = button
        Else
            _buttonCache.Add(button.Name, button)
        End If

        Return button
    End Function

    ''' <summary>
    ''' Overload for callers that already have child items, such as favourites. It builds the button
    ''' without loading database children, then appends the given items. No shortcut is registered
    ''' on this path.
    ''' </summary>
    Private Sub CreateDropDownButton(parentGroupCode As String, text As String, action As String, name As String, image As String, children() As RadItem, shortcut As String)
        Dim button As RadDropDownButtonElement = CreateDropDownButton(parentGroupCode, text, action, name, image, False)

        If children IsNot Nothing AndAlso children.Length > 0 Then
            button.Items.AddRange(children)
        End If
    End Sub
    ''' <summary>
    ''' Creates a dropdownlist with the specified text and tries to find a button group with the specified parent group name
    ''' </summary>
    ''' <param name="parentGroupCode">The name of the parent group to add the DropDownList to.</param>
    ''' <param name="text">The text that is added to the DropDownList.</param>
    ''' <param name="action">The command/action that is passed back when the DropDownList is clicked.</param>
    Private Sub CreateDropDownList(parentGroupCode As String, text As String, action As String, name As String)
        ' The text column is a comma-separated list of entries; for example, "Day,Week,Month"
        ' gives three items with "Day" selected.
        Dim dropDownList As New RadDropDownListElement()

        dropDownList.Name = name

        dropDownList.Items.AddRange(text.Split(","c))
        ' The first entry is selected before the handler is attached, so this initial selection
        ' raises no action.
        dropDownList.SelectedIndex = 0

        ' Without an action the list is display-only and never calls OnPerformAction.
        If action IsNot Nothing Then
            dropDownList.Tag = action

            AddHandler dropDownList.SelectedIndexChanged, AddressOf DropDownList_SelectedIndexChanged
        End If

        Dim buttonGroup As RadRibbonBarButtonGroup = GetButtonGroup(parentGroupCode)
        buttonGroup.Items.Add(dropDownList)

        ' Each element after the first in a column gets a 10-pixel top margin to space the stack.
        If buttonGroup.Items.Count > 1 Then
            buttonGroup.Items.Last.Margin = New Padding(0, 10, 0, 0)
        End If

        If _buttonCache.ContainsKey(name) Then
            _buttonCache(name) = dropDownList
        Else
            _buttonCache.Add(name, dropDownList)
        End If
    End Sub
    ''' <summary>
    ''' Create the button and add to parent group
    ''' </summary>
    Private Sub CreateSmallButton(parentGroupCode As String, text As String, action As String, name As String, image As String, shortcut As String)
        ' Small buttons use the 16-pixel image, falling back to the 16-pixel placeholder if the
        ' lookup throws. They go into a stacked button column with a 5-pixel gap above all but the
        ' first.
        Dim smallImage As Image

        Try
            smallImage = WeldaVan.UI.Resources.ResourceManager.GetImage(image, WeldaVan.UI.Resources.ResourceManager.ImageSize.Small)
        Catch ex As Exception
            smallImage = WeldaVan.UI.Resources.PSCRM16.icons_general_placeholder_16_placeholder_png
        End Try

        Dim radButton As RadButtonElement = CreateRadButton(text, action, name, smallImage, shortcut)
        Dim buttonGroup As RadRibbonBarButtonGroup = GetButtonGroup(parentGroupCode)

        buttonGroup.Items.Add(radButton)

        If buttonGroup.Items.Count > 1 Then
            buttonGroup.Items.Last.Margin = New Padding(0, 5, 0, 0)
        End If

        If _buttonCache.ContainsKey(name) Then
            _buttonCache(name) = radButton
        Else
            _buttonCache.Add(name, radButton)
        End If
    End Sub

    ''' <summary>
    ''' Large buttons are built without their own image. The image is attached as a separate
    ''' RadImageItem child once layout gives the button a width, and the text is shifted up 14
    ''' pixels beneath it. Size is capped at 100 by 78, and text at 100 by 20. The same image
    ''' becomes the group's collapsed image if the group has none yet.
    ''' </summary>
    Private Function CreateStandardButton(parentGroupCode As String, text As String, action As String, name As String, image As String, shortcut As String) As RadButtonElement
        Dim largeImage As Image
        Try
            largeImage = WeldaVan.UI.Resources.ResourceManager.GetImage(image, WeldaVan.UI.Resources.ResourceManager.ImageSize.Medium)
        Catch ex As Exception
            largeImage = WeldaVan.UI.Resources.PSCRM32.icons_general_placeholder_32_placeholder_png
        End Try

        Dim radButton As RadButtonElement = CreateRadButton(text, action, name, Nothing, shortcut)
        DirectCast(radButton, RadButtonItem).TextAlignment = System.Drawing.ContentAlignment.BottomCenter
        radButton.MaxSize = New Size(100, 78)
        radButton.TextElement.MaxSize = New Size(100, 20)

        ' Declared before assignment so the lambda can refer to itself and unhook after its first
        ' run, which stops the image being added again on later bounds changes.
        Dim propertyChangedHandler As RadPropertyChangedEventHandler = Nothing
        propertyChangedHandler =
            Sub(sender, e)
                If e.Property.Name = "Bounds" Then
                    ' Bounds can change while the width is still zero; waiting for a positive
                    ' width defers the image until the button has a real size.
                    If radButton.Size.Width > 0 Then
                        Dim radElementCollection = radButton.Children
                        Dim imageItem As New RadImageItem() With {.Image = largeImage}
                        imageItem.ShouldHandleMouseInput = False
                        imageItem.MaxSize = largeImage.Size
                        imageItem.Alignment = ContentAlignment.TopCenter
                        imageItem.PositionOffset = New SizeF(-1.0F, 0.0F)
                        radElementCollection.Add(imageItem)
                        radButton.TextElement.PositionOffset = New SizeF(0.0F, -14.0F)

                        RemoveHandler radButton.RadPropertyChanged, propertyChangedHandler
                    End If
                End If
            End Sub
        AddHandler radButton.RadPropertyChanged, propertyChangedHandler

        AddControlToTab(radButton, parentGroupCode, largeImage)

        If _buttonCache.ContainsKey(name) Then
            _buttonCache(name) = radButton
        Else
            _buttonCache.Add(name, radButton)
        End If

        Return radButton
    End Function

    ''' <summary>
    ''' Shared base for small and standard buttons. Name, text and tooltip all come from the text
    ''' argument, and the action goes in Tag for MenuButton_Click. A non-blank shortcut is
    ''' registered to perform the same click, so shortcuts pass through the full before/after event
    ''' path.
    ''' </summary>
    Private Function CreateRadButton(text As String, action As String, name As String, image As Image, shortcut As String) As RadButtonElement
        Dim radButton As New RadButtonElement()
        radButton.Name = name
        radButton.ToolTipText = text
        radButton.Text = text
        DirectCast(radButton, RadButtonItem).Image = image

        If String.IsNullOrWhiteSpace(shortcut) = False Then
            CRM.RegisterShortcut(shortcut, Sub(x) radButton.PerformClick())
        End If

        radButton.Tag = action
        AddHandler radButton.Click, AddressOf MenuButton_Click

        Return radButton
    End Function

    ''' <summary>
    ''' With useDefaultHandler, a click sends the item's Tag as an action through OnPerformAction;
    ''' without it, the caller attaches its own handler.
    ''' </summary>
    Public Function CreateMenuItem(text As String, useDefaultHandler As Boolean) As RadMenuItem
        Dim item As New RadMenuItem()
        item.Text = text
        If useDefaultHandler Then
            AddHandler item.Click, AddressOf Dropdown_ButtonClicked
        End If

        Return item
    End Function
#End Region

#Region "Setup Methods"
    ''' <summary>
    ''' Returns menu items for rows whose upper-cased parentbutton equals the parent's name, limited
    ''' to rows for '%' or the current user, then recurses so each item gets its own children. All
    ''' rows are read into the list before any recursion, because each recursive call re-filters the
    ''' shared _buttonFilterList and would otherwise change RowCount and the rows mid-loop. A parent
    ''' with no child rows yields an empty array.
    ''' </summary>
    Private Function GetDropDownButtonItems(parentButton As RadElement) As RadItem()
        ' Codes are upper-cased when elements are named, so comparing against upper(parentbutton)
        ' makes the column's case irrelevant.
        _buttonFilterList.SetFilter("((user = '%' OR user = '" & _currentUser & "') AND upper(parentbutton) = '" & parentButton.Name & "')")
        _buttonFilterList.Filter()

        Dim items As New List(Of RadMenuItem)
        ' DataStore rows are numbered from 1.
        For i As Integer = 1 To _buttonFilterList.RowCount
            Dim btnType As Integer = _buttonFilterList.GetItem(i, "buttontype")
            Dim text As String = _buttonFilterList.GetItem(i, "text")
            Dim action As String = _buttonFilterList.GetItem(i, "action")
            Dim parent As String = _buttonFilterList.GetItem(i, "parent").ToUpper()
            Dim image As String = _buttonFilterList.GetItem(i, "icon")
            Dim name As String = _buttonFilterList.GetItem(i, "code").ToUpper()

            Dim menuItem As RadMenuItem = CreateMenuItem(text, True)

            Try
                menuItem.Image = WeldaVan.UI.Resources.ResourceManager.GetImage(image, WeldaVan.UI.Resources.ResourceManager.ImageSize.Small)
            Catch ex As Exception
                menuItem.Image = WeldaVan.UI.Resources.PSCRM16.icons_general_placeholder_16_placeholder_png
            End Try

            menuItem.Name = name

            menuItem.Tag = action
            items.Add(menuItem)
        Next

        ' Each item's Name is its upper-cased code, which becomes the parent key for the next
        ' level down.
        For Each item In DirectCast(items, ICollection(Of RadMenuItem))
            item.Items.AddRange(GetDropDownButtonItems(item))
        Next

        Return items.ToArray()
    End Function

    ''' <summary>
    ''' Takes a comma-separated module list and returns False as soon as one non-blank entry is
    ''' unlicensed. Nothing, empty or all-blank lists count as licensed. Example: "crm,,sales"
    ''' checks "crm" and "sales" and skips the empty middle entry.
    ''' </summary>
    Private Function AreModulesLicensed(modules As String) As Boolean
        If Not String.IsNullOrWhiteSpace(modules) Then
            Dim splitModules() As String = modules.Split(CChar(","))

            For Each module1 In splitModules
                If module1.Trim().Length > 0 AndAlso Not App.SharedInstance.GetPsSystem().IsModuleLicensed(module1) Then
                    Return False
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads the tab table bypassing the cache, keeps rows for '%' or the current user, and drops
    ''' unlicensed or customiser-hidden rows. Each remaining tab is added collapsed, with non-blank
    ''' customiser text (trimmed) overriding the table text. A failure on one row is logged and the
    ''' loop moves on. Returns the tab coded HOME, or Nothing when there is none; the Using disposes
    ''' the datastore.
    ''' </summary>
    Private Function BuildTabs(customiserObjects As Dictionary(Of String, WeldaVan.UI.Utilities.Customiser.CustomiserItem)) As RibbonTab
        _contextTabs = New Dictionary(Of String, ContextualTabGroup)()

        Using menuTabs = Globals.CacheManager.GetXmlApiCacheManager().LoadCachedReport("d_admin_menutab", "", Configuration.CacheManager.LoadCachedMode.bypasscache, "datavalues\system_menutab", Nothing)
            menuTabs.Retrieve()
            menuTabs.SetFilter("user = '%' OR user = '" & _currentUser & "'")
            menuTabs.Filter()

            Dim homeTab As RibbonTab = Nothing

            For i As Integer = 1 To menuTabs.RowCount
                Try
                    Dim modules As String = menuTabs.GetItem(i, "moduledependency")

                    If AreModulesLicensed(modules) = False Then
                        Continue For
                    End If

                    Dim code As String = menuTabs.GetItem(i, "code").ToUpper()

                    ' Customiser keys take the form TAB.<CODE>, GROUP.<CODE> or BUTTON.<CODE>
                    ' across the three build methods.
                    Dim objectKey As String = "TAB." + UCase(code)
                    Dim tabCustomiser As WeldaVan.UI.Utilities.Customiser.CustomiserItem
                    If customiserObjects.ContainsKey(objectKey) Then
                        tabCustomiser = customiserObjects(objectKey)
                    Else
                        tabCustomiser = Nothing
                    End If

                    If tabCustomiser IsNot Nothing AndAlso tabCustomiser.Visible = False Then
                        Continue For
                    End If

                    Dim tab As RibbonTab = New RibbonTab()
                    tab.Name = code

                    If tabCustomiser IsNot Nothing AndAlso Trim(tabCustomiser.Text) <> "" Then
                        tab.Text = Trim(tabCustomiser.Text)
                    Else
                        tab.Text = menuTabs.GetItem(i, "text")
                    End If

                    If tab.Name = "HOME" Then
                        homeTab = tab
                    End If

                    _ribbonBar.CommandTabs.Add(tab)
                    ' Stays collapsed until AddControlToTab places a control in one of its groups.
                    tab.Visibility = ElementVisibility.Collapsed

                    Dim contextId As String = menuTabs.GetItem(i, "context")
                    ' A non-empty context column makes the tab contextual, grouped with other tabs
                    ' that share the same context id.
                    If String.IsNullOrEmpty(contextId) = False Then
                        CreateContextTab(contextId, menuTabs.GetItem(i, "contexttext"), tab)
                    End If
                Catch ex As Exception
                    App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
                End Try
            Next

            Return homeTab
        End Using
    End Function

    ''' <summary>
    ''' Applies the same filtering as BuildTabs to the group table. Each group gets a fixed height
    ''' of 95, starts collapsed, and is attached to the first tab whose name equals its upper-cased
    ''' parent. A group whose parent tab was skipped or is missing is never attached, so its buttons
    ''' find no home.
    ''' </summary>
    Private Sub BuildGroups(customiserObjects As Dictionary(Of String, WeldaVan.UI.Utilities.Customiser.CustomiserItem))
        Dim menuGroups As WinPb.DataStore = Globals.CacheManager.GetXmlApiCacheManager().LoadCachedReport("d_admin_menugroup", "", Configuration.CacheManager.LoadCachedMode.bypasscache, "datavalues\system_menugroup", Nothing)
        menuGroups.Retrieve()

        menuGroups.SetFilter("user = '%' OR user = '" & _currentUser & "'")
        menuGroups.Filter()

        For i As Integer = 1 To menuGroups.RowCount
            Try
                Dim modules As String = menuGroups.GetItem(i, "moduledependency")

                If AreModulesLicensed(modules) = False Then
                    Continue For
                End If

                Dim group As RadRibbonBarGroup = New RadRibbonBarGroup()
                Dim code As String = menuGroups.GetItem(i, "code").ToUpper()

                Dim objectKey As String = "GROUP." + UCase(code)
                Dim groupCustomiser As WeldaVan.UI.Utilities.Customiser.CustomiserItem
                If customiserObjects.ContainsKey(objectKey) Then
                    groupCustomiser = customiserObjects(objectKey)
                Else
                    groupCustomiser = Nothing
                End If

                If groupCustomiser IsNot Nothing AndAlso groupCustomiser.Visible = False Then
                    Continue For
                End If

                group.Name = code

                If groupCustomiser IsNot Nothing AndAlso Trim(groupCustomiser.Text) <> "" Then
                    group.Text = Trim(groupCustomiser.Text)
                Else
                    group.Text = menuGroups.GetItem(i, "text")
                End If

                group.MinSize = New Size(0, 95)
                group.Size = New Size(0, 95)
                group.MaxSize = New Size(0, 95)
                group.Visibility = ElementVisibility.Collapsed

                Dim dialogAction As String = menuGroups.GetItem(i, "dialogaction")
                ' A non-empty dialogaction turns on the group's dialog button, whose click sends
                ' this action through MenuGroupDialog_Click.
                If Not String.IsNullOrEmpty(dialogAction) Then
                    group.ShowDialogButton = True
                    group.Tag = dialogAction
                    'WARNING: This line will prevent the garbage collector from cleaning up the RibbonHelper object
                    AddHandler group.DialogButtonClick, AddressOf MenuGroupDialog_Click
                End If

                Dim collapsingPriority As String = menuGroups.GetItem(i, "collapseorder")
                Dim order As Integer

                If String.IsNullOrWhiteSpace(collapsingPriority) Then
                    order = 0
                Else
                    order = CType(collapsingPriority, Integer)
                End If

                ' Inverts collapseorder so that smaller orders get higher priority values: blank
                ' gives Integer.MaxValue, and 3 gives 2147483644. A non-numeric value makes CType
                ' throw, and the row is logged and skipped.
                group.CollapsingPriority = Integer.MaxValue - order

                Dim parentTab As String = menuGroups.GetItem(i, "parent").ToUpper()
                For Each tab As RibbonTab In _ribbonBar.CommandTabs
                    If tab.Name = parentTab Then
                        tab.Items.Add(group)
                        Exit For
                    End If
                Next
            Catch ex As Exception
                App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds the buttons after tabs and groups exist, since placement searches groups by name.
    ''' Each row must pass the licence, plugin and customiser checks; its event name is then
    ''' recorded in _pbNameLookup, and buttontype picks the creation method. Per-row failures are
    ''' logged and the loop moves on.
    ''' </summary>
    Private Sub BuildButtons(customiserObjects As Dictionary(Of String, WeldaVan.UI.Utilities.Customiser.CustomiserItem))
        _buttonFilterList = New WinPb.DataStore(App.SharedInstance)

        Dim menuButtons As WinPb.DataStore = Globals.CacheManager.GetXmlApiCacheManager().LoadCachedReport("d_admin_menubutton", "", Configuration.CacheManager.LoadCachedMode.bypasscache, "datavalues\system_menubutton", Nothing)
        menuButtons.Retrieve()
        ' The full copy is taken before the user filter is applied here, so GetDropDownButtonItems
        ' starts from all rows and applies its own filter.
        _buttonFilterList.SetFullState(menuButtons.GetFullState())

        menuButtons.SetFilter("user = '%' OR user = '" & _currentUser & "'")
        menuButtons.Filter()

        ' Maps plugin id to running state, so each plugin is looked up once per build however many
        ' buttons depend on it.
        Dim pluginResults As New Dictionary(Of String, Boolean)

        For i As Integer = 1 To menuButtons.RowCount
            Try
                Dim modules As String = menuButtons.GetItem(i, "moduledependency")

                If AreModulesLicensed(modules) = False Then
                    Continue For
                End If

                Dim pluginDependency As String = menuButtons.GetItem(i, "plugindependency").ToUpper()

                If String.IsNullOrWhiteSpace(pluginDependency) = False Then
                    Dim eventMgr As CrmCore.Integration.EventManager = CrmHostForm.Instance.GetEventManager()
                    Dim pluginRunning As Boolean

                    If pluginResults.ContainsKey(pluginDependency) Then
                        pluginRunning = pluginResults(pluginDependency)
                    Else
                        ' An id that maps to no plugin name counts as not running, which hides the
                        ' button.
                        If String.IsNullOrWhiteSpace(eventMgr.GetPluginNameFromId(pluginDependency)) Then
                            pluginRunning = False
                        Else
                            pluginRunning = eventMgr.IsPluginRunning(eventMgr.GetPluginNameFromId(pluginDependency))
                        End If

                        pluginResults.Add(pluginDependency, pluginRunning)
                    End If

                    If pluginRunning = False Then
                        Continue For
                    End If
                End If

                Dim btnType As ButtonType = menuButtons.GetItem(i, "buttontype")
                Dim code As String = menuButtons.GetItem(i, "code").ToUpper()

                Dim objectKey As String = "BUTTON." + UCase(code)
                Dim btnCustomiser As WeldaVan.UI.Utilities.Customiser.CustomiserItem
                If customiserObjects.ContainsKey(objectKey) Then
                    btnCustomiser = customiserObjects(objectKey)
                Else
                    btnCustomiser = Nothing
                End If

                If btnCustomiser IsNot Nothing AndAlso btnCustomiser.Visible = False Then
                    Continue For
                End If

                Dim text As String

                If btnCustomiser IsNot Nothing AndAlso Trim(btnCustomiser.Text) <> "" Then
                    text = Trim(btnCustomiser.Text)
                Else
                    text = menuButtons.GetItem(i, "text")
                End If
                Dim action As String = menuButtons.GetItem(i, "action")
                Dim parent As String = menuButtons.GetItem(i, "parent").ToUpper()
                Dim image As String = menuButtons.GetItem(i, "icon")
                Dim pbItemName As String = menuButtons.GetItem(i, "pbitemname")
                Dim shortcutKeys As String = menuButtons.GetItem(i, "shortcut")

                ' A blank pbitemname falls back to the code with spaces as underscores; for
                ' example, code "NEW CONTACT" gives "NEW_CONTACT".
                If String.IsNullOrWhiteSpace(pbItemName) Then
                    pbItemName = code.Replace(" ", "_")
                End If

                ' Keyed by the upper-cased code, which is also the element name OnPerformAction
                ' looks up; a rebuild overwrites entries.
                _pbNameLookup(code) = pbItemName

                Select Case btnType
                    Case ButtonType.DropDownList
                        CreateDropDownList(parent, text, action, code)

                    Case ButtonType.SmallButton
                        CreateSmallButton(parent, text, action, code, image, shortcutKeys)

                    Case ButtonType.StandardButton
                        CreateStandardButton(parent, text, action, code, image, shortcutKeys)

                    Case ButtonType.DropDownButton
                        CreateDropDownButton(parent, text, action, code, image, True)
                End Select
            Catch ex As Exception When ex.Message = "Changing Children collection of an already disposed element"
                ' log it but don't throw, its a side effect of something else
                App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
            Catch ex As Exception
                App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
            End Try
        Next
    End Sub

    Private Function IsModuleLicensed(moduleName As String) As Boolean
        moduleName = moduleName.ToLower()

        If _moduleCache.ContainsKey(moduleName) Then
            Return _moduleCache(moduleName)
        Else
            Dim result As Boolean = App.SharedInstance.GetPsSystem().IsModuleLicensed(moduleName)
            _moduleCache.Add(moduleName, result)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Public entry point that rebuilds the whole ribbon from the database, replacing any existing
    ''' tabs.
    ''' </summary>
    Public Sub BuildDatabaseTabs()
        _buildDatabaseTabs()
    End Sub

    ''' <summary>
    ''' Clears all tabs and contextual groups and refreshes the user id and customiser settings. It
    ''' then runs tabs, groups and buttons in that order, each in its own Try, so a failing phase is
    ''' logged without stopping the later ones. Afterwards it stores the home tab, selects the first
    ''' visible tab and raises TabsBuilt. The button cache and name lookup are not cleared, only
    ''' overwritten per code.
    ''' </summary>
    Private Sub _buildDatabaseTabs()
        Try
            _ribbonBar.CommandTabs.Clear()
            _ribbonBar.ContextualTabGroups.Clear()

            _currentUser = App.SharedInstance.GetUserID()
            _moduleCache = New Dictionary(Of String, Boolean)()

            Dim customiserObjects As Dictionary(Of String, WeldaVan.UI.Utilities.Customiser.CustomiserItem) = WeldaVan.UI.Utilities.Customiser.GetCustomiserObjects()

            Dim homeTab As RibbonTab = Nothing

            Try
                homeTab = BuildTabs(customiserObjects)
            Catch ex As Exception
                App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
            End Try

            Try
                BuildGroups(customiserObjects)
            Catch ex As Exception
                App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
            End Try

            Try
                BuildButtons(customiserObjects)
            Catch ex As Exception
                App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
            End Try

            _homeTab = homeTab

            SelectFirstRibbonTab()

            RaiseEvent TabsBuilt(Me, EventArgs.Empty)
        Catch ex As Exception
            App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds favourites on the home tab. It keeps the first two home-tab items and the first
    ''' item of the second group, treated as the favourites group, and removes everything else. Up
    ''' to ten favourites become buttons, or drop-down buttons when they have children. Any beyond
    ''' ten go into one "More" drop-down in a new group; for example, 13 favourites give 10 entries
    ''' plus a More list of 3. Does nothing if there is no home tab.
    ''' </summary>
    Public Sub BuildFavouritesTab()
        If _homeTab Is Nothing Then
            Return
        End If

        While _homeTab.Items.Count > 2
            _homeTab.Items.RemoveAt(2)
        End While

        ' Requires the home tab to have at least two items, the second being a RadRibbonBarGroup.
        Dim favouritesGroup As RadRibbonBarGroup = DirectCast(_homeTab.Items(1), RadRibbonBarGroup)

        While favouritesGroup.Items.Count > 1
            favouritesGroup.Items.RemoveAt(1)
        End While

        Dim items As List(Of ReportMenu.Item) = ReportMenu.Favourites

        If items Is Nothing Then
            Return
        End If

        For Each menuItem In items.Take(10)
            If menuItem.Children.Count = 0 Then
                ' The Tag is then replaced by the favourite itself, which
                ' FavouritesTabItem_Clicked casts back in order to run it.
                Dim button As RadButtonElement = CreateStandardButton(favouritesGroup.Name, menuItem.Description, Nothing, "Favourites_" & menuItem.Id, menuItem.ImagePath, Nothing)
                button.Tag = menuItem
                button.Name = "Favourites_" & menuItem.Id
                AddHandler button.Click, AddressOf FavouritesTabItem_Clicked
            Else
                CreateDropDownButton(favouritesGroup.Name, menuItem.Description, "", "Favourites_" & menuItem.Id, menuItem.ImagePath, (From item In menuItem.Children Select CreateMenuItem(item)).ToArray(), "")
            End If
        Next

        If items.Count > 10 Then
            Dim moreGroup As New RadRibbonBarGroup()
            moreGroup.Text = "More"
            moreGroup.Name = "Favourites_More"
            _homeTab.Items.Add(moreGroup)

            CreateDropDownButton("Favourites_More", "More", "", "Favourites_More", "system:Icons\General\Browse\Browse.png", (From item In items.Skip(10) Select CreateMenuItem(item)).ToArray(), "")
        End If
    End Sub

    ''' <summary>
    ''' Builds a favourites menu item recursively. The Tag holds the favourite, and the image comes
    ''' from the item, with the 16-pixel placeholder on failure. Children are built the same way,
    ''' and clicks go to FavouritesTabItem_Clicked rather than the default action handler.
    ''' </summary>
    Private Function CreateMenuItem(lo_favItem As ReportMenu.Item) As RadMenuItem
        Dim result As RadMenuItem = CreateMenuItem(lo_favItem.Description, False)
        result.Tag = lo_favItem

        Try
            result.Image = lo_favItem.GetImage(WeldaVan.UI.Resources.ResourceManager.ImageSize.Small)
        Catch ex As Exception
            result.Image = WeldaVan.UI.Resources.PSCRM16.icons_general_placeholder_16_placeholder_png
        End Try

        result.Items.AddRange((From item As ReportMenu.Item In lo_favItem.Children Select CreateMenuItem(item)).ToArray())
        AddHandler result.Click, AddressOf FavouritesTabItem_Clicked

        Return result
    End Function
#End Region

#Region "Behavioral Methods"
    ''' <summary>
    ''' Selects the first visible command tab, and only when the ribbon is expanded, so a collapsed
    ''' ribbon is not changed. With no visible tab nothing happens.
    ''' </summary>
    Public Sub SelectFirstRibbonTab()
        If _ribbonBar.CommandTabs.Count > 0 Then
            For Each tab As RibbonTab In _ribbonBar.CommandTabs
                If tab.Visibility = ElementVisibility.Visible Then
                    If _ribbonBar.Expanded Then
                        tab.IsSelected = True
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shows every contextual group whose lower-cased key, used as a Like pattern, matches the
    ''' window name; it selects that group's first tab when the ribbon is expanded and disables the
    ''' buttons on its tabs. Non-matching groups and their tabs are collapsed. Layout is suspended
    ''' for the whole pass and resumed in Finally, even after an error.
    ''' </summary>
    Public Sub ShowContextualTab(windowName As String)
        Try
            CrmHostForm.Instance.SuspendLayout()
            Dim tabShown As Boolean = False

            ' Keys are tried longest first.
            For Each code In From item As KeyValuePair(Of String, ContextualTabGroup) In _contextTabs Order By item.Key.Length Descending

                ' A name with no dot gets "_365" appended once: "w_contact" becomes
                ' "w_contact_365", while "w.contact" or an already-suffixed name stays as it is.
                ' Because the new name ends with the suffix, later iterations leave it alone.
                If windowName IsNot Nothing AndAlso windowName.Contains(".") = False _
                            AndAlso windowName.EndsWith("_365") = False Then
                    windowName = windowName & "_365"
                End If

                ' Like treats the key as a wildcard pattern, so "*", "?" and "#" in a context id
                ' can match many names. The window name itself is not lower-cased.
                If windowName Like code.Key.ToLower() Then
                    code.Value.Visibility = ElementVisibility.Visible

                    If _ribbonBar.Expanded Then
                        DirectCast(code.Value.TabItems(0), RibbonTab).IsSelected = True
                    End If

                    tabShown = True
                    ' If the ribbon is collapsed, no tab was selected above, so this records
                    ' whatever tab was already selected.
                    _visibleContextualTab = Me.CurrentSelectedTab

                    For Each t As RibbonTab In code.Value.TabItems
                        For Each g As RadRibbonBarGroup In t.Items
                            ' Buttons placed directly in a group and those inside stacked button
                            ' columns are both disabled; other element types are left as they are.
                            For Each btn As RadButtonElement In g.Items.OfType(Of RadButtonElement)
                                btn.Enabled = False
                            Next

                            For Each bgroup In g.Items.OfType(Of RadRibbonBarButtonGroup)()
                                For Each btn As RadButtonElement In bgroup.Items.OfType(Of RadButtonElement)
                                    btn.Enabled = False
                                Next
                            Next
                        Next
                    Next

                Else
                    code.Value.Visibility = ElementVisibility.Collapsed

                    For Each tab As RadItem In code.Value.TabItems
                        tab.Visibility = ElementVisibility.Collapsed
                    Next
                End If
            Next

            ' Only a change from showing to not showing resets the selection, so calls with no
            ' match while none was shown leave the user's tab alone.
            If tabShown Then
                _showingContextualTab = True
            ElseIf _showingContextualTab Then
                SelectFirstRibbonTab()
                _showingContextualTab = False
                _visibleContextualTab = Nothing
            End If
        Catch ex As Exception
            App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
        Finally
            CrmHostForm.Instance.ResumeLayout()
        End Try

    End Sub

    ''' <summary>
    ''' Searches only the direct items of groups on the recorded contextual tab, not items inside
    ''' button columns, for the first whose name contains the text, ignoring case. Returns Nothing
    ''' when no contextual tab is recorded or nothing matches. A match of another element type makes
    ''' the DirectCast throw.
    ''' </summary>
    Public Function FindContextualRibbonButton(Of TElement As RadElement)(nameContains As String) As TElement
        If Me.VisibleContextualTab Is Nothing Then
            Return Nothing
        End If

        For Each ribbonGroup As RadRibbonBarGroup In Me.VisibleContextualTab.Items
            For Each elem As RadElement In ribbonGroup.Items
                If elem.Name.IndexOf(nameContains, System.StringComparison.OrdinalIgnoreCase) > -1 Then
                    Return DirectCast(elem, TElement)
                End If
            Next
        Next

        Return Nothing
    End Function

    Public Function GetRibbonButton(Of TElement As RadElement)(name As String) As TElement
        ' The name is upper-cased before lookup, and a name never created throws
        ' KeyNotFoundException.
        Return DirectCast(_buttonCache(name.ToUpper()), TElement)
    End Function

    ''' <summary>
    ''' Asks each report drop-down to refill for the selected window. Each one skips itself when it
    ''' is already working on that window.
    ''' </summary>
    Public Sub UpdateDropDowns()
        For Each ddl In _dropDownLists
            ddl.Update()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Base for contextual drop-down buttons filled from a report for the selected window. Update
    ''' records the window handle under a lock, and the fill checks HasHandleChanged between steps
    ''' so it stops once another window is selected. ResetUpdating clears the recorded handle only
    ''' while it still belongs to the calling fill, which lets the same window be refreshed again
    ''' later.
    ''' </summary>
    Friend MustInherit Class RibbonReportDDL
        Private _syncRoot As New Object()
        ''' <summary>
        ''' Handle of the window being filled, or IntPtr.Zero when idle.
        ''' </summary>
        Private _updatingHandle As IntPtr

        Protected _ribbonHelper As RibbonHelper

        Public Sub New(ribbonHelper As RibbonHelper)
            _ribbonHelper = ribbonHelper
        End Sub

        Protected MustOverride ReadOnly Property ButtonName() As String
        Protected MustOverride ReadOnly Property ReportName() As String
        ''' <summary>
        ''' Builds one menu item for a report row, or returns Nothing to skip the row.
        ''' </summary>
        Protected MustOverride Function CreateMenuItem(report As WinPb.DataStore, row As Integer) As RadMenuItem


        ''' <summary>
        ''' Compares before clearing, so a finishing fill for an old window does not wipe the handle
        ''' recorded by a newer Update.
        ''' </summary>
        Protected Sub ResetUpdating(handle As IntPtr)
            SyncLock _syncRoot
                If _updatingHandle = handle Then
                    _updatingHandle = IntPtr.Zero
                End If
            End SyncLock
        End Sub

        Protected Function HasHandleChanged() As Boolean
            Dim changed As Boolean

            SyncLock _syncRoot
                changed = (CRM.SelectedWindow.Handle <> _updatingHandle)
            End SyncLock

            Return changed
        End Function

        ''' <summary>
        ''' Hook run first in each fill; the base does nothing. An exception from it ends the fill
        ''' and clears the handle.
        ''' </summary>
        Protected Overridable Sub ClearExisting()
        End Sub

        ''' <summary>
        ''' Returns Nothing when the selected window has no detail or ancestor. Otherwise it loads
        ''' the report with two -1 arguments and retrieves it with the division id then the contact
        ''' id, unless both ids are blank. With both blank the report comes back unretrieved, so no
        ''' rows are added. The caller disposes it.
        ''' </summary>
        Protected Overridable Function GetRetrievedReport() As WinPb.DataStore
            Dim selDetail = CRM.SelectedWindow.PbDetail

            If selDetail Is Nothing Then
                Return Nothing
            End If

            Dim detailAncestor As XmlApi.Ancestor = selDetail.GetAncestor()

            If detailAncestor Is Nothing Then
                Return Nothing
            End If

            Dim contactId As String = detailAncestor.GetAncestorObjectIdByObjectType("contact")
            Dim divisionId As String = detailAncestor.GetAncestorObjectIdByObjectType("division")

            Dim report As WinPb.DataStore = Globals.CacheManager.GetXmlApiCacheManager().LoadCachedReport(ReportName, "", Configuration.CacheManager.LoadCachedMode.bypasscache, "", New Object() {-1, -1})

            If Trim(contactId) = "" AndAlso Trim(divisionId) = "" Then
                Return report
            End If

            report.Retrieve(divisionId, contactId)

            Return report
        End Function

        ''' <summary>
        ''' Optional first entry placed before the report rows; Nothing adds none.
        ''' </summary>
        Protected Overridable Function CreateAdditionalItem() As RadMenuItem
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns at once if the selected window's handle is already the one being filled. The
        ''' fill then runs synchronously inside the lock on the calling thread. Monitor locks are
        ''' re-entrant, so the nested SyncLock blocks in HasHandleChanged and ResetUpdating do not
        ''' block.
        ''' </summary>
        Public Sub Update()
            SyncLock _syncRoot
                If _updatingHandle = CRM.SelectedWindow.Handle Then
                    Return
                End If

                _updatingHandle = CRM.SelectedWindow.Handle

                UpdateThreadProc(_updatingHandle)
            End SyncLock
        End Sub

        ''' <summary>
        ''' The steps run in this order: clear through the hook, find the button on the visible
        ''' contextual tab, empty it on the ribbon's thread, add the optional first item, then add
        ''' one item per report row. Each HasHandleChanged exit returns without resetting, since the
        ''' handle then belongs to a newer window; every other exit resets it.
        ''' </summary>
        Private Sub UpdateThreadProc(state As Object)
            Dim handle As IntPtr = CType(state, IntPtr)

            Try
                Try
                    ClearExisting()
                Catch ex As Exception
                    ResetUpdating(handle)
                    Exit Sub
                End Try

                If HasHandleChanged() Then
                    Exit Sub
                End If

                ' Only detail windows with a detail object get a refill; other windows are just
                ' cleared and reset.
                If CRM.SelectedWindow.IsDetail AndAlso CRM.SelectedWindow.Detail IsNot Nothing Then
                    Dim ddl As RadDropDownButtonElement = _ribbonHelper.FindContextualRibbonButton(Of RadDropDownButtonElement)(ButtonName)

                    If ddl Is Nothing Then
                        ResetUpdating(handle)
                        Exit Sub
                    End If

                    Try
                        ' Invoke runs the clear on the ribbon's UI thread and waits for it to
                        ' finish.
                        _ribbonHelper.Ribbon.Invoke(Sub() ddl.Items.Clear())
                    Catch ex As Exception
                        ResetUpdating(handle)
                        Exit Sub
                    End Try

                    If HasHandleChanged() Then
                        Exit Sub
                    End If

                    Dim additionalItem As RadMenuItem = CreateAdditionalItem()

                    If additionalItem IsNot Nothing Then
                        ddl.Items.Add(additionalItem)
                    End If

                    Using report As WinPb.DataStore = GetRetrievedReport()
                        If report IsNot Nothing Then
                            If HasHandleChanged() Then
                                Exit Sub
                            End If

                            Try
                                _ribbonHelper.Ribbon.Invoke(Sub()
                                                                ' Rows are numbered from 1, and the loop stops as
                                                                ' soon as the selected window changes.
                                                                For i As Integer = 1 To report.RowCount
                                                                    Dim menuItem = CreateMenuItem(report, i)

                                                                    If menuItem IsNot Nothing Then
                                                                        ddl.Items.Add(menuItem)
                                                                    End If

                                                                    If HasHandleChanged() Then
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End Sub)
                            Catch ex As Exception
                                ResetUpdating(handle)
                                Exit Sub
                            End Try
                        End If
                    End Using
                End If
            Catch ex As Exception
                App.SharedInstance.GetLogger().WriteLine(WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex).ToString())
            End Try

            ResetUpdating(handle)
        End Sub
    End Class

    ''' <summary>
    ''' Phone-number drop-down: one dial entry per report row, plus an "Open Dialler" item at the
    ''' top.
    ''' </summary>
    Friend Class TelephonyCallList
        Inherits RibbonReportDDL

        ''' <summary>
        ''' Set by ClearExisting from the button cache, so that CreateMenuItem can reach the same
        ''' button.
        ''' </summary>
        Private _ddl As RadDropDownButtonElement

        Protected Overrides ReadOnly Property ButtonName As String
            Get
                Return "Telephony Phone Numbers"
            End Get
        End Property

        Protected Overrides ReadOnly Property ReportName As String
            Get
                Return "d_list_phonenumbers_tocall"
            End Get
        End Property

        Public Sub New(ribbonHelper As RibbonHelper)
            MyBase.New(ribbonHelper)
        End Sub

        ''' <summary>
        ''' Keeps only the first item and sets its text and image to overlay, on the ribbon's
        ''' thread. GetRibbonButton throws if no button with this name exists, which ends the fill
        ''' through the base class's handler and clears the handle.
        ''' </summary>
        Protected Overrides Sub ClearExisting()
            _ribbonHelper.Ribbon.Invoke(Sub()
                                            _ddl = _ribbonHelper.GetRibbonButton(Of RadDropDownButtonElement)(ButtonName)

                                            While _ddl.Items.Count > 1
                                                _ddl.Items.RemoveAt(1)
                                            End While

                                            If _ddl.Items.Count <> 0 Then
                                                DirectCast(_ddl.Items(0), RadMenuItem).TextImageRelation = TextImageRelation.Overlay
                                            End If
                                        End Sub)
        End Sub

        ''' <summary>
        ''' Item text has up to three lines: the division description when present, then
        ''' description2, then the phone number. The returned item's Tag is "system-default:tel:"
        ''' followed by the number, sent through the default handler.
        ''' </summary>
        Protected Overrides Function CreateMenuItem(report As WinPb.DataStore, row As Integer) As RadMenuItem
            Dim phoneNumber As String = report.GetItem(row, "addphone_phonenumber")

            Dim divisionDescription = report.GetItem(row, "division_description1")
            Dim description As String = report.GetItem(row, "description2") & vbNewLine & phoneNumber
            If Not String.IsNullOrEmpty(divisionDescription) Then
                description = report.GetItem(row, "division_description1") & vbCrLf & description
            End If

            Dim item As RadMenuItem = _ribbonHelper.CreateMenuItem(description, True)
            item.Tag = "system-Default:tel:" + phoneNumber
            DirectCast(item, RadButtonItem).TextImageRelation = TextImageRelation.Overlay
            _ddl.Items.Add(item)

            item = _ribbonHelper.CreateMenuItem(description, True)
            item.Tag = "system-default:tel:" + phoneNumber
            DirectCast(item, RadButtonItem).TextImageRelation = TextImageRelation.Overlay

            Return item
        End Function

        ''' <summary>
        ''' Its click is handled directly rather than through OnPerformAction, so it raises no
        ''' before/after events.
        ''' </summary>
        Protected Overrides Function CreateAdditionalItem() As RadMenuItem
            Dim item As RadMenuItem = _ribbonHelper.CreateMenuItem("Open Dialler", False)
            DirectCast(item, RadButtonItem).TextImageRelation = TextImageRelation.Overlay

            AddHandler item.Click, Sub(sender, e) CrmHostForm.Instance.ShowTapiDialler()

            Return item
        End Function
    End Class

    ''' <summary>
    ''' Email drop-down: one entry per contact row, plus a "New Blank Email" item at the top.
    ''' </summary>
    Friend Class QuickEmailList
        Inherits RibbonReportDDL

        Protected Overrides ReadOnly Property ButtonName As String
            Get
                Return "Quick Email List"
            End Get
        End Property

        Protected Overrides ReadOnly Property ReportName As String
            Get
                Return "d_list_quickemail"
            End Get
        End Property

        Public Sub New(ribbonHelper As RibbonHelper)
            MyBase.New(ribbonHelper)
        End Sub

        ''' <summary>
        ''' Uses the same text layout as the phone list, with the email address in place of the
        ''' number. The Tag appends the contact object id and the email address, each after a colon,
        ''' to a fixed quickemail prefix.
        ''' </summary>
        Protected Overrides Function CreateMenuItem(report As WinPb.DataStore, row As Integer) As RadMenuItem
            Dim emailAddress As String = report.GetItem(row, "contact_email")
            Dim contactId As String = report.GetItem(row, "contact_objectid")
            Dim divisionDescription = report.GetItem(row, "division_description1")


            Dim description As String = report.GetItem(row, "description2") & Environment.NewLine & emailAddress

            If Not String.IsNullOrEmpty(divisionDescription) Then
                description = report.GetItem(row, "division_description1") & Environment.NewLine & description
            End If

            Dim item As RadMenuItem = _ribbonHelper.CreateMenuItem(description, True)
            item.Tag = "outlook:quickemail:" & contactId & ":" & emailAddress
            DirectCast(item, RadButtonItem).TextImageRelation = TextImageRelation.Overlay

            Return item
        End Function

        ''' <summary>
        ''' Opens a new empty email directly, bypassing OnPerformAction and its events.
        ''' </summary>
        Protected Overrides Function CreateAdditionalItem() As RadMenuItem
            Dim item As RadMenuItem = _ribbonHelper.CreateMenuItem("New Blank Email", False)
            DirectCast(item, RadButtonItem).TextImageRelation = TextImageRelation.Overlay

            AddHandler item.Click, Sub(sender, e) WeldaVan.CrmCore.Office.Outlook.CreateEmail("", "", "", Nothing)

            Return item
        End Function
    End Class
End Class
End Namespace
