' Collects Telerik shortcuts, each paired with its own callback, and joins the shared
' RadShortcutManager only while at least one shortcut is held. RegisterShortcut fills the callback
' dictionary and the shortcut collection together, and OnShortcut later looks up the fired
' shortcut in that dictionary.
Imports Telerik.WinControls
Imports WeldaVan.CrmCore.UI
Imports WeldaVan.UI.ErrorHandler

Public Class ShortcutProvider
    Implements IShortcutProvider
    Private _shortcuts As RadShortcutCollection
    Private registered As Boolean
    Private _callbacks As Dictionary(Of RadShortcut, Action(Of RadShortcut))
    Public Sub New()
        _callbacks = New Dictionary(Of RadShortcut, Action(Of RadShortcut))()
        _shortcuts = New RadShortcutCollection(Me)
    End Sub

    Public Sub OnPartialShortcut(e As PartialShortcutEventArgs) Implements IShortcutProvider.OnPartialShortcut
        e.Handled = True
    End Sub

    Public Sub OnShortcut(e As ShortcutEventArgs) Implements IShortcutProvider.OnShortcut
        Try
            ' Callbacks run only when the CRM host form is the active window and is not capturing
            ' the mouse; any error, including a shortcut with no stored callback, goes to
            ' ExceptionManager.
            If (UI.Native.NativeMethods.GetActiveWindow() = CrmHostForm.Instance.Handle) AndAlso (Not CrmHostForm.Instance.Capture) Then
                _callbacks(e.Shortcut).Invoke(e.Shortcut)
                e.Handled = True
            End If
        Catch ex As Exception
            ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Sub OnShortcutsChanged() Implements IShortcutProvider.OnShortcutsChanged
        If _shortcuts.Count > 0 Then
            ' The registered flag stops the provider from being added to, or removed from, the
            ' manager twice.
            If Not registered Then
                RadShortcutManager.Instance.AddShortcutProvider(Me)
                registered = True
            End If
        Else
            If registered Then
                RadShortcutManager.Instance.RemoveShortcutProvider(Me)
                registered = False
            End If
        End If
    End Sub

    Public ReadOnly Property Shortcuts() As RadShortcutCollection Implements IShortcutProvider.Shortcuts
        Get
            Return _shortcuts
        End Get
    End Property

    Public Sub RegisterShortcut(shortcut As RadShortcut, action As Action(Of RadShortcut))
        ' Dictionary.Add throws on a shortcut that is already registered, before it can be added
        ' to the collection a second time.
        _callbacks.Add(shortcut, action)
        _shortcuts.Add(shortcut)
    End Sub
End Class
