' Declares a WCF service contract that a client proxy uses to ask a remote management service for
' profile configuration, connection strings, service-user data, version and feature maps, upgrade
' info and document links, and to have it send email. Operations come in pairs: a blocking method
' and a Task-returning method with the same Action and ReplyAction, so both map to one message
' exchange and a caller may use either. The contract holds no state; all data travels as
' parameters and replies, and the binding and address come from the client endpoint whose contract
' setting matches the configuration name below.
Imports System.ServiceModel

Namespace BraberexHostedManagementService

    ''' <summary>
    ''' ComVisible(False) keeps the interface out of COM type libraries, and the ConfigurationName
    ''' is the string an endpoint's contract setting must match, so changing it without updating
    ''' configuration leaves the proxy with no matching endpoint.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    <System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")>
    <ServiceContract(ConfigurationName:="BraberexHostedManagementService.IProfiles")>
    Public Interface IProfiles

        ''' <summary>
        ''' The operation is request-reply, so the call blocks until the reply or a fault arrives;
        ''' supportElevate is nullable, so callers can leave it unset instead of passing a sentinel
        ''' number.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IProfiles/GetProfileConfiguration", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigurationResponse")>
        Function GetProfileConfiguration(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As Integer?) As ProfileConfiguration

        ''' <summary>
        ''' Because the Action matches the method above, WCF treats this as the same operation; the
        ''' Task completes with the deserialized ProfileConfiguration or faults with the service's
        ''' error.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IProfiles/GetProfileConfiguration", ReplyAction:="http://tempuri.org/IProfiles/GetProfileConfigurationResponse")>
        Function GetProfileConfigurationAsync(ByVal cwskey As String, ByVal contno As Integer, ByVal machinename As String, ByVal supportElevate As Integer?) As Task(Of ProfileConfiguration)

        ''' <summary>
        ''' The two Boolean flags and the connectiontype string go to the service unchanged, and the
        ''' service picks the connection string it returns.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IProfiles/GetConnectionString", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringResponse")>
        Function GetConnectionString(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As String

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetConnectionString", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringResponse")>
        Function GetConnectionStringAsync(ByVal profile As String, ByVal publisher As String, ByVal primary As Boolean, ByVal hostednetwork As Boolean, ByVal connectiontype As String) As Task(Of String)

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetServiceUserInfo", ReplyAction:="http://tempuri.org/IProfiles/GetServiceUserInfoResponse")>
        Function GetServiceUserInfo(ByVal username As String) As ServiceUserConfiguration

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetServiceUserInfo", ReplyAction:="http://tempuri.org/IProfiles/GetServiceUserInfoResponse")>
        Function GetServiceUserInfoAsync(ByVal username As String) As Task(Of ServiceUserConfiguration)

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetVersionSpecificInfo", ReplyAction:="http://tempuri.org/IProfiles/GetVersionSpecificInfoResponse")>
        Function GetVersionSpecificInfo(ByVal environment As String) As Dictionary(Of String, String)

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetVersionSpecificInfo", ReplyAction:="http://tempuri.org/IProfiles/GetVersionSpecificInfoResponse")>
        Function GetVersionSpecificInfoAsync(ByVal environment As String) As Task(Of Dictionary(Of String, String))

        ''' <summary>
        ''' Takes no arguments, so every call sends the same request body and any difference in the
        ''' result comes from the service.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IProfiles/GetConnectionStringDbmgr", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringDbmgrResponse")>
        Function GetConnectionStringDbmgr() As String

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetConnectionStringDbmgr", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringDbmgrResponse")>
        Function GetConnectionStringDbmgrAsync() As Task(Of String)

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetConnectionStringAsaCms", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringAsaCmsResponse")>
        Function GetConnectionStringAsaCms() As String

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetConnectionStringAsaCms", ReplyAction:="http://tempuri.org/IProfiles/GetConnectionStringAsaCmsResponse")>
        Function GetConnectionStringAsaCmsAsync() As Task(Of String)

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfiles/GetInsiderFeaturesResponse")>
        Function GetInsiderFeatures() As Dictionary(Of String, String)

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetInsiderFeatures", ReplyAction:="http://tempuri.org/IProfiles/GetInsiderFeaturesResponse")>
        Function GetInsiderFeaturesAsync() As Task(Of Dictionary(Of String, String))

        ''' <summary>
        ''' All requested profiles travel in one message, so a single round trip answers the whole
        ''' array; the reply maps integer keys to AppUpgradeInfo values.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IProfiles/GetAppUpgradeInfo", ReplyAction:="http://tempuri.org/IProfiles/GetAppUpgradeInfoResponse")>
        Function GetAppUpgradeInfo(ByVal profiles As Integer(), ByVal softwareVersion As Integer) As Dictionary(Of Integer, AppUpgradeInfo)

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetAppUpgradeInfo", ReplyAction:="http://tempuri.org/IProfiles/GetAppUpgradeInfoResponse")>
        Function GetAppUpgradeInfoAsync(ByVal profiles As Integer(), ByVal softwareVersion As Integer) As Task(Of Dictionary(Of Integer, AppUpgradeInfo))

        ''' <summary>
        ''' Although this is a Sub, it is not marked IsOneWay, so the caller still waits for an
        ''' empty reply and receives any fault the service raises.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IProfiles/SendEmail", ReplyAction:="http://tempuri.org/IProfiles/SendEmailResponse")>
        Sub SendEmail(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String)

        ''' <summary>
        ''' The returned Task carries no value and completes when that empty reply arrives.
        ''' </summary>
        <OperationContract(Action:="http://tempuri.org/IProfiles/SendEmail", ReplyAction:="http://tempuri.org/IProfiles/SendEmailResponse")>
        Function SendEmailAsync(ByVal authkey As String, ByVal subject As String, ByVal message As String, ByVal toAddress As String, ByVal from As String, ByVal fromAddress As String) As Task

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetDocumentLink", ReplyAction:="http://tempuri.org/IProfiles/GetDocumentLinkResponse")>
        Function GetDocumentLink(ByVal accessToken As String, ByVal documentId As String) As String

        <OperationContract(Action:="http://tempuri.org/IProfiles/GetDocumentLink", ReplyAction:="http://tempuri.org/IProfiles/GetDocumentLinkResponse")>
        Function GetDocumentLinkAsync(ByVal accessToken As String, ByVal documentId As String) As Task(Of String)
    End Interface

End Namespace
