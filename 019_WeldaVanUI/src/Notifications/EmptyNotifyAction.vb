' A NotifyAction whose Execute does nothing, for notifications that need a command object but no
' response.
Imports System.Runtime.InteropServices

Namespace Notifications
    <ComClass("dfc8d9a0-8fed-4974-87aa-cfc174cccb58", "5f18f886-12c3-461f-91f5-e0873038de70", "bd3270e5-feed-47e8-9895-93a1613938a7")>
    <ComVisible(True)>
    Public Class EmptyNotifyAction
        Inherits NotifyAction

        Public Overrides Sub Execute(isChecked As Boolean)

        End Sub

    End Class
End Namespace
