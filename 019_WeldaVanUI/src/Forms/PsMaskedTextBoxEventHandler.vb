' Adds masked-text-box events to the click routing of PsControlEventHandler: TextChanged becomes
' "<FullName>.modified.before" and GotFocus becomes "<FullName>.getfocus". Each handler clears the
' shared message and processes the event when it is registered. Otherwise the handler detaches
' itself once the manager is initialised. No feedback routine is passed, so nothing is read back
' into the control.
Namespace Forms
    Public Class PsMaskedTextBoxEventHandler
        Inherits PsControlEventHandler

        Private Const EVENT_MODIFIED_BEFORE As String = ".modified.before"
        Private Const EVENT_GETFOCUS As String = ".getfocus"

        Private WithEvents _maskedTextBox As MaskedTextBox

        Friend Sub New(ByVal maskedTextBox As MaskedTextBox)
            ' The base constructor hooks the click events; the field must then be set before this
            ' class's InitialiseEventHandlers attaches to it.
            MyBase.New(maskedTextBox)
            _maskedTextBox = maskedTextBox
            InitialiseEventHandlers()
        End Sub

        ''' <summary>
        ''' This is separate from the base's private InitialiseEventHandlers; each constructor calls
        ''' its own, so both sets of hooks are attached.
        ''' </summary>
        Protected Sub InitialiseEventHandlers()
            ' hook into the text changed event
            AddHandler _maskedTextBox.TextChanged, AddressOf _form_TextChanged
            AddHandler _maskedTextBox.GotFocus, AddressOf _form_GotFocus
        End Sub


        Private Sub _form_TextChanged(ByVal sender As Object, _
                ByVal e As System.EventArgs)
            Try

                Dim eventName As String = String.Concat(_maskedTextBox.FullName, EVENT_MODIFIED_BEFORE)

                If Config.GetCrmEventManager.IsRegisteredEvent(eventName) Then
                    EventMessage.ClearData()
                    ' execute the events
                    Config.GetCrmEventManager.ProcessEvent(eventName, GetControl(), Nothing, e)
                Else
                    ' Detaching waits for initialisation, so text changes made before the manager
                    ' is ready are checked again later.
                    If Config.GetCrmEventManager.Initialised Then
                        RemoveHandler _maskedTextBox.TextChanged, AddressOf _form_TextChanged
                    End If
                End If

            Catch ex As Exception
                ' Errors go to HandleError instead of escaping into the control's TextChanged
                ' raise.
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub _form_GotFocus(ByVal sender As Object, _
                ByVal e As System.EventArgs)
            Try

                Dim eventName As String = String.Concat(_maskedTextBox.FullName, EVENT_GETFOCUS)

                If Config.GetCrmEventManager.IsRegisteredEvent(eventName) Then
                    EventMessage.ClearData()
                    ' execute the events
                    Config.GetCrmEventManager.ProcessEvent(eventName, GetControl(), Nothing, e)
                Else
                    If Config.GetCrmEventManager.Initialised Then
                        RemoveHandler _maskedTextBox.GotFocus, AddressOf _form_GotFocus
                    End If
                End If

            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub


    End Class
End Namespace
