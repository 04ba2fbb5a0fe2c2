' Declares the client-side contract for a remote profiles service reached over WCF, plus a
' DayOfWeek enum shaped to travel on the wire. Each IProfiles operation pins an explicit SOAP
' action and reply action, so requests are matched on the service by those strings rather than by
' .NET method names. Endpoint configuration locates this contract through its configuration name.
' Operations return profile settings, connection strings, feature maps and upgrade data, or send
' notification-style requests. Every operation is request-reply, and none is marked one-way.
Option Strict On
Option Explicit On


Namespace ProfilesSR
    
    ''' <summary>
    ''' The data contract name and namespace equal those the serializer uses for System.DayOfWeek,
    ''' so a service exposing the framework enum exchanges values with this type. Numbering runs
    ''' from Sunday 0 through Saturday 6, matching it, so a cast between the two keeps the day.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="DayOfWeek", [Namespace]:="http://schemas.datacontract.org/2004/07/System")>  _
    Public Enum DayOfWeek
        
        ''' <summary>
        ''' Only members carrying EnumMember are serializable, and each is written by name: Monday
        ''' travels as the text Monday, not 1. A value outside these seven cannot be sent.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Sunday = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Monday = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Tuesday = 2
        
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
    ''' ConfigurationName must equal the contract attribute of a client endpoint in configuration.
    ''' Renaming this string without updating that configuration leaves the endpoint unresolved.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ProfilesSR.IProfiles")>  _
    Public Interface IProfiles
        
        ''' <summary>
        ''' The action string routes the request on the service side and must match it exactly.
        ''' Renaming the Visual Basic method alone changes nothing on the wire, while editing the
        ''' action breaks dispatch.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileStunnelData", ReplyAction:="http://tempuri.org/IProfiles/GetProfileStunnelDataResponse")>  _
        Function GetProfileStunnelData(ByVal accessToken As String) As Integration.ProfilesSR.ProfileStunnelData
        
        ''' <summary>
        ''' A Nothing supportElevate is serialized as a nil element, which is distinct from zero.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileConfig", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigResponse")>  _
        Function GetProfileConfig(ByVal contno As Integer, ByVal supportElevate As System.Nullable(Of Integer), ByVal supportFeatures As Boolean) As Integration.ProfilesSR.ProfileConfiguration
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileConfiguration", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigurationResponse")>  _
        Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As Integration.ProfilesSR.ProfileConfiguration
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionString", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringResponse")>  _
        Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetServiceUserInfo", ReplyAction:="http://tempuri.org/IProfiles/GetServiceUserInfoResponse")>  _
        Function GetServiceUserInfo(ByVal username As String) As Integration.ProfilesSR.ServiceUserConfiguration
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringDbmgr", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringDbmgrResponse")>  _
        Function GetConnectionStringDbmgr() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringAsaCms", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringAsaCmsResponse")>  _
        Function GetConnectionStringAsaCms() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringInsight", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringInsightResponse")>  _
        Function GetConnectionStringInsight() As String
        
        ''' <summary>
        ''' Dictionary results travel as arrays of key/value entries and are rebuilt as dictionaries
        ''' on receipt.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfiles/GetInsiderFeaturesResponse")>  _
        Function GetInsiderFeatures() As Global.System.Collections.Generic.Dictionary(Of String, String)
        
        ''' <summary>
        ''' The reply maps integer keys to upgrade records. A key absent from the reply is simply
        ''' missing, and indexing it throws KeyNotFoundException, so probe with TryGetValue.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetAppUpgradeInfo", ReplyAction:="http://tempuri.org/IProfiles/GetAppUpgradeInfoResponse")>  _
        Function GetAppUpgradeInfo(ByVal profiles() As Integer, ByVal softwareVersion As Integer) As Global.System.Collections.Generic.Dictionary(Of Integer, Integration.ProfilesSR.AppUpgradeInfo)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetExtensionUrl", ReplyAction:="http://tempuri.org/IProfiles/GetExtensionUrlResponse")>  _
        Function GetExtensionUrl(ByVal profiles() As Integer, ByVal extensionId As String, ByVal packageVersion As String) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetAccountsImportLogin", ReplyAction:="http://tempuri.org/IProfiles/GetAccountsImportLoginResponse")>  _
        Function GetAccountsImportLogin(ByVal reserved As Integer, ByVal accessToken As String, ByVal publisher As String) As Global.System.Collections.Generic.Dictionary(Of String, String)
        
        ''' <summary>
        ''' Though this operation is a Sub, it is not one-way, so the caller waits for the empty
        ''' reply and service faults surface as exceptions.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/SendEmail", ReplyAction:="http://tempuri.org/IProfiles/SendEmailResponse")>  _
        Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/StoreSecureData", ReplyAction:="http://tempuri.org/IProfiles/StoreSecureDataResponse")>  _
        Sub StoreSecureData(ByVal backupKey As String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/ListProfiles", ReplyAction:="http://tempuri.org/IProfiles/ListProfilesResponse")>  _
        Function ListProfiles(ByVal securityKey As String, ByVal searchTerm As String) As Global.System.Collections.Generic.Dictionary(Of Integer, String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetDocumentLink", ReplyAction:="http://tempuri.org/IProfiles/GetDocumentLinkResponse")>  _
        Function GetDocumentLink(ByVal accessToken As String, ByVal documentId As String) As String
        
        ''' <summary>
        ''' This has the same request-reply behaviour as the other Subs: the call blocks until the
        ''' service answers.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/SendMessages", ReplyAction:="http://tempuri.org/IProfiles/SendMessagesResponse")>  _
        Sub SendMessages(ByVal accessToken As String)
    End Interface
End Namespace
