' An action that calls ShowApplication on a new WindowAction and ignores the check state.
' ExecuteCommand is Shared, so callers can do the same without building an action.
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization

Namespace Notifications
    <ComClass("e447ea54-8824-4228-8e94-648f5a4003cc", "5939513b-7458-4ded-a12c-e81f52c98bdd", "f90cfb55-61c3-4238-8e85-8331f464e3a6")>
    <ComVisible(True)>
    <DataContract>
    Public Class ShowCrmNotifyAction
        Inherits NotifyAction

        Public Shared Sub ExecuteCommand()
            Dim winAct As New WindowAction()
            winAct.ShowApplication()
        End Sub

        Public Overrides Sub Execute(isChecked As Boolean)
            ExecuteCommand()
        End Sub

    End Class
End Namespace
