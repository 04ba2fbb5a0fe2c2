Imports WeldaVan.UI.Notifications

''' <summary>
''' The notifications client talks to the notification service on net.pipe://WeldaVan/Notification,
''' a program that is not part of the suite: with no service to answer, a notification fails
''' quietly (logged), as the client intends.
''' </summary>
Public Class NotificationsTests
    <Fact>
    Public Sub ShowNotification_WithNoServiceRunning_FailsQuietly()
        TestApp.Create()
        Dim client As New Client()
        Dim timer = Stopwatch.StartNew()

        client.ShowNotification("Call", "Incoming call from 01234", "system:Icons\General\Phone\Phone.png")
        client.KeepAlive()

        Assert.True(timer.Elapsed < TimeSpan.FromSeconds(30))
    End Sub
End Class
