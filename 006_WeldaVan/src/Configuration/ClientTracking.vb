' Reports a named user activity to the hosted tracking service on a background task, identifying
' the user from the shared App's STS login response. Optional metadata travels as a JSON string.
' Any exception is passed to telemetry, and a failure there is swallowed too, so nothing ever
' reaches the caller.
Imports System
Imports System.Threading.Tasks
Imports Newtonsoft.Json

Namespace Configuration
Public Class ClientTracking

    Public Shared Sub TrackActivity(eventName As String, Optional metadata As Dictionary(Of String, String) = Nothing, Optional newSession As Boolean = False)
        ' The task is not awaited, so TrackActivity returns at once and the caller cannot tell
        ' whether tracking succeeded.
        Task.Run(Sub()
                     Try
                         '  Create a reference to the client that we plan on using
                         Dim tService As BraberexTrackingService.ITrackingController =
                                 Utilities.CreateHostedTrackingService()

                         Dim stsClientInfo As STS.ClientInfo = App.SharedInstance.Credentials.StsLoginResponse
                         Dim mdc As String = Nothing
                         If metadata IsNot Nothing Then mdc = JsonConvert.SerializeObject(metadata)

                         Dim profile As String = Nothing
                         Dim compno As String = Nothing

                         ' Company number and profile are sent only for licences without
                         ' SupportElevator; otherwise both go as Nothing.
                         If Not stsClientInfo.Licences.SupportElevator Then
                             profile = App.SharedInstance.GetProfile()
                             compno = stsClientInfo.Compno
                         End If

                         tService.TrackActivityByCompany(eventName, stsClientInfo.Contno, compno, profile, stsClientInfo.Name, stsClientInfo.Email, newSession, mdc)
                         DirectCast(tService, ServiceModel.ICommunicationObject).Close()

                     Catch ex As Exception
                         Try
                             Diagnostics.Telemetry.Value.TrackException(ex)
                         Catch

                         End Try
                     End Try
                 End Sub)

    End Sub

End Class
End Namespace
