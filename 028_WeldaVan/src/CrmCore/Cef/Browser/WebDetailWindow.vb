' Wraps one detail window that lives in an app host and is identified by a numeric Id. The public
' methods forward commands and field reads or writes to the host, keyed by that Id. Host-side
' notices come back through the Friend methods and title or icon setters, which re-raise them as
' .NET events for subscribers. A new instance must have Initialise awaited first, since that is
' where the host creates the window from Config.
Imports WeldaVan.CrmCore.Cef.EventSpy
Imports CefSharp.WinForms
Imports Newtonsoft.Json

Namespace CrmCore.Cef.Browser
Public Class WebDetailWindow

    Public Event TitleChanged As EventHandler
    Public Event IconChanged As EventHandler
    Public Event Closed As EventHandler
    Public Event WindowEvent As EventHandler(Of WindowEventArgs)
    Public Event CloseRequested As EventHandler
    Public Event SetRecordIdRequested As EventHandler(Of RecordCreatedEventArgs)

    ''' <summary>
    ''' Shared by every instance, so Ids are unique within the process. Interlocked keeps them
    ''' distinct even when windows are built on several threads at once.
    ''' </summary>
    Private Shared WindowUID As Integer = 1
    Private ReadOnly _id As Integer
    Private _config As WebDetailWindowConfig
    Private _host As AppHostInterface

    Public Property Config As WebDetailWindowConfig
        Get
            Return _config
        End Get
        Private Set
            _config = Value
        End Set
    End Property

    Public Property Host As AppHostInterface
        Get
            Return _host
        End Get
        Private Set
            _host = Value
        End Set
    End Property

    Public ReadOnly Property Id As Integer
        Get
            Return _id
        End Get
    End Property

    Private _title As String
    Public Property Title As String
        Get
            Return _title
        End Get
        Friend Set (value As String)
            _title = value
            ' Raised on every assignment, even when the value is the same as before.
            RaiseEvent TitleChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Private _icon As String
    Public Property Icon As String
        Get
            Return _icon
        End Get
        Friend Set (value As String)
            _icon = value
            RaiseEvent IconChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Friend  Sub New(ByVal config As WebDetailWindowConfig, ByVal host As AppHostInterface)
        ' Interlocked.Increment returns the new counter value, so with the counter starting at 1
        ' the first window gets Id 2.
        _id = System.Threading.Interlocked.Increment(WindowUID)
        Me.Config = config
        Me.Host = host

        ' The config carries the Id into the host, so Initialise can check that the host echoes it
        ' back.
        Me.Config.Id = Me.Id
    End Sub
    ''' <summary>
    ''' Only raises the event; subscribers decide how to apply the new record Id.
    ''' </summary>
    Friend Sub RequestSetRecordId(ByVal evt As RecordCreatedEventArgs)
        RaiseEvent SetRecordIdRequested(Me, evt)
    End Sub

    Public Sub [Select]()
        Me.Host.SelectWindow(Me.Id)
    End Sub

    Friend Sub RequestClose()
        RaiseEvent CloseRequested(Me, EventArgs.Empty)
    End Sub
    ''' <summary>
    ''' Copies the EventId and Properties of the host event into a WindowEventArgs for subscribers.
    ''' </summary>
    Friend Sub TriggerEvent(ByVal evt As AppHostChannel.ApplicationEvent)
        RaiseEvent WindowEvent(Me, New WindowEventArgs(evt.EventId, evt.Properties))
    End Sub
    ''' <summary>
    ''' Any exception from the host is caught and dropped, so callers get no sign of failure.
    ''' </summary>
    Public Sub Close()
        Try
            Me.Host.CloseWindow(Me.Id)
        Catch ex As Exception

        End Try
    End Sub

    Friend Async Function Initialise() As Task
        ' The host returns the Id it gave the new window. If it differs from this Id, calls keyed
        ' by Id would reach the wrong window, so it throws.
        If (Await Me.Host.CreateDetail(Me.Config)) <> Me.Id Then
            Throw New ApplicationException("ID of created window does not match source ID.")
        End If
    End Function

    Public Async Function Load() As Task
        Await Me.Host.LoadWindow(Me.Id)
    End Function

    Public Async Function Refresh() As Task
        Await Me.Host.RefreshWindow(Me.Id)
    End Function

    Public Async Function Modify() As Task
        Await Me.Host.ModifyWindow(Me.Id)
    End Function

    Public Async Function Accept() As Task
        Await Me.Host.AcceptWindow(Me.Id)
    End Function

    Public Async Function Reject() As Task
        Await Me.Host.RejectWindow(Me.Id)
    End Function

    Public Async Function Delete() As Task
        Await Me.Host.DeleteRecord(Me.Id)
    End Function

    Public Async Function GetValue(ByVal field As String) As Task(Of Object)
        Return Await Me.Host.GetValueFromWindow(Me.Id, field)
    End Function

    Public Async Function SetValue(ByVal field As String, ByVal value As Object) As Task
        Await Me.Host.SetValueIntoWindow(Me.Id, field, value)
    End Function

    Public Async Function GetAncestors() As Task(Of Dictionary(Of String, Object))
        Return Await Me.Host.GetAncestors(Me.Id)
    End Function

End Class
End Namespace
