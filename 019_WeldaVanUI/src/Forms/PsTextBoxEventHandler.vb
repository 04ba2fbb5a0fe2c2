' Routes this library's TextBox the same way as the masked text box handler: TextChanged becomes
' "<FullName>.modified.before" and GotFocus becomes "<FullName>.getfocus". Each is sent to the CRM
' event manager with cleared message data when registered. The base constructor hooks the click
' events first, then this one stores the text box and attaches the two extra handlers.
Namespace Forms
    Public Class PsTextBoxEventHandler
        Inherits PsControlEventHandler

        Private Const EVENT_MODIFIED_BEFORE As String = ".modified.before"
        Private Const EVENT_GETFOCUS As String = ".getfocus"

        Private WithEvents _textBox As TextBox

        Friend Sub New(ByVal form As TextBox)
            MyBase.New(form)
            _textBox = form
            ' _textBox is assigned first because these hooks are attached to it.
            InitialiseEventHandlers()
        End Sub

        Protected Sub InitialiseEventHandlers()
            ' hook into the text changed event
            AddHandler _textBox.TextChanged, AddressOf _form_TextChanged
            AddHandler _textBox.GotFocus, AddressOf _form_GotFocus
        End Sub


        Private Sub _form_TextChanged(ByVal sender As Object, _
                ByVal e As System.EventArgs)
            Try

                Dim eventName As String = String.Concat(_textBox.FullName, EVENT_MODIFIED_BEFORE)

                If Config.GetCrmEventManager.IsRegisteredEvent(eventName) Then
                    ' The shared message is cleared so data from an earlier event, such as a
                    ' click's cancel flag, does not carry over.
                    EventMessage.ClearData()
                    ' execute the events
                    Config.GetCrmEventManager.ProcessEvent(eventName, GetControl(), Nothing, e)
                Else
                    If Config.GetCrmEventManager.Initialised Then
                        RemoveHandler _textBox.TextChanged, AddressOf _form_TextChanged
                    End If
                End If

            Catch ex As Exception
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub

        Private Sub _form_GotFocus(ByVal sender As Object, _
                ByVal e As System.EventArgs)
            Try

                Dim eventName As String = String.Concat(_textBox.FullName, EVENT_GETFOCUS)

                If Config.GetCrmEventManager.IsRegisteredEvent(eventName) Then
                    EventMessage.ClearData()
                    ' execute the events
                    Config.GetCrmEventManager.ProcessEvent(eventName, GetControl(), Nothing, e)
                Else
                    ' An unregistered focus event is dropped for good only once the manager is
                    ' initialised; before that, the lookup repeats on each focus.
                    If Config.GetCrmEventManager.Initialised Then
                        RemoveHandler _textBox.GotFocus, AddressOf _form_GotFocus
                    End If
                End If

            Catch ex As Exception
                ' Exceptions stop here, so a failing event does not escape the GotFocus raise.
                ErrorHandler.ExceptionManager.HandleError(ex)
            End Try
        End Sub


    End Class
End Namespace
