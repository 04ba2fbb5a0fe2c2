' An action that replays a named window action against a window handle, with key/value parameters,
' either running it directly or posting it depending on Type. Type, Handle, Action and Data are
' data members, so the action crosses the service boundary intact. The Set and Add methods let COM
' callers build it without constructor arguments or direct collection access.
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

Namespace Notifications
    <ComClass("1f7673fa-ad2e-451f-8594-2feaaaab8659", "80dcc4db-7ea5-498e-bcd1-eb34f678746a", "6ed46f6d-238b-4ce3-9928-133b3e972713")>
    <ComVisible(True)>
    <DataContract>
    Public Class WindowActionNotifyAction
        Inherits NotifyAction

        Public Enum ActionType
            PostAction
            DoAction
            ' 017's name: the action runs when the notification is clicked.
            WA_ONCLICK = DoAction
        End Enum

        <DataMember>
        Public Property Type As ActionType = ActionType.DoAction

        <DataMember>
        Public Property Handle As IntPtr = IntPtr.Zero

        <DataMember>
        Public Property Action As String

        <DataMember>
        Public Property Data As New Dictionary(Of String, String)

        Public Overrides Sub Execute(isChecked As Boolean)
            Dim winAct As New WindowAction()
            winAct.SetAction(Action)
            winAct.SetWindowHandle(Handle.ToInt32())
            ' Parameters are set before the action is dispatched, in the dictionary's enumeration
            ' order.
            For Each kvp In Data
                winAct.SetParameter(kvp.Key, kvp.Value)
            Next

            ' The default DoAction, which WA_ONCLICK equals, runs the action directly; PostAction
            ' posts it; any other value dispatches nothing.
            Select Case Type
                Case ActionType.DoAction
                    winAct.doAction()

                Case ActionType.PostAction
                    winAct.PostAction()
            End Select

        End Sub

        Public Sub SetType(type As ActionType)
            Me.Type = type
        End Sub

        Public Sub SetHandle(handle As IntPtr)
            Me.Handle = handle
        End Sub

        Public Sub SetAction(action As String)
            Me.Action = action
        End Sub

        Public Sub AddData(key As String, value As String)
            ' Dictionary.Add throws ArgumentException on a repeated key, so each key can be added
            ' only once.
            Data.Add(key, value)
        End Sub

    End Class
End Namespace
