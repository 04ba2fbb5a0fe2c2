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
            Catch ex As ServiceModel.AddressAlreadyInUseException
                ' Another copy already serves the CRM's programs.
                Return
            End Try
            Application.Run(service)
        End Using
    End Sub

End Module
