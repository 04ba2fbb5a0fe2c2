' Base for actions attached to notifications and tray menu items. The KnownType list lets the data
' contract serializer carry any of the four subclasses where a NotifyAction is declared.
Imports System.Runtime.Serialization

Namespace Notifications
    <DataContract>
    <KnownType(GetType(RunAppNotifyAction))>
    <KnownType(GetType(ShowCrmNotifyAction))>
    <KnownType(GetType(WindowActionNotifyAction))>
    <KnownType(GetType(EmptyNotifyAction))>
    Public MustInherit Class NotifyAction

        Public MustOverride Sub Execute(isChecked As Boolean)

        <DataMember>
        Public Property Trigger As NotifyActionTrigger = NotifyActionTrigger.Click
    End Class
End Namespace
