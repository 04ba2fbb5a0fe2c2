' Declares the client side of a WCF profile service contract, whose operations cover connection
' strings, contact profiles, reloading, configuration updates, pinging, caching, plugins and
' feature lookup, plus the PingStatus enum it exchanges. Each operation is a request/reply call
' identified by its Action URI. WCF binds this interface to an endpoint whose contract name in
' application configuration equals ConfigurationName.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace BraberexClientService
	
	''' <summary>
	''' Generated WCF contract hidden from COM. The Action and ReplyAction URIs must match the
	''' service exactly, and regeneration overwrites any edits.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
	 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="BraberexClientService.IProfileHandler"), _
	 ComVisibleAttribute(False)> _
	Public Interface IProfileHandler
		
		''' <summary>
		''' Parameter names and order form the request message elements, so renaming or reordering
		''' them changes the wire format the service expects; credentials travel as plain string
		''' parameters.
		''' </summary>
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetConnectionString", ReplyAction:="http://tempuri.org/IProfileHandler/GetConnectionStringResponse")> _
		Function GetConnectionString(ByVal profileId As Integer, ByVal publisher As String, ByVal username As String, ByVal password As String, ByVal connectionType As String) As String
		
		''' <summary>
		''' profileid is nullable, so a caller may pass Nothing; the reply deserialises into the
		''' ProfileConfiguration type in the WeldaVan namespace.
		''' </summary>
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetContactProfiles", ReplyAction:="http://tempuri.org/IProfileHandler/GetContactProfilesResponse")> _
		Function GetContactProfiles(ByVal contno As Integer, ByVal cwskey As String, ByVal profileid As System.Nullable(Of Integer)) As WeldaVan.BraberexClientService.ProfileConfiguration
		
		''' <summary>
		''' No IsOneWay is set and a ReplyAction is given, so even these parameterless Subs block
		''' until the service replies or faults.
		''' </summary>
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/ReloadProfilesFromWeb", ReplyAction:="http://tempuri.org/IProfileHandler/ReloadProfilesFromWebResponse")> _
		Sub ReloadProfilesFromWeb()
		
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/InitialiseStunnelConfig", ReplyAction:="http://tempuri.org/IProfileHandler/InitialiseStunnelConfigResponse")> _
		Sub InitialiseStunnelConfig()
		
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/UpdateStunnelConfig", ReplyAction:="http://tempuri.org/IProfileHandler/UpdateStunnelConfigResponse")> _
		Sub UpdateStunnelConfig()
		
		''' <summary>
		''' force is passed through unchanged; its effect is decided by the service, and the reply
		''' deserialises into PingResult.
		''' </summary>
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/Ping", ReplyAction:="http://tempuri.org/IProfileHandler/PingResponse")> _
		Function Ping(ByVal profile As Integer, ByVal database As WeldaVan.BraberexClientService.Database, ByVal force As Boolean) As WeldaVan.BraberexClientService.PingResult
		
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/ClearPingCache", ReplyAction:="http://tempuri.org/IProfileHandler/ClearPingCacheResponse")> _
		Sub ClearPingCache()
		
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/InstallPlugins", ReplyAction:="http://tempuri.org/IProfileHandler/InstallPluginsResponse")> _
		Sub InstallPlugins()
		
		''' <summary>
		''' The reply deserialises into a new string-to-string dictionary on each call.
		''' </summary>
		<System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IProfileHandler/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfileHandler/GetInsiderFeaturesResponse")> _
		Function GetInsiderFeatures() As System.Collections.Generic.Dictionary(Of String, String)
	End Interface
	
	''' <summary>
	''' Data contract enum. Only members with EnumMember are serialised, so any new status needs the
	''' attribute, and the namespace must match the service.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
	 System.Runtime.Serialization.DataContractAttribute(Name:="PingStatus", [Namespace]:="http://schemas.datacontract.org/2004/07/BraberexService")> _
	Public Enum PingStatus
		
		''' <summary>
		''' Unknown is 0, the value an unset status deserialises to.
		''' </summary>
		<System.Runtime.Serialization.EnumMemberAttribute()> _
		Unknown = 0
		
		''' <summary>
		''' Enum data contracts are serialised by member name, not number, so these names must match
		''' the service's; the explicit numbers only matter inside this process.
		''' </summary>
		<System.Runtime.Serialization.EnumMemberAttribute()> _
		Unavailable = 1
		
		<System.Runtime.Serialization.EnumMemberAttribute()> _
		OK = 2
		
		<System.Runtime.Serialization.EnumMemberAttribute()> _
		Slow = 3
		
		<System.Runtime.Serialization.EnumMemberAttribute()> _
		Loading = 4
		
		''' <summary>
		''' A status the service sends that has no matching member here fails deserialisation rather
		''' than falling back to Unknown.
		''' </summary>
		<System.Runtime.Serialization.EnumMemberAttribute()> _
		Inactive = 5
	End Enum
	
End Namespace
