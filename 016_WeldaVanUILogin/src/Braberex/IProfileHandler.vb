' Declares the client-side WCF contract for a remote profile service and the enumeration that ping
' results use. Every operation appears twice, as a blocking method and as a Task-returning method
' with the same Action and ReplyAction, so WCF treats the pair as one SOAP operation and a caller
' may use either form. Profile configurations, ping results and database descriptors travel as
' data contracts, and PingStatus values cross the wire under the BraberexService data contract
' namespace.
Option Strict Off
Option Explicit On



Namespace Braberex
    ''' <summary>
    ''' A client endpoint selects this contract through the ConfigurationName string, so the
    ''' endpoint's contract setting in the application configuration must equal
    ''' "Braberex.IProfileHandler" exactly, whatever the interface is later renamed to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Braberex.IProfileHandler")>  _
    Public Interface IProfileHandler

        ''' <summary>
        ''' The Action URI, not the method name, identifies the operation on the wire, and it must
        ''' stay identical to the one on GetConnectionStringAsync so that WCF pairs the two methods
        ''' into a single operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetConnectionString", ReplyAction:="http://tempuri.org/IProfileHandler/GetConnectionStringResponse")>  _
        Function GetConnectionString(ByVal profileId As Integer, ByVal publisher As String, ByVal username As String, ByVal password As String, ByVal connectionType As String) As String

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetConnectionString", ReplyAction:="http://tempuri.org/IProfileHandler/GetConnectionStringResponse")>  _
        Function GetConnectionStringAsync(ByVal profileId As Integer, ByVal publisher As String, ByVal username As String, ByVal password As String, ByVal connectionType As String) As System.Threading.Tasks.Task(Of String)

        ''' <summary>
        ''' Because profileid is Integer?, a caller may pass Nothing to leave the profile
        ''' unspecified, while contno and cwskey are always sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetContactProfiles", ReplyAction:="http://tempuri.org/IProfileHandler/GetContactProfilesResponse")>  _
        Function GetContactProfiles(ByVal contno As Integer, ByVal cwskey As String, ByVal profileid As Integer?) As ProfileConfiguration

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetContactProfiles", ReplyAction:="http://tempuri.org/IProfileHandler/GetContactProfilesResponse")>  _
        Function GetContactProfilesAsync(ByVal contno As Integer, ByVal cwskey As String, ByVal profileid As Integer?) As System.Threading.Tasks.Task(Of ProfileConfiguration)

        ''' <summary>
        ''' The parameterless Sub operations still use request-reply, since IsOneWay is not set, so
        ''' the call blocks until the reply message arrives and service faults surface to the caller
        ''' as exceptions.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/ReloadProfilesFromWeb", ReplyAction:="http://tempuri.org/IProfileHandler/ReloadProfilesFromWebResponse")>  _
        Sub ReloadProfilesFromWeb()

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/ReloadProfilesFromWeb", ReplyAction:="http://tempuri.org/IProfileHandler/ReloadProfilesFromWebResponse")>  _
        Function ReloadProfilesFromWebAsync() As System.Threading.Tasks.Task

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/UpdateStunnelConfig", ReplyAction:="http://tempuri.org/IProfileHandler/UpdateStunnelConfigResponse")>  _
        Sub UpdateStunnelConfig()

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/UpdateStunnelConfig", ReplyAction:="http://tempuri.org/IProfileHandler/UpdateStunnelConfigResponse")>  _
        Function UpdateStunnelConfigAsync() As System.Threading.Tasks.Task

        ''' <summary>
        ''' The blocking Ping and PingAsync share one Action, so a result's PingStatus is decoded
        ''' the same way whichever form the caller uses.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/Ping", ReplyAction:="http://tempuri.org/IProfileHandler/PingResponse")>  _
        Function Ping(ByVal profile As Integer, ByVal database As Database, ByVal force As Boolean) As PingResult

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/Ping", ReplyAction:="http://tempuri.org/IProfileHandler/PingResponse")>  _
        Function PingAsync(ByVal profile As Integer, ByVal database As Database, ByVal force As Boolean) As System.Threading.Tasks.Task(Of PingResult)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/ClearPingCache", ReplyAction:="http://tempuri.org/IProfileHandler/ClearPingCacheResponse")>  _
        Sub ClearPingCache()

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/ClearPingCache", ReplyAction:="http://tempuri.org/IProfileHandler/ClearPingCacheResponse")>  _
        Function ClearPingCacheAsync() As System.Threading.Tasks.Task

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/InstallPlugins", ReplyAction:="http://tempuri.org/IProfileHandler/InstallPluginsResponse")>  _
        Sub InstallPlugins()

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/InstallPlugins", ReplyAction:="http://tempuri.org/IProfileHandler/InstallPluginsResponse")>  _
        Function InstallPluginsAsync() As System.Threading.Tasks.Task

        ''' <summary>
        ''' The returned Dictionary is rebuilt from the key/value entries in the reply message, and
        ''' a duplicate key in that message would make deserialization fail.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfileHandler/GetInsiderFeaturesResponse")>  _
        Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfileHandler/GetInsiderFeaturesResponse")>  _
        Function GetInsiderFeaturesAsync() As System.Threading.Tasks.Task(Of System.Collections.Generic.Dictionary(Of String, String))

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/SetSupportElevator", ReplyAction:="http://tempuri.org/IProfileHandler/SetSupportElevatorResponse")>  _
        Sub SetSupportElevator(ByVal profileId As Integer)

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/SetSupportElevator", ReplyAction:="http://tempuri.org/IProfileHandler/SetSupportElevatorResponse")>  _
        Function SetSupportElevatorAsync(ByVal profileId As Integer) As System.Threading.Tasks.Task

    End Interface

    ''' <summary>
    ''' The data contract name and namespace must match the service's own enum, and each member is
    ''' sent by its name, so a status name the service returns that is not declared here makes
    ''' deserialization of the reply throw.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="PingStatus", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexService")>  _
    Public Enum PingStatus
        
        ''' <summary>
        ''' Unknown is 0, which is the default value of any PingStatus field, so a PingResult whose
        ''' status was never assigned reads as Unknown.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unknown = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unavailable = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        OK = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Slow = 3

        <System.Runtime.Serialization.EnumMemberAttribute()>
        Loading = 4

        ''' <summary>
        ''' Inactive and Locked are separate members, so code that branches on Unavailable must list
        ''' Locked as well to treat both as unusable.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>
        Inactive = 5

        ''' <summary>
        ''' The database is locked: like Unavailable, it can be neither selected nor switched.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>
        Locked = 6

    End Enum
End Namespace
