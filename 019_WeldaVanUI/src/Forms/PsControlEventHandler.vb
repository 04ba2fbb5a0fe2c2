' Sends a control's ClickedBefore and ClickedAfter events to the CRM event manager under
' "<FullName>.clicked.before" or ".clicked.after". The event is processed only when it is
' registered; otherwise the handler detaches itself once the manager is initialised. One lazily
' created EventMessage carries data both ways, and a "<FullName>.cancel" entry of "1" cancels the
' click. GenerateFullName builds the dotted path that controls use as FullName.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports WeldaVan.XmlApi

Namespace Forms
    Public Class PsControlEventHandler

        Protected Const EVENT_CLICKED_BEFORE As String = ".clicked.before"
        Protected Const EVENT_CLICKED_AFTER As String = ".clicked.after"

        Private _eventMessage As EventMessage
        Private WithEvents _control As IControl


        Friend Sub New(ByVal control As IControl)
            Me._control = control
            InitialiseEventHandlers()
        End Sub

        Private Sub InitialiseEventHandlers()
            AddHandler _control.ClickedBefore, AddressOf _control_ClickedBefore
            AddHandler _control.ClickedAfter, AddressOf _control_ClickedAfter
        End Sub

        Protected Function GetControl() As Control

            Return _control

        End Function

        Protected Overridable Sub _control_ClickedAfter(ByVal sender As Object, ByVal e As EventArgs)
            Try

                Dim eventName As String = String.Concat(_control.FullName, EVENT_CLICKED_AFTER)

                ' While the manager is not yet initialised, an unregistered event leaves the
                ' handler attached so the lookup runs again on the next click. After
                ' initialisation the handler detaches and later clicks skip the lookup.
                If Config.GetCrmEventManager.IsRegisteredEvent(eventName) Then
                    ' Clearing first keeps entries from an earlier event out of this event's data.
                    EventMessage.ClearData()
                    Config.GetCrmEventManager.ProcessEvent(eventName, GetControl(), Nothing, e)
                Else

                    If Config.GetCrmEventManager.Initialised Then
                        RemoveHandler _control.ClickedAfter, AddressOf _control_ClickedAfter
                    End If

                End If

            Catch ex As Exception
                ' Exceptions go to the exception manager instead of propagating back into the
                ' control's OnClick.
                ErrorHandler.ExceptionManager.ProcessException(ex)
            End Try
        End Sub

        Protected Overridable Sub _control_ClickedBefore(ByVal sender As Object, ByVal e As CancelEventArgs)
            Try

                Dim eventName As String = String.Concat(_control.FullName, EVENT_CLICKED_BEFORE)

                If Config.GetCrmEventManager.IsRegisteredEvent(eventName) Then
                    EventMessage.ClearData()
                    ' The cancel flag is seeded as "0", so the click goes ahead unless event
                    ' processing changes it to "1".
                    EventMessage.SetDataString(String.Concat(_control.FullName, ".cancel"), "0")
                    ' The feedback routine and e are passed together so the feedback can set
                    ' e.Cancel, which the control's OnClick checks before running the base click
                    ' and ClickedAfter.
                    Config.GetCrmEventManager.ProcessEvent(eventName, GetControl(), AddressOf ProcessEventFeedback_ClickedBefore, e)
                Else
                    If Config.GetCrmEventManager.Initialised Then
                        RemoveHandler _control.ClickedBefore, AddressOf _control_ClickedBefore
                    End If
                End If

            Catch ex As Exception
                ErrorHandler.ExceptionManager.ProcessException(ex)
            End Try
        End Sub

        Protected Overridable Sub ProcessEventFeedback_ClickedBefore(ByVal e As CancelEventArgs)
            Dim value As String = EventMessage.GetDataValueString(String.Concat(_control.FullName, ".cancel"))
            ' Only the exact string "1" cancels; any other value, including an empty one, leaves
            ' e.Cancel as it was.
            If value = "1" Then
                e.Cancel = True
            End If
        End Sub


        Public ReadOnly Property EventMessage() As EventMessage
            Get
                ' The message is created on first use and then kept, so all events of this handler
                ' share one message object.
                If _eventMessage Is Nothing Then
                    _eventMessage = New EventMessage
                End If
                Return _eventMessage
            End Get
        End Property

        ''' <summary>
        ''' A control that is not an IControl gives "". Otherwise the leaf is its CompatibilityName,
        ''' or its Name when that is empty, placed after the ancestor path. For example, a button
        ''' named "btnOk" inside an IControl form whose CompatibilityName is "Main" gives
        ''' "Main.btnOk".
        ''' </summary>
        Public Function GenerateFullName(ByVal control As Control) As String

            Dim psControl As IControl = TryCast(control, IControl)
            If psControl Is Nothing Then
                Return ""
            Else

                Dim value As String = psControl.CompatibilityName
                If String.IsNullOrEmpty(value) Then
                    value = control.Name
                End If

                Return GenerateFullName(New System.Text.StringBuilder(), control.Parent).ToString & value
            End If

        End Function

        Public Function GenerateFullName(ByVal name As System.Text.StringBuilder, ByVal control As Control) As System.Text.StringBuilder

            ' Recursing before appending puts the outermost ancestor first, and the walk stops at
            ' a Nothing parent.
            If Not control Is Nothing Then

                GenerateFullName(name, control.Parent)

            End If

            Dim psControl As IControl = TryCast(control, IControl)

            ' Only IControl ancestors with a non-empty CompatibilityName add a segment, each
            ' ending in a dot; other containers add nothing.
            If Not psControl Is Nothing AndAlso (Not String.IsNullOrEmpty(psControl.CompatibilityName) OrElse _
                    Not String.IsNullOrEmpty(psControl.CompatibilityName)) Then

                Dim value As String = psControl.CompatibilityName
                If String.IsNullOrEmpty(value) Then
                    value = control.Name
                End If

                name.Append(String.Concat(value, "."))

            End If

            Return name

        End Function


    End Class
End Namespace
