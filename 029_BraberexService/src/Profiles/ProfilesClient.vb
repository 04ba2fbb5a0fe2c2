' Client proxy for the remote profile service. Every operation hands its arguments unchanged to
' the ClientBase channel for the IProfiles contract and returns whatever that call returns, adding
' no logic, caching or error handling of its own. The constructors only decide where the channel's
' endpoint and binding come from: the application's configuration, found through the contract's
' configuration name, or objects passed in. WCF faults and communication errors therefore reach
' callers as exceptions thrown by these methods. Open, close and abort are handled through the
' ClientBase members the class inherits.
Option Strict Off
Option Explicit On


Namespace Profiles
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.Diagnostics.DebuggerStepThroughAttribute()>  _
Public Class ProfilesClient
    Inherits System.ServiceModel.ClientBase(Of BraberexService.Profiles.IProfiles)
    Implements BraberexService.Profiles.IProfiles
    
    ''' <summary>
    ''' Takes the binding and address from the client endpoint configured for the contract named
    ''' Profiles.IProfiles. Construction fails when no such endpoint, or more than one, is
    ''' configured.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Selects one configured endpoint by its name, which is how to choose when several endpoints
    ''' share the contract.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Keeps the named endpoint's binding but replaces its configured address with this URI string.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Same as the previous constructor, but the address is an EndpointAddress object rather than a
    ''' string.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Needs no configuration file, because both the binding and the address are supplied in code.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
    
    Public Function GetProfileStunnelData(ByVal accessToken As String) As BraberexService.Profiles.ProfileStunnelData Implements BraberexService.Profiles.IProfiles.GetProfileStunnelData
        ' Channel is built from the endpoint chosen at construction. If the client has not been
        ' opened explicitly, the first call through it opens it.
        Return MyBase.Channel.GetProfileStunnelData(accessToken)
    End Function
    
    Public Function GetProfileConfig(ByVal contno As Integer, ByVal supportElevate As System.Nullable(Of Integer), ByVal supportFeatures As Boolean) As BraberexService.Profiles.ProfileConfiguration Implements BraberexService.Profiles.IProfiles.GetProfileConfig
        ' supportElevate may be Nothing, and the nullable value is sent as such rather than being
        ' replaced by zero.
        Return MyBase.Channel.GetProfileConfig(contno, supportElevate, supportFeatures)
    End Function
    
    Public Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As BraberexService.Profiles.ProfileConfiguration Implements BraberexService.Profiles.IProfiles.GetProfileConfiguration
        Return MyBase.Channel.GetProfileConfiguration(cwskey, contno, machinename, supportElevate)
    End Function
    
    Public Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String Implements BraberexService.Profiles.IProfiles.GetConnectionString
        ' On this contract the profile is a String, so a caller holding an integer profile id has
        ' to convert it before the call.
        Return MyBase.Channel.GetConnectionString(profile, publisher, primary, hostednetwork, connectiontype)
    End Function
    
    Public Function GetServiceUserInfo(ByVal username As String) As BraberexService.Profiles.ServiceUserConfiguration Implements BraberexService.Profiles.IProfiles.GetServiceUserInfo
        Return MyBase.Channel.GetServiceUserInfo(username)
    End Function
    
    Public Function GetConnectionStringDbmgr() As String Implements BraberexService.Profiles.IProfiles.GetConnectionStringDbmgr
        Return MyBase.Channel.GetConnectionStringDbmgr
    End Function
    
    Public Function GetConnectionStringAsaCms() As String Implements BraberexService.Profiles.IProfiles.GetConnectionStringAsaCms
        Return MyBase.Channel.GetConnectionStringAsaCms
    End Function
    
    Public Function GetConnectionStringInsight() As String Implements BraberexService.Profiles.IProfiles.GetConnectionStringInsight
        Return MyBase.Channel.GetConnectionStringInsight
    End Function
    
    Public Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String) Implements BraberexService.Profiles.IProfiles.GetInsiderFeatures
        Return MyBase.Channel.GetInsiderFeatures
    End Function
    
    Public Function GetAppUpgradeInfo(ByVal profiles() As Integer, ByVal softwareVersion As Integer) As System.Collections.Generic.Dictionary(Of Integer, BraberexService.Profiles.AppUpgradeInfo) Implements BraberexService.Profiles.IProfiles.GetAppUpgradeInfo
        ' The profiles array is sent whole. The reply's dictionary is rebuilt on this side from
        ' the serialized key/value entries.
        Return MyBase.Channel.GetAppUpgradeInfo(profiles, softwareVersion)
    End Function
    
    Public Function GetExtensionUrl(ByVal profiles() As Integer, ByVal extensionId As String, ByVal packageVersion As String) As String Implements BraberexService.Profiles.IProfiles.GetExtensionUrl
        Return MyBase.Channel.GetExtensionUrl(profiles, extensionId, packageVersion)
    End Function
    
    Public Function GetAccountsImportLogin(ByVal reserved As Integer, ByVal accessToken As String, ByVal publisher As String) As System.Collections.Generic.Dictionary(Of String, String) Implements BraberexService.Profiles.IProfiles.GetAccountsImportLogin
        Return MyBase.Channel.GetAccountsImportLogin(reserved, accessToken, publisher)
    End Function
    
    Public Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String) Implements BraberexService.Profiles.IProfiles.SendEmail
        ' Although this is a Sub, it waits for the service's reply because its contract declares a
        ' ReplyAction. A failure on the service side therefore surfaces here as an exception
        ' instead of being lost.
        MyBase.Channel.SendEmail(authkey, subject, message, toAddress, from, fromAddress)
    End Sub
    
    Public Sub StoreSecureData(ByVal backupKey As String) Implements BraberexService.Profiles.IProfiles.StoreSecureData
        MyBase.Channel.StoreSecureData(backupKey)
    End Sub
    
    Public Function ListProfiles(ByVal securityKey As String, ByVal searchTerm As String) As System.Collections.Generic.Dictionary(Of Integer, String) Implements BraberexService.Profiles.IProfiles.ListProfiles
        Return MyBase.Channel.ListProfiles(securityKey, searchTerm)
    End Function
    
    Public Function GetDocumentLink(ByVal accessToken As String, ByVal documentId As String) As String Implements BraberexService.Profiles.IProfiles.GetDocumentLink
        Return MyBase.Channel.GetDocumentLink(accessToken, documentId)
    End Function
    
    Public Sub SendMessages(ByVal accessToken As String) Implements BraberexService.Profiles.IProfiles.SendMessages
        MyBase.Channel.SendMessages(accessToken)
    End Sub
End Class
End Namespace
