Imports System.IO

''' <summary>
''' The event spy's core: while Active, every CRM event the plug-in host handles is written to the
''' event log file ("E|" id, then "PN|" name / "PV|" value lines per data item) and announced to
''' open spy windows (CrmEventAdded). Events listed in PauseBeforeEvents/PauseAfterEvents stop
''' at a PauseEventForm where the message data can be changed. Settings are kept per user (VB
''' settings "WeldaVan CRM\EventSpy").
''' </summary>
Public Class EventSpyHandler

    Private Const LOG_HEADER As String = "Prospect 365 CRM Event Spy V1.0"
    Private Const SETTINGS_APP As String = "WeldaVan CRM"
    Private Const SETTINGS_SECTION As String = "EventSpy"

    Public Shared ReadOnly syncLockObject As New Object
    Private Shared ReadOnly _handlers As New List(Of WeakReference)
    Private Shared _pauseBefore As HashSet(Of String)
    Private Shared _pauseAfter As HashSet(Of String)
    Private Shared _spyForm As EventSpyForm

    Public Event CrmEventAdded(ByVal sender As Object, ByVal e As CrmEventEventArgs)

    Public Sub New()
        SyncLock _handlers
            _handlers.Add(New WeakReference(Me))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Whether events are recorded; starts from the saved "Active" setting.
    ''' </summary>
    Public Shared Property Active As Boolean = GetSetting("Active") = "1"

    ''' <summary>
    ''' The message of the event being handled (the API's current event data).
    ''' </summary>
    Public Shared ReadOnly Property EventMessage As WeldaVan.XmlApi.EventMessage
        Get
            Return New WeldaVan.XmlApi.EventMessage()
        End Get
    End Property

    Public Shared ReadOnly Property LogFileName As String
        Get
            Return Path.Combine(Path.GetTempPath(), "WeldaVan CRM Event Spy.0")
        End Get
    End Property

    Public Shared Function GetSetting(name As String) As String
        Return Interaction.GetSetting(SETTINGS_APP, SETTINGS_SECTION, name, "0")
    End Function

    Public Shared Sub SaveSetting(name As String, value As String)
        Interaction.SaveSetting(SETTINGS_APP, SETTINGS_SECTION, name, value)
    End Sub

    Public Shared ReadOnly Property PauseBeforeEvents As HashSet(Of String)
        Get
            If _pauseBefore Is Nothing Then _pauseBefore = LoadPauseEvents("PauseBeforeEvents")
            Return _pauseBefore
        End Get
    End Property

    Public Shared ReadOnly Property PauseAfterEvents As HashSet(Of String)
        Get
            If _pauseAfter Is Nothing Then _pauseAfter = LoadPauseEvents("PauseAfterEvents")
            Return _pauseAfter
        End Get
    End Property

    Private Shared Function LoadPauseEvents(setting As String) As HashSet(Of String)
        Dim saved = Interaction.GetSetting(SETTINGS_APP, SETTINGS_SECTION, setting, "")
        Return New HashSet(Of String)(saved.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) LCase(Trim(x))))
    End Function

    ''' <summary>
    ''' Replaces the events to pause at (ids are kept lower-case, as the host looks them up).
    ''' </summary>
    Public Shared Sub SetPauseEvents(type As PauseEventType, events As HashSet(Of String))
        Dim lowered As New HashSet(Of String)(events.Select(Function(x) LCase(x)))
        Dim setting As String = If(type = PauseEventType.Before, "PauseBeforeEvents", "PauseAfterEvents")
        SaveSetting(setting, String.Join("|", lowered))
        If type = PauseEventType.Before Then _pauseBefore = lowered Else _pauseAfter = lowered
    End Sub

    ''' <summary>
    ''' Shows the pause window for the current event (modal: the event waits until it closes).
    ''' </summary>
    Public Shared Sub ShowPauseForm(type As PauseEventType)
        Using form As New PauseEventForm()
            form.SetPauseEventType(type)
            form.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Turns the spy on for this session (the host does this when the machine enables it); with
    ''' the "AutoLoad" setting the spy window opens.
    ''' </summary>
    Public Shared Sub SetEnabled(enabled As Boolean)
        If Not enabled Then
            Active = False
            Return
        End If
        If GetSetting("AutoLoad") = "1" AndAlso (_spyForm Is Nothing OrElse _spyForm.IsDisposed) Then
            _spyForm = New EventSpyForm()
            _spyForm.TopMost = GetSetting("OnTop") = "1"
            _spyForm.Show()
        End If
    End Sub

    ''' <summary>
    ''' Records one event (when Active) and tells the spy windows.
    ''' </summary>
    Public Shared Sub HandleEvent(eventid As String)
        If Not Active Then Return
        Dim message = EventMessage
        Dim record As New Text.StringBuilder()
        record.Append(vbCrLf & "E|" & eventid)
        For i As Integer = 1 To message.GetDataCount()
            Dim name = message.GetDataName(i)
            record.Append(vbCrLf & "PN|" & name & vbCrLf & "PV|" & message.GetDataValueString(name))
        Next
        SyncLock syncLockObject
            If Not File.Exists(LogFileName) Then File.WriteAllText(LogFileName, LOG_HEADER)
            File.AppendAllText(LogFileName, record.ToString())
        End SyncLock
        Dim handlers As List(Of EventSpyHandler)
        SyncLock _handlers
            _handlers.RemoveAll(Function(w) Not w.IsAlive)
            handlers = _handlers.Select(Function(w) TryCast(w.Target, EventSpyHandler)).Where(Function(h) h IsNot Nothing).ToList()
        End SyncLock
        For Each handler In handlers
            handler.OnCrmEventAdded(eventid)
        Next
    End Sub

    Private Sub OnCrmEventAdded(eventid As String)
        RaiseEvent CrmEventAdded(Me, New CrmEventEventArgs With {.EventID = eventid})
    End Sub

    Public Shared Function LoadEventLogFromFile() As String
        If Not File.Exists(LogFileName) Then Return LOG_HEADER
        Return File.ReadAllText(LogFileName)
    End Function

    Public Shared Sub ResetEventLog()
        File.WriteAllText(LogFileName, LOG_HEADER)
    End Sub
End Class
