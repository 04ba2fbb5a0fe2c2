' Runs a ribbon button's action inside optional scripted before and after events. Each event fires
' only when one is registered under the detail window name, the button item name and the event
' suffix. Before the action, the event can cancel the click through the shared EventMessage or
' through the CancelEventArgs. The action's True result then triggers a notification to the
' detail's window.
Imports WeldaVan.XmlApi
Imports WeldaVan.UI.CRM.Detail
Imports WeldaVan.UI.ErrorHandler
Imports WeldaVan.UI.Native
Imports System.ComponentModel

Public Class RibbonButton
    ''' <summary>
    ''' One message object is shared by every button and is cleared before each event fills it.
    ''' </summary>
    Private Shared _eventMessage As New EventMessage

    Public Property Action As String
    Public Property PBItemName As String
    Public Property Text As String
    Public Property Configrations As List(Of RibbonButtonConfiguration)

    Public Sub New(action As String, pbItemName As String, text As String)
        Configrations = New List(Of RibbonButtonConfiguration)()
        Me.Action = action
        Me.PBItemName = pbItemName
        Me.Text = text
    End Sub

    Friend Sub Run(detail As BaseDetail, action As Func(Of BaseDetail, Boolean))
        Dim eventNameBase As String = detail.GetV6DetailWindowName() & "." & PBItemName
        Dim eventFullName = eventNameBase & ".clicked.before"
        Dim args As New CancelEventArgs()


        If Config.GetCrmEventManager().IsRegisteredEvent(eventFullName) Then
            _eventMessage.ClearData()
            ' Seeds cancel as "0" so that a handler can set it to "1" to stop the click.
            _eventMessage.SetDataString(eventNameBase & ".cancel", "0")
            _eventMessage.SetDataString(eventNameBase & ".text", Text)

            ' The window is messaged with wParam 2 before each event is processed, and with 1
            ' after a successful action.
            NativeMethods.SendMessage(detail.PBWindowHandle, 1033UI, New IntPtr(2), IntPtr.Zero)
            Call Config.GetCrmEventManager.ProcessEvent(eventFullName, Nothing, Nothing, args)
        End If

        If _eventMessage.GetDataValueString(eventNameBase & ".cancel") = "1" Then
            args.Cancel = True
        End If

        If args.Cancel = True Then
            Return
        End If

        ' A missing action counts as success.
        If action Is Nothing OrElse action.Invoke(detail) = True Then
            NativeMethods.SendMessage(detail.PBWindowHandle, 1033UI, New IntPtr(1), IntPtr.Zero)
        End If

        ' The after event runs only when the click was not cancelled, and it reuses the same
        ' CancelEventArgs.
        eventFullName = eventNameBase & ".clicked.after"
        If Config.GetCrmEventManager().IsRegisteredEvent(eventFullName) Then
            _eventMessage.ClearData()
            _eventMessage.SetDataString(eventNameBase & ".text", Text)
            NativeMethods.SendMessage(detail.PBWindowHandle, 1033UI, New IntPtr(2), IntPtr.Zero)
            Call Config.GetCrmEventManager.ProcessEvent(eventFullName, Nothing, Nothing, args)
        End If
    End Sub

End Class
