' Hosts the notification contract as one shared service object inside a Windows Forms application
' context, whose message loop owns the tray icon, its menu and the toasts. Service calls arrive on
' service threads: each records the time of contact, then queues any work on controls to the
' hidden control's thread. As a result, only the loop thread reads or changes `_toasts` and
' `_menuItems`. Menu ids are returned at once and kept in a locked set, so removals can be
' accepted or refused off the loop thread. A five-second timer checks for idleness and ends the
' loop, which closes the host. The program opens the host before it runs this context.
Imports System.ServiceModel
Imports WeldaVan.Database

''' <summary>
''' The notification service (019's INotificationService) with its tray icon and toasts. Made on the thread that runs
''' its message loop; the service's calls come on other threads and hand their work to that thread.
''' Clients are counted by Register/Unregister; every call (KeepAlive too) counts as contact. The program ends once
''' no toast shows and no call came for IdleTimeout while no client is registered, or for KeepAliveTimeout while
''' clients are registered (they stopped calling KeepAlive).
''' </summary>
<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple, UseSynchronizationContext:=False)>
Public Class NotificationService
    Inherits ApplicationContext
    Implements INotificationService

    ''' <summary>
    ''' `IsIdle` reads both timeouts on every timer tick, so a change to either takes effect at the
    ''' next check, at most five seconds later.
    ''' </summary>
    Public Property IdleTimeout As TimeSpan = TimeSpan.FromMinutes(1)
    Public Property KeepAliveTimeout As TimeSpan = TimeSpan.FromMinutes(5)

    ''' <summary>
    ''' A hidden control used only as the target of `BeginInvoke`. The constructor creates its
    ''' handle on the loop thread, and that handle must exist before the first service call queues
    ''' work.
    ''' </summary>
    Private ReadOnly _ui As New Control()
    Private ReadOnly _tray As New NotifyIcon()
    Private ReadOnly _toasts As New List(Of ToastForm)
    ''' <summary>
    ''' Guarded by `SyncLock` because service threads use it. An id is in this set before its menu
    ''' item exists, and `BeginInvoke` runs queued work in order, so a removal that follows an add
    ''' always runs after that add.
    ''' </summary>
    Private ReadOnly _menuIds As New HashSet(Of String)
    Private ReadOnly _menuItems As New Dictionary(Of String, ToolStripMenuItem)
    ''' <summary>
    ''' A Windows Forms timer, so `Tick` runs on the loop thread, the same thread that changes
    ''' `_toasts`.
    ''' </summary>
    Private WithEvents _lifetime As New Timer() With {.Interval = 5000}
    Private _host As ServiceHost
    Private _clients As Integer
    ''' <summary>
    ''' Starts at construction. If no client ever registers, the program ends about one minute after
    ''' start, give or take the five-second tick.
    ''' </summary>
    Private _lastContact As DateTime = DateTime.UtcNow

    Public Sub New()
        _ui.CreateControl()
        _tray.Icon = SystemIcons.Application
        _tray.Text = "WeldaVan CRM"
        _tray.ContextMenuStrip = New ContextMenuStrip()
        _tray.Visible = True
        _lifetime.Start()
    End Sub

    ''' <summary>Starts answering on the notification address.</summary>
    Public Sub Open()
        ' Passing this instance means every call shares this object's counters and collections.
        _host = New ServiceHost(Me)
        _host.AddServiceEndpoint(GetType(INotificationService), Utility.CreateProfileHandlerBinding(), Utility.NotificationAddress)
        _host.Open()
    End Sub

    ''' <summary>The toasts showing now.</summary>
    Public ReadOnly Property Toasts As IReadOnlyList(Of ToastForm)
        Get
            ' A copy, so a caller cannot change the list the loop thread maintains.
            Return _toasts.ToList()
        End Get
    End Property

    ''' <summary>The tray icon's menu.</summary>
    Public ReadOnly Property TrayMenu As ContextMenuStrip
        Get
            Return _tray.ContextMenuStrip
        End Get
    End Property

    Private Sub Contact()
        _lastContact = DateTime.UtcNow
    End Sub

    Private Sub OnUi(work As Action)
        ' Returns without waiting, so a service call finishes before its UI work has run.
        _ui.BeginInvoke(work)
    End Sub

    Public Sub Register() Implements INotificationService.Register
        Threading.Interlocked.Increment(_clients)
        Contact()
    End Sub

    Public Sub Unregister() Implements INotificationService.Unregister
        ' A surplus `Unregister` is clamped back to zero: 0 becomes -1, then 0. Otherwise the next
        ' `Register` would still leave the count at zero.
        If Threading.Interlocked.Decrement(_clients) < 0 Then Threading.Interlocked.Exchange(_clients, 0)
        Contact()
    End Sub

    Public Sub KeepAlive() Implements INotificationService.KeepAlive
        Contact()
    End Sub

    Public Sub ShowNotification(title As String, text As String, imagePath As String, iconPath As String, duration As Integer, command As NotifyAction) Implements INotificationService.ShowNotification
        Contact()
        OnUi(Sub()
                 Dim toast As New ToastForm(title, text, imagePath, duration, command)
                 AddHandler toast.FormClosed, Sub()
                                                  _toasts.Remove(toast)
                                                  ' Closing a toast also counts as contact, so the
                                                  ' quiet period starts again once the last toast is
                                                  ' gone.
                                                  Contact()
                                              End Sub
                 ' Toasts stack upwards from the bottom right of the screen.
                 Dim area = Screen.PrimaryScreen.WorkingArea
                 ' Each new toast is placed above the ones still showing. For example, a toast of
                 ' height 90 with two toasts already showing has its top at the working area's
                 ' bottom minus 98 × 3 = 294.
                 toast.Location = New Point(area.Right - toast.Width - 8, area.Bottom - (toast.Height + 8) * (_toasts.Count + 1))
                 _toasts.Add(toast)
                 toast.Show()
             End Sub)
    End Sub

    Public Function AddMenuItem(text As String, parent As String, checkState As MenuItemCheckState, command As NotifyAction) As String Implements INotificationService.AddMenuItem
        Contact()
        Dim id = Guid.NewGuid().ToString()
        SyncLock _menuIds
            _menuIds.Add(id)
        End SyncLock
        OnUi(Sub()
                 Dim item As New ToolStripMenuItem(text) With {.CheckOnClick = checkState <> MenuItemCheckState.None, .Checked = checkState = MenuItemCheckState.Checked}
                 AddHandler item.Click, Sub() RunCommand(command, item.Checked)
                 _menuItems(id) = item
                 Dim parentItem As ToolStripMenuItem = Nothing
                 ' A `Nothing`, unknown or removed parent id puts the item on the tray menu's top
                 ' level.
                 If parent IsNot Nothing AndAlso _menuItems.TryGetValue(parent, parentItem) Then
                     parentItem.DropDownItems.Add(item)
                 Else
                     _tray.ContextMenuStrip.Items.Add(item)
                 End If
             End Sub)
        Return id
    End Function

    Public Function RemoveMenuItem(id As String) As Boolean Implements INotificationService.RemoveMenuItem
        Contact()
        SyncLock _menuIds
            ' `Nothing`, an unknown id, or an id that was already removed gives `False`, so a
            ' second removal of the same item reports `False`.
            If id Is Nothing OrElse Not _menuIds.Remove(id) Then Return False
        End SyncLock
        OnUi(Sub()
                 Dim item As ToolStripMenuItem = Nothing
                 If _menuItems.TryGetValue(id, item) Then
                     _menuItems.Remove(id)
                     ' `Owner` is the menu strip or drop-down that holds the item, whichever level
                     ' it was added at.
                     item.Owner?.Items.Remove(item)
                     item.Dispose()
                 End If
             End Sub)
        Return True
    End Function

    ''' <summary>Runs an action away from the message loop: a window action waits for the CRM's answer.</summary>
    Friend Shared Sub RunCommand(command As NotifyAction, isChecked As Boolean)
        If command Is Nothing Then Return
        ' Keeps a slow command off the message loop. Its exception is only traced, so one failing
        ' command cannot end the program.
        Task.Run(Sub()
                     Try
                         command.Execute(isChecked)
                     Catch ex As Exception
                         Trace.WriteLine("Notification action failed: " & ex.ToString())
                     End Try
                 End Sub)
    End Sub

    ''' <summary>True once the clients are gone (see the class's summary).</summary>
    Public ReadOnly Property IsIdle As Boolean
        Get
            Dim quiet = DateTime.UtcNow - _lastContact
            ' A showing toast keeps the program alive. Otherwise: with two clients and the last
            ' call six minutes ago, 6 > 5 minutes means idle; with no clients, 90 seconds of quiet
            ' is over one minute, so also idle.
            Return _toasts.Count = 0 AndAlso quiet > If(_clients > 0, KeepAliveTimeout, IdleTimeout)
        End Get
    End Property

    Private Sub Lifetime_Tick(sender As Object, e As EventArgs) Handles _lifetime.Tick
        If IsIdle Then ExitThread()
    End Sub

    Protected Overrides Sub ExitThreadCore()
        _lifetime.Stop()
        _tray.Visible = False
        ' Only an opened host is closed here; `Dispose` still releases a host in any other state.
        If _host IsNot Nothing AndAlso _host.State = CommunicationState.Opened Then _host.Close()
        MyBase.ExitThreadCore()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            ' `ServiceHost` implements `IDisposable` explicitly, hence the cast.
            If _host IsNot Nothing Then CType(_host, IDisposable).Dispose()
            _tray.Dispose()
            _lifetime.Dispose()
            _ui.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
