' Declares the WCF service contract this service exposes, with nine operations. The Sub operations
' are not marked one-way, so a caller waits until each one completes.
Imports System.ServiceModel
Imports BraberexService.Profiles

<ServiceContract()> _
Public Interface IProfileHandler

    <OperationContract()> _
    Function GetConnectionString(ByVal profileId As Integer, publisher As String, ByVal username As String, ByVal password As String, connectionType As String) As String

    <OperationContract()> _
    Function GetContactProfiles(ByVal contno As Integer, ByVal cwskey As String, Optional profileid As Integer? = Nothing) As ProfileConfiguration

    <OperationContract()> _
    Sub ReloadProfilesFromWeb()

    <OperationContract()> _
    Sub UpdateStunnelConfig()

    <OperationContract()> _
    Function Ping(profile As Integer, database As Database, force As Boolean) As PingResult

    <OperationContract()> _
    Sub ClearPingCache()

    <OperationContract()> _
    Sub InstallPlugins()

    <OperationContract()> _
    Function GetInsiderFeatures() As Dictionary(Of String, String)

    <OperationContract()> _
    Sub SetSupportElevator(profileId As Integer)

End Interface
