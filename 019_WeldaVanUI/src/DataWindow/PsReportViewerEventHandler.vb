' Forwards events of a ReportViewer's DataWindowControl to the CRM event manager. Each event gets
' an ID made of the viewer's FullName plus a suffix. When that ID is registered, the handler
' clears the shared EventMessage, writes event data keyed by FullName and calls ProcessEvent. For
' events that can be cancelled, a feedback callback then reads a ".cancel" value back from
' EventMessage and sets the Sybase event action. When the ID is not registered and the manager is
' initialised, the handler detaches itself, so later raises of that event skip the lookup.
Imports Sybase.DataWindow
Imports WeldaVan.UI.Forms
Imports WeldaVan.UI.internal
Imports WeldaVan.xmlapi

Namespace DataWindow
Public Class PsReportViewerEventHandler
    Inherits PsControlEventHandler

    Private Const EVENT_RETRIEVED_BEFORE As String = ".retrieved.before"
    Private Const EVENT_RETRIEVED_AFTER As String = ".retrieved.after"
    Private Const EVENT_ITEMCHANGED_BEFORE As String = ".itemchanged.before"
    Private Const EVENT_ROWFOCUSCHANGED_BEFORE As String = ".rowfocuschanged.before"
    Private Const EVENT_ITEMFOCUSCHANGED_BEFORE As String = ".itemfocuschanged.before"

    Dim WithEvents _reportViewer As ReportViewer
    Dim WithEvents _dataWindowControl As DataWindowControl

    Public Sub New(ByVal control As ReportViewer)
        MyBase.New(control)
        _reportViewer = control
        _dataWindowControl = _reportViewer.DataWindowControl
        InitialiseEventHandlers()
    End Sub

    ''' <summary>
    ''' Handlers are attached here with AddHandler so that each one can later detach itself with
    ''' RemoveHandler.
    ''' </summary>
    Protected Sub InitialiseEventHandlers()
        AddHandler _dataWindowControl.BeginRetrieve, AddressOf _dataWindowControl_BeginRetrieve
        AddHandler _dataWindowControl.EndRetrieve, AddressOf _dataWindowControl_EndRetrieve
        AddHandler _dataWindowControl.ItemChanged, AddressOf _dataWindowControl_ItemChanged
        AddHandler _dataWindowControl.RowFocusChanged, AddressOf _dataWindowControl_RowFocusChanged
        AddHandler _dataWindowControl.MouseClick, AddressOf _dataWindowControl_ClickedBefore
        AddHandler _dataWindowControl.ItemFocusChanged, AddressOf _dataWindowControl_ItemFocusChanged
    End Sub

    ''' <summary>
    ''' Overridden with an empty body, so the inherited click handler does nothing for this control;
    ''' clicks are reported through the DataWindowControl's MouseClick handler instead.
    ''' </summary>
    Protected Overrides Sub _control_ClickedBefore(sender As Object, e As System.ComponentModel.CancelEventArgs)
    End Sub

    ''' <summary>
    ''' Passes the current row, the name of the object under the mouse and the click coordinates.
    ''' The row is CurrentRow, not necessarily the row under the pointer. No feedback callback is
    ''' given, so the click can't be cancelled.
    ''' </summary>
    Protected Overridable Sub _dataWindowControl_ClickedBefore(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim eventID As String
            Dim eventRegistered As Boolean

            eventID = _reportViewer.FullName & EVENT_CLICKED_BEFORE
            eventRegistered = Config.GetCrmEventManager.IsRegisteredEvent(eventID)

            Dim tmpObjUnder As ObjectAtPointer

            If eventRegistered Then
                EventMessage.ClearData()

                EventMessage.SetDataString(_reportViewer.FullName & ".row", _dataWindowControl.CurrentRow)

                tmpObjUnder = _dataWindowControl.ObjectUnderMouse
                EventMessage.SetDataString(_reportViewer.FullName & ".object", tmpObjUnder.Gob.Name)

                'X and Y relative to object found.
                EventMessage.SetDataString(_reportViewer.FullName & ".xpos", e.X)
                EventMessage.SetDataString(_reportViewer.FullName & ".ypos", e.Y)

                Config.GetCrmEventManager().ProcessEvent(eventID, GetControl, Nothing, e)
            ElseIf Config.GetCrmEventManager().Initialised Then
                RemoveHandler _dataWindowControl.MouseClick, AddressOf _dataWindowControl_ClickedBefore
            End If
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.ProcessException(ex)
        End Try
    End Sub

    Protected Overridable Sub _dataWindowControl_BeginRetrieve(sender As Object, e As Sybase.DataWindow.BeginRetrieveEventArgs)
        Try
            Dim eventID As String = _reportViewer.FullName & EVENT_RETRIEVED_BEFORE
            If Config.GetCrmEventManager().IsRegisteredEvent(eventID) Then
                EventMessage.ClearData()
                ' Unlike ItemChanged, no ".cancel" key is seeded after ClearData, so the retrieve
                ' is cancelled only if the event processing writes "1".
                Config.GetCrmEventManager.ProcessEvent(eventID, GetControl, AddressOf ProcessEventFeedback_RetrieveBefore, e)
            ElseIf Config.GetCrmEventManager.Initialised Then
                RemoveHandler _dataWindowControl.BeginRetrieve, AddressOf _dataWindowControl_BeginRetrieve
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' "1" maps to CancelRetrieve; any other value, or none, leaves the retrieve going ahead.
    ''' </summary>
    Protected Overridable Sub ProcessEventFeedback_RetrieveBefore(e As Sybase.DataWindow.BeginRetrieveEventArgs)
        Dim cancel As String = EventMessage.GetDataValueString(_reportViewer.FullName & ".cancel")
        If cancel = "1" Then
            e.Action = BeginRetrieveAction.CancelRetrieve
        End If
    End Sub

    Protected Overridable Sub _dataWindowControl_EndRetrieve(sender As Object, e As Sybase.DataWindow.EndRetrieveEventArgs)
        Try
            Dim eventID As String = _reportViewer.FullName & EVENT_RETRIEVED_AFTER
            If Config.GetCrmEventManager.IsRegisteredEvent(eventID) Then
                EventMessage.ClearData()
                Config.GetCrmEventManager.ProcessEvent(eventID, GetControl, Nothing, e)
            ElseIf Config.GetCrmEventManager.Initialised Then
                RemoveHandler _dataWindowControl.EndRetrieve, AddressOf _dataWindowControl_EndRetrieve
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overridable Sub _dataWindowControl_ItemChanged(sender As Object, e As Sybase.DataWindow.ItemChangedEventArgs)
        Try
            Dim eventID As String = _reportViewer.FullName & EVENT_ITEMCHANGED_BEFORE
            If Config.GetCrmEventManager.IsRegisteredEvent(eventID) Then
                EventMessage.ClearData()
                EventMessage.SetDataString(_reportViewer.FullName & ".changedrow", e.RowNumber)
                EventMessage.SetDataString(_reportViewer.FullName & ".changedcolumn", e.ColumnName)
                EventMessage.SetDataString(_reportViewer.FullName & ".newvalue", e.Data)
                ' ".cancel" is seeded with "0" so that the feedback callback finds a no-change
                ' value unless the event processing overwrites it.
                EventMessage.SetDataString(_reportViewer.FullName & ".cancel", "0")
                Config.GetCrmEventManager.ProcessEvent(eventID, GetControl, AddressOf ProcessEventFeedbackItemChangedBefore, e)
            ElseIf Config.GetCrmEventManager.Initialised Then
                RemoveHandler _dataWindowControl.ItemChanged, AddressOf _dataWindowControl_ItemChanged
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' "1" cancels the change and "2" rejects it; any other value leaves e.Action as it was, so the
    ''' new value is accepted.
    ''' </summary>
    Protected Overridable Sub ProcessEventFeedbackItemChangedBefore(e As Sybase.DataWindow.ItemChangedEventArgs)
        Dim cancel As String = EventMessage.GetDataValueString(_reportViewer.FullName & ".cancel")
        If cancel = "1" Then
            e.Action = ItemChangedAction.CancelChange
        ElseIf cancel = "2" Then
            e.Action = ItemChangedAction.RejectChange
        End If
    End Sub

    Protected Overridable Sub _dataWindowControl_RowFocusChanged(sender As Object, e As Sybase.DataWindow.RowFocusChangedEventArgs)
        Try
            Dim eventID As String = _reportViewer.FullName & EVENT_ROWFOCUSCHANGED_BEFORE
            If Config.GetCrmEventManager.IsRegisteredEvent(eventID) Then
                EventMessage.ClearData()
                ' Row and item focus events pass no extra data and no feedback callback, so they
                ' only notify and can't alter the focus change.
                Config.GetCrmEventManager.ProcessEvent(eventID, GetControl, Nothing, e)
            ElseIf Config.GetCrmEventManager.Initialised Then
                RemoveHandler _dataWindowControl.RowFocusChanged, AddressOf _dataWindowControl_RowFocusChanged
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Protected Overridable Sub _dataWindowControl_ItemFocusChanged(sender As Object, e As Sybase.DataWindow.ItemFocusChangedEventArgs)
        Try
            Dim eventID As String = _reportViewer.FullName & EVENT_ITEMFOCUSCHANGED_BEFORE
            If Config.GetCrmEventManager.IsRegisteredEvent(eventID) Then
                EventMessage.ClearData()
                Config.GetCrmEventManager.ProcessEvent(eventID, GetControl, Nothing, e)
            ElseIf Config.GetCrmEventManager.Initialised Then
                RemoveHandler _dataWindowControl.ItemFocusChanged, AddressOf _dataWindowControl_ItemFocusChanged
            End If
        Catch ex As Exception
            ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub
End Class
End Namespace
