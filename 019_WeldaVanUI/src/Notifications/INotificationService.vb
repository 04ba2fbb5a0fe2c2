Imports System.ServiceModel

Namespace Notifications
    ''' <summary>
    ''' The contract of the notification service (006's Database.Utility.NotificationAddress): toasts and
    ''' the system tray menu shared by the CRM's programs.
    ''' </summary>
    <ServiceContract>
    Public Interface INotificationService
        <OperationContract> Sub Register()
        <OperationContract> Sub Unregister()
        <OperationContract> Sub ShowNotification(title As String, text As String, imagePath As String, iconPath As String, duration As Integer, command As NotifyAction)
        <OperationContract> Function AddMenuItem(text As String, parent As String, checkState As MenuItemCheckState, command As NotifyAction) As String
        <OperationContract> Function RemoveMenuItem(id As String) As Boolean
        <OperationContract> Sub KeepAlive()
    End Interface

    Public Enum MenuItemCheckState
        None = 0
        Unchecked = 1
        Checked = 2
    End Enum

    Public Enum NotifyActionTrigger
        Click = 0
        Check = 1
    End Enum
End Namespace
