''' <summary>
''' WeldaVan.UI.Notifications.exe, which 019's Notifications.Client starts when no notification service answers:
''' hosts the service on 006's Database.Utility.NotificationAddress and runs until its clients are gone.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Using service As New NotificationService()
            Try
                service.Open()
            Catch ex As Exception When TypeOf ex Is ServiceModel.AddressAlreadyInUseException OrElse TypeOf ex Is Net.Sockets.SocketException
                ' Another copy already serves the CRM's programs (Mono reports the taken port as a SocketException).
                Return
            End Try
            Application.Run(service)
        End Using
    End Sub

End Module
