' Turns clicks on a context menu's items into public events that a host control subscribes to, and
' lets the host show or hide whole groups of items. Each Click handler forwards the original
' sender and EventArgs unchanged, so this class holds no state and does no filtering, sorting or
' exporting itself. The menu item and separator fields are declared in another part of this
' partial class. The host should call ShowSection before displaying the menu to choose which
' groups appear.
Namespace DataWindow
Public Class DWContextMenu

    ''' <summary>
    ''' Each event below is raised by exactly one Click handler in this class. Subscribers receive
    ''' the clicked item as sender, not this menu.
    ''' </summary>
    Public Event OpenDetailsMenuItemClicked As EventHandler
    Public Event FilterBySelectionMenuItemClicked As EventHandler
    Public Event FilterExcludingSelectionMenuItemClicked As EventHandler
    Public Event RemoveFilterSelectionMenuItemClicked As EventHandler
    ''' <summary>
    ''' Raised by OriginalFilterMenuItem; subscribers must use this spelling of the event name.
    ''' </summary>
    Public Event OrigialFilterMenuItemClicked As EventHandler
    Public Event SortAscendingMenuItemClicked As EventHandler
    Public Event SortDescendingMenuItemClicked As EventHandler
    Public Event OriginalSortMenuItemClicked As EventHandler
    Public Event SpecifySortMenuItemClicked As EventHandler
    Public Event ChooseMoveColumnMenuItemClicked As EventHandler
    Public Event PrintMenuItemClicked As EventHandler
    Public Event SaveAsMenuItemClicked As EventHandler
    Public Event NotifyMenuItemClicked As EventHandler
    Public Event SendToActivityItemClicked As EventHandler

    Private Sub OpenDetailsMenuItem_Click(sender As Object, e As EventArgs) Handles OpenDetailsMenuItem.Click
        RaiseEvent OpenDetailsMenuItemClicked(sender, e)
    End Sub

    Private Sub FilterBySelectionMenuItem_Click(sender As Object, e As EventArgs) Handles FilterBySelectionMenuItem.Click
        RaiseEvent FilterBySelectionMenuItemClicked(sender, e)
    End Sub

    Private Sub FilterExcludingSelectionMenuItem_Click(sender As Object, e As EventArgs) Handles FilterExcludingSelectionMenuItem.Click
        RaiseEvent FilterExcludingSelectionMenuItemClicked(sender, e)
    End Sub

    Private Sub RemoveSelectionFilterMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveSelectionFilterMenuItem.Click
        RaiseEvent RemoveFilterSelectionMenuItemClicked(sender, e)
    End Sub

    Private Sub OriginalFilterMenuItem_Click(sender As Object, e As EventArgs) Handles OriginalFilterMenuItem.Click
        RaiseEvent OrigialFilterMenuItemClicked(sender, e)
    End Sub

    Private Sub SortAscendingMenuItem_Click(sender As Object, e As EventArgs) Handles SortAscendingMenuItem.Click
        RaiseEvent SortAscendingMenuItemClicked(sender, e)
    End Sub

    Private Sub SortDescendingMenuItem_Click(sender As Object, e As EventArgs) Handles SortDescendingMenuItem.Click
        RaiseEvent SortDescendingMenuItemClicked(sender, e)
    End Sub

    Private Sub OriginalSortMenuItem_Click(sender As Object, e As EventArgs) Handles OriginalSortMenuItem.Click
        RaiseEvent OriginalSortMenuItemClicked(sender, e)
    End Sub

    Private Sub SpecifySortMenuItem_Click(sender As Object, e As EventArgs) Handles SpecifySortMenuItem.Click
        RaiseEvent SpecifySortMenuItemClicked(sender, e)
    End Sub

    Private Sub ChooseMoveMenuItem_Click(sender As Object, e As EventArgs) Handles ChooseMoveMenuItem.Click
        RaiseEvent ChooseMoveColumnMenuItemClicked(sender, e)
    End Sub

    ''' <summary>
    ''' Despite the trailing 1 in its name, this handler is wired by Handles to
    ''' SaveAsToolStripMenuItem.
    ''' </summary>
    Private Sub SaveAsToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        RaiseEvent SaveAsMenuItemClicked(sender, e)
    End Sub

    Private Sub PrintToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PrintToolStripMenuItem.Click
        RaiseEvent PrintMenuItemClicked(sender, e)
    End Sub

    Private Sub NotifyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NotifyToolStripMenuItem.Click
        RaiseEvent NotifyMenuItemClicked(sender, e)
    End Sub

    ''' <summary>
    ''' The item wired here is the field SendContactsToActivity, not a field named after the
    ''' handler.
    ''' </summary>
    Private Sub SendToActivityToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SendContactsToActivity.Click
        RaiseEvent SendToActivityItemClicked(sender, e)
    End Sub

    ''' <summary>
    ''' Each Boolean sets Visible on one group together with the separator before it, so a hidden
    ''' group leaves no stray divider. For example, openDetails True, filter False and sort True
    ''' shows Open Details and the three sort items, and hides the four filter items and
    ''' BeforeFilterSeperator.
    ''' </summary>
    Friend Sub ShowSection(ByVal openDetails As Boolean, ByVal filter As Boolean, ByVal sort As Boolean, ByVal specify As Boolean, ByVal chooseMove As Boolean, ByVal export As Boolean, ByVal notify As Boolean, ByVal sendToActivity As Boolean)
        OpenDetailsMenuItem.Visible = openDetails
        BeforeFilterSeperator.Visible = filter
        FilterBySelectionMenuItem.Visible = filter
        FilterExcludingSelectionMenuItem.Visible = filter
        RemoveSelectionFilterMenuItem.Visible = filter
        OriginalFilterMenuItem.Visible = filter
        BeforeSortSeperator.Visible = sort
        SortAscendingMenuItem.Visible = sort
        SortDescendingMenuItem.Visible = sort
        OriginalSortMenuItem.Visible = sort
        ' These three items are hidden on every call, whatever specify holds, so they stay hidden
        ' unless other code shows them afterwards.
        BeforeSpecifySeperator.Visible = False
        SpecifySortMenuItem.Visible = False
        SpecifyFilterMenuItem.Visible = False
        BeforeChooseColumnsSeperator.Visible = chooseMove
        ChooseMoveMenuItem.Visible = chooseMove
        BeforeSendToActivitySeparator.Visible = sendToActivity
        SendContactsToActivity.Visible = sendToActivity
        ' One export flag controls both Print and Save As, so neither can be shown without the
        ' other.
        BeforeExportSeperator.Visible = export
        PrintToolStripMenuItem.Visible = export
        SaveAsToolStripMenuItem.Visible = export
        ' The notify item and its separator are set last, but they follow the notify flag just
        ' like the other groups.
        NotifyToolStripMenuItem.Visible = notify
        BeforeNotifySeparator.Visible = notify
    End Sub
End Class
End Namespace
