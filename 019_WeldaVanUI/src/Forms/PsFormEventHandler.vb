' Forwards a BaseForm's opened and closed, before and after events to the CRM event manager under
' names built from the form's FullName. For example, a form named Main.Orders that is about to
' close raises Main.Orders.closed.before. When the name is registered, the shared EventMessage is
' cleared and the event is processed. For the two cancelable events a feedback callback is passed,
' which cancels when the script sets "<FullName>.cancel" to "1". A handler whose event is not
' registered detaches itself once the manager is initialised, so later raises skip the lookup.
Imports WeldaVan.XmlApi
Imports WeldaVan.UI.Forms

Namespace Forms
    Public Class PsFormEventHandler
        Inherits PsControlEventHandler

        Private Const EVENT_OPENED_BEFORE As String = ".opened.before"
		Private Const EVENT_OPENED_AFTER As String = ".opened.after"
		Private Const EVENT_CLOSED_BEFORE As String = ".closed.before"
		Private Const EVENT_CLOSED_AFTER As String = ".closed.after"

        Private WithEvents _form As BaseForm

		''' <summary>
		''' Subscribes as soon as it is built, so the form's events are forwarded from construction
		''' on.
		''' </summary>
		Friend Sub New(form As BaseForm)
			MyBase.New(form)
			Me._form = form
			InitialiseEventHandlers()
		End Sub

		''' <summary>
		''' Each call adds one more subscription to each of the four events. Two calls would make
		''' every handler run twice per raise.
		''' </summary>
		Protected Sub InitialiseEventHandlers()
			AddHandler Me._form.OpenedBefore, AddressOf _form_OpenedBefore
			AddHandler Me._form.OpenedAfter, AddressOf _form_OpenedAfter

			AddHandler Me._form.ClosedBefore, AddressOf _form_ClosedBefore
			AddHandler Me._form.ClosedAfter, AddressOf _form_ClosedAfter
		End Sub

#Region "Form specific"
		Private Sub _form_ClosedAfter(sender As Object, e As System.EventArgs)
			Try
				' Suffix constants begin with a dot, so a FullName of Main.Orders gives
				' Main.Orders.closed.after.
				Dim ls_event As String = Me._form.FullName & EVENT_CLOSED_AFTER

				If (Config.GetCrmEventManager.IsRegisteredEvent(ls_event)) Then
					' Data left in EventMessage by an earlier event is removed, so it cannot be
					' read back as this event's data.
					Me.EventMessage.ClearData()
					Config.GetCrmEventManager.ProcessEvent(ls_event, Me.GetControl(), Nothing, e)
				Else
					' If the manager is not initialised yet, the handler stays attached, so
					' registration is checked again on the next raise.
					If (Config.GetCrmEventManager.Initialised) Then
						RemoveHandler Me._form.ClosedAfter, AddressOf _form_ClosedAfter
					End If
				End If
			Catch ex As Exception
				' Errors from the event manager or the script are handled here, so they do not
				' reach the code that raised the form event.
				ErrorHandler.ExceptionManager.HandleError(ex)
			End Try
		End Sub

		Private Sub _form_ClosedBefore(sender As Object, e As System.ComponentModel.CancelEventArgs)
			Try
				Dim ls_event As String = Me._form.FullName & EVENT_CLOSED_BEFORE

				If (Config.GetCrmEventManager.IsRegisteredEvent(ls_event)) Then
					Me.EventMessage.ClearData()
					' Passes the feedback callback and the CancelEventArgs, so the script's result
					' can stop the close.
					Config.GetCrmEventManager.ProcessEvent(ls_event, Me.GetControl(), AddressOf Me.ProcessEventFeedback_ClosedBefore, e)
				Else
					If (Config.GetCrmEventManager.Initialised) Then
						RemoveHandler Me._form.ClosedBefore, AddressOf _form_ClosedBefore
					End If
				End If
			Catch ex As Exception
				ErrorHandler.ExceptionManager.HandleError(ex)
			End Try
		End Sub

		''' <summary>
		''' React to any instructions from the server side script
		''' </summary>
		''' <param name="e">Event args</param>
		Protected Overridable Sub ProcessEventFeedback_ClosedBefore(ByVal e As System.ComponentModel.CancelEventArgs)
			' cancel?
			Dim ls_cancel = Me.EventMessage.GetDataValueString(Me._form.FullName & ".cancel")
			' Only the exact string "1" cancels. Any other value, including an empty or missing
			' one, leaves e.Cancel as it was and does not reset it to False.
			If (ls_cancel = "1") Then
				e.Cancel = True
			End If
        End Sub

        Private Sub _form_OpenedAfter(sender As Object, e As System.EventArgs)
            Try
                Dim ls_event As String = Me._form.FullName & EVENT_OPENED_AFTER

                If (Config.GetCrmEventManager.IsRegisteredEvent(ls_event)) Then
                    Me.EventMessage.ClearData()
                    Config.GetCrmEventManager.ProcessEvent(ls_event, Me.GetControl(), Nothing, e)
                Else
                    If (Config.GetCrmEventManager.Initialised) Then
                        RemoveHandler Me._form.OpenedAfter, AddressOf _form_OpenedAfter
                    End If
                End If
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub _form_OpenedBefore(sender As Object, e As System.ComponentModel.CancelEventArgs)
            Try
                Dim ls_event As String = Me._form.FullName & EVENT_OPENED_BEFORE

                If (Config.GetCrmEventManager.IsRegisteredEvent(ls_event)) Then
                    Me.EventMessage.ClearData()
                    ' Same as the closing path: the callback and e let the script cancel the
                    ' opening.
                    Config.GetCrmEventManager.ProcessEvent(ls_event, Me.GetControl(), AddressOf Me.ProcessEventFeedback_OpenedBefore, e)
                Else
                    If (Config.GetCrmEventManager.Initialised) Then
                        RemoveHandler Me._form.OpenedBefore, AddressOf _form_OpenedBefore
                    End If
                End If
            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub

        ''' <summary>
		''' React to any instructions from the server side script
		''' </summary>
		''' <param name="e">Event args</param>
        Protected Overridable Sub ProcessEventFeedback_OpenedBefore(ByVal e As System.ComponentModel.CancelEventArgs)
            ' cancel?
            Dim ls_cancel = Me.EventMessage.GetDataValueString(Me._form.FullName & ".cancel")
            ' Only the exact string "1" cancels. Any other value leaves e.Cancel as it was.
            If (ls_cancel = "1") Then
                e.Cancel = True
            End If
		End Sub
#End Region

	End Class
End Namespace
