' Declares the client-side WCF contracts for a remote profile service: a data-contract enum and a
' service-contract interface. The interface's operations return profile configuration, connection
' strings, service-user and upgrade details, and feature dictionaries, and one sends email. Each
' operation is bound to a fixed SOAP Action and ReplyAction, and a proxy built on this interface
' sends exactly those strings, so they must stay identical to what the service exposes or calls
' will not dispatch.
Option Strict On
Option Explicit On


Namespace BraberexWeb
    
    ''' <summary>
    ''' The contract name and namespace copy those of System.DayOfWeek, so values the service
    ''' serializes for that type deserialize into this enum; the numbers 0 to 6 match
    ''' System.DayOfWeek, so casting between the two keeps the day.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="DayOfWeek", [Namespace]:="http://schemas.datacontract.org/2004/07/System")>  _
    Public Enum DayOfWeek
        
        ''' <summary>
        ''' EnumMember without a Value serializes the member name, so renaming any member changes
        ''' what goes over the wire.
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
    ''' ConfigurationName is the name a client endpoint in application configuration must give as
    ''' its contract to bind to this interface.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="BraberexWeb.IProfiles")>  _
    Public Interface IProfiles
        
        ''' <summary>
        ''' supportElevate is nullable, so a caller can send no value at all, which the service
        ''' receives as nil rather than zero.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetProfileConfiguration", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigurationResponse")>  _
        Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As System.Nullable(Of Integer)) As ProfileConfiguration
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionString", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringResponse")>  _
        Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetServiceUserInfo", ReplyAction:="http://tempuri.org/IProfiles/GetServiceUserInfoResponse")>  _
        Function GetServiceUserInfo(ByVal username As String) As ServiceUserConfiguration

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetVersionSpecificInfo", ReplyAction:="http://tempuri.org/IProfiles/GetVersionSpecificInfoResponse")>  _
        Function GetVersionSpecificInfo(ByVal environment As String) As System.Collections.Generic.Dictionary(Of String, String)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringDbmgr", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringDbmgrResponse")>  _
        Function GetConnectionStringDbmgr() As String

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetConnectionStringAsaCms", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringAsaCmsResponse")>  _
        Function GetConnectionStringAsaCms() As String

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfiles/GetInsiderFeaturesResponse")>  _
        Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/GetAppUpgradeInfo", ReplyAction:="http://tempuri.org/IProfiles/GetAppUpgradeInfoResponse")>  _
        Function GetAppUpgradeInfo(ByVal profiles() As Integer) As System.Collections.Generic.Dictionary(Of Integer, AppUpgradeInfo)

        ''' <summary>
        ''' Though a Sub, this is not one-way: it has a ReplyAction, so the caller blocks for the
        ''' reply and receives any fault the service returns.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfiles/SendEmail", ReplyAction:="http://tempuri.org/IProfiles/SendEmailResponse")>  _
        Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal [from] As String, ByVal fromAddress As String)

    End Interface

    
End Namespace
