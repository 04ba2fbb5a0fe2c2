' Declares the client-side WCF contract for a remote profile service, plus a copy of DayOfWeek
' that serializes under the same contract name as the framework type. Callers invoke the interface
' methods through a channel or client class. Each call is serialized into a SOAP request whose
' Action picks the remote operation, and the reply is deserialized into the declared return type.
' All operations are request-reply, so every call blocks until the service answers or the channel
' fails. Strict and explicit options keep argument and return conversions visible at compile time.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace ProfilesSR
    
    ''' <summary>
    ''' Mirrors System.DayOfWeek under its data contract name and namespace. Names and numbers must
    ''' match for values to serialize between client and service.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="DayOfWeek", [Namespace]:="http://schemas.datacontract.org/2004/07/System")>  _
    Public Enum DayOfWeek
        
        ''' <summary>
        ''' EnumMemberAttribute without a Value sends the member's name, so Friday travels as
        ''' "Friday", not 5. Renaming a member breaks the exchange even if its number stays the
        ''' same.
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
        
        ''' <summary>
        ''' A value outside Sunday to Saturday has no member name and cannot be serialized.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Saturday = 6
    End Enum
    
    ''' <summary>
    ''' ConfigurationName must match the contract in the client endpoint config. ProfilesClient is
    ''' created with "BasicHttpBinding_IProfiles", which must name an endpoint for this contract.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ProfilesSR.IProfiles")>  _
    Public Interface IProfiles
        
        ''' <summary>
        ''' Each Action and ReplyAction must match the service's operation exactly. Renaming a
        ''' method here without changing its Action still calls the same remote operation, while
        ''' changing an Action breaks the call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileConfig", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigResponse")>  _
        Function GetProfileConfig(ByVal contno As Integer, ByVal supportElevate As System.Nullable(Of  Integer), ByVal supportFeatures As Boolean) As ProfileConfiguration
        
        ''' <summary>
        ''' supportElevate may be Nothing, which is sent as a nil element rather than as zero. The
        ''' service can therefore tell "not given" apart from 0.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileConfiguration", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigurationResponse")>  _
        Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of  Integer)) As ProfileConfiguration
        
        ''' <summary>
        ''' Parameter names become the element names in the request message. Renaming primary to
        ''' isPrimary changes the wire format even though the Action and argument order are
        ''' unchanged.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionString", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringResponse")>  _
        Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String
        
        ''' <summary>
        ''' The reply is deserialized into ServiceUserConfiguration. A member the service sends but
        ''' the client type lacks is dropped rather than raising an error.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetServiceUserInfo", ReplyAction:="http://tempuri.org/IProfiles/GetServiceUserInfoResponse")>  _
        Function GetServiceUserInfo(ByVal username As String) As ServiceUserConfiguration
        
        ''' <summary>
        ''' This and the next two operations take no arguments, and only their Actions tell them
        ''' apart. Swapping two Action strings would silently return the wrong connection string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringDbmgr", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringDbmgrResponse")>  _
        Function GetConnectionStringDbmgr() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringAsaCms", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringAsaCmsResponse")>  _
        Function GetConnectionStringAsaCms() As String
        
        ''' <summary>
        ''' The returned string is exactly what the service sends, and may be Nothing if the reply
        ''' element is nil.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringInsight", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringInsightResponse")>  _
        Function GetConnectionStringInsight() As String
        
        ''' <summary>
        ''' The dictionary travels as a list of key-value entries and is rebuilt on arrival. Key
        ''' lookups on the result are case-sensitive unless the caller copies it into a dictionary
        ''' with another comparer.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfiles/GetInsiderFeaturesResponse")>  _
        Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String)
        
        ''' <summary>
        ''' An empty array and Nothing are sent differently, as an empty element and a nil element.
        ''' The service may treat them differently.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetAppUpgradeInfo", ReplyAction:="http://tempuri.org/IProfiles/GetAppUpgradeInfoResponse")>  _
        Function GetAppUpgradeInfo(ByVal profiles() As Integer, ByVal softwareVersion As Integer) As System.Collections.Generic.Dictionary(Of Integer, AppUpgradeInfo)
        
        ''' <summary>
        ''' Takes the same array of profile numbers as GetAppUpgradeInfo, plus two strings, and
        ''' returns a single string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetExtensionUrl", ReplyAction:="http://tempuri.org/IProfiles/GetExtensionUrlResponse")>  _
        Function GetExtensionUrl(ByVal profiles() As Integer, ByVal extensionId As String, ByVal packageVersion As String) As String
        
        ''' <summary>
        ''' The caller passes the profile id as "reserved", an "OData:"-prefixed token and
        ''' "consolidated" as publisher. It expects a dictionary holding "username" and "password".
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetAccountsImportLogin", ReplyAction:="http://tempuri.org/IProfiles/GetAccountsImportLoginResponse")>  _
        Function GetAccountsImportLogin(ByVal reserved As Integer, ByVal accessToken As String, ByVal publisher As String) As System.Collections.Generic.Dictionary(Of String, String)
        
        ''' <summary>
        ''' A Sub with a reply action still waits for the service to reply before returning.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/SendEmail", ReplyAction:="http://tempuri.org/IProfiles/SendEmailResponse")>  _
        Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String)
        
        ''' <summary>
        ''' Because the call waits for a reply, a fault raised by the service reaches the caller as
        ''' an exception. It is not lost, as it could be with a one-way operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/StoreSecureData", ReplyAction:="http://tempuri.org/IProfiles/StoreSecureDataResponse")>  _
        Sub StoreSecureData(ByVal backupKey As String)
        
        ''' <summary>
        ''' Both arguments are plain strings passed unchanged. The reply's integer keys cannot
        ''' repeat within the rebuilt dictionary.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/ListProfiles", ReplyAction:="http://tempuri.org/IProfiles/ListProfilesResponse")>  _
        Function ListProfiles(ByVal securityKey As String, ByVal searchTerm As String) As System.Collections.Generic.Dictionary(Of Integer, String)
        
        ''' <summary>
        ''' Takes an access token and a document id and returns a single string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetDocumentLink", ReplyAction:="http://tempuri.org/IProfiles/GetDocumentLinkResponse")>  _
        Function GetDocumentLink(ByVal accessToken As String, ByVal documentId As String) As String
        
        ''' <summary>
        ''' Takes only an access token and returns nothing, but it still blocks until the service
        ''' replies or the channel times out.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/SendMessages", ReplyAction:="http://tempuri.org/IProfiles/SendMessagesResponse")>  _
        Sub SendMessages(ByVal accessToken As String)
    End Interface
    
End Namespace
