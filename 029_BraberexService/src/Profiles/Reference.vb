' Declares the data contract and service contract that ProfilesClient is built on. It contains an
' enum that serializes like the framework's System.DayOfWeek, and the IProfiles operation contract
' that ProfilesClient implements by forwarding. Every operation is request-reply with explicit
' action names, so it is those wire names, not the VB member names, that must agree with the
' service. ProfileConfiguration, ProfileStunnelData, ServiceUserConfiguration and AppUpgradeInfo
' appear in this file only as parameter and return types.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization

Namespace Profiles
''' <summary>
''' The contract name DayOfWeek in the System data-contract namespace is the name the serializer
''' gives System.DayOfWeek, so either enum can read values the other wrote.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute(Name:="DayOfWeek", [Namespace]:="http://schemas.datacontract.org/2004/07/System")>  _
Public Enum DayOfWeek
    
    ''' <summary>
    ''' EnumMember makes the serializer write the member name, e.g. Sunday rather than 0. An integer
    ''' that matches none of the seven members cannot be serialized.
    ''' </summary>
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Sunday = 0
    
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Monday = 1
    
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Tuesday = 2
    
    ''' <summary>
    ''' The numbers match System.DayOfWeek, so converting between the two enums by value keeps the
    ''' day: 3 is Wednesday in both.
    ''' </summary>
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Wednesday = 3
    
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Thursday = 4
    
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Friday = 5
    
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Saturday = 6
End Enum

''' <summary>
''' The endpoint in the configuration file must name Profiles.IProfiles as its contract, because the
''' configuration-based ProfilesClient constructors find their endpoint through this name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Profiles.IProfiles")>  _
Public Interface IProfiles
    
    ''' <summary>
    ''' Action and ReplyAction are the SOAP action headers the service matches on. Each is built
    ''' from the default namespace, the contract name IProfiles and the operation name. Renaming a
    ''' VB member leaves the wire name unchanged, but editing these strings breaks the match with
    ''' the service.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileStunnelData", ReplyAction:="http://tempuri.org/IProfiles/GetProfileStunnelDataResponse")>  _
    Function GetProfileStunnelData(ByVal accessToken As String) As BraberexService.Profiles.ProfileStunnelData
    
    ''' <summary>
    ''' Nullable supportElevate lets a caller send no value at all, as distinct from zero.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileConfig", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigResponse")>  _
    Function GetProfileConfig(ByVal contno As Integer, ByVal supportElevate As System.Nullable(Of Integer), ByVal supportFeatures As Boolean) As BraberexService.Profiles.ProfileConfiguration
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileConfiguration", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigurationResponse")>  _
    Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As BraberexService.Profiles.ProfileConfiguration
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionString", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringResponse")>  _
    Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetServiceUserInfo", ReplyAction:="http://tempuri.org/IProfiles/GetServiceUserInfoResponse")>  _
    Function GetServiceUserInfo(ByVal username As String) As BraberexService.Profiles.ServiceUserConfiguration
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringDbmgr", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringDbmgrResponse")>  _
    Function GetConnectionStringDbmgr() As String
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringAsaCms", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringAsaCmsResponse")>  _
    Function GetConnectionStringAsaCms() As String
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringInsight", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringInsightResponse")>  _
    Function GetConnectionStringInsight() As String
    
    ''' <summary>
    ''' Dictionaries travel as sequences of key/value entries and are rebuilt into a Dictionary when
    ''' received.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfiles/GetInsiderFeaturesResponse")>  _
    Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String)
    
    ''' <summary>
    ''' The profiles array is serialized in full, and the reply is keyed by Integer.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetAppUpgradeInfo", ReplyAction:="http://tempuri.org/IProfiles/GetAppUpgradeInfoResponse")>  _
    Function GetAppUpgradeInfo(ByVal profiles() As Integer, ByVal softwareVersion As Integer) As System.Collections.Generic.Dictionary(Of Integer, BraberexService.Profiles.AppUpgradeInfo)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetExtensionUrl", ReplyAction:="http://tempuri.org/IProfiles/GetExtensionUrlResponse")>  _
    Function GetExtensionUrl(ByVal profiles() As Integer, ByVal extensionId As String, ByVal packageVersion As String) As String
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetAccountsImportLogin", ReplyAction:="http://tempuri.org/IProfiles/GetAccountsImportLoginResponse")>  _
    Function GetAccountsImportLogin(ByVal reserved As Integer, ByVal accessToken As String, ByVal publisher As String) As System.Collections.Generic.Dictionary(Of String, String)
    
    ''' <summary>
    ''' Sub operations still declare a ReplyAction, so they are two-way: the caller waits for the
    ''' reply, and a service fault comes back as an exception.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/SendEmail", ReplyAction:="http://tempuri.org/IProfiles/SendEmailResponse")>  _
    Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/StoreSecureData", ReplyAction:="http://tempuri.org/IProfiles/StoreSecureDataResponse")>  _
    Sub StoreSecureData(ByVal backupKey As String)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/ListProfiles", ReplyAction:="http://tempuri.org/IProfiles/ListProfilesResponse")>  _
    Function ListProfiles(ByVal securityKey As String, ByVal searchTerm As String) As System.Collections.Generic.Dictionary(Of Integer, String)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetDocumentLink", ReplyAction:="http://tempuri.org/IProfiles/GetDocumentLinkResponse")>  _
    Function GetDocumentLink(ByVal accessToken As String, ByVal documentId As String) As String
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/SendMessages", ReplyAction:="http://tempuri.org/IProfiles/SendMessagesResponse")>  _
    Sub SendMessages(ByVal accessToken As String)
End Interface
End Namespace
