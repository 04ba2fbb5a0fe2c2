// Stand-in for the hosted management service: the IProfiles contract and data contracts as its clients
// declare them (operations the suite calls only; SOAP actions http://tempuri.org/IProfiles/<Op>).
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace BraberexManagementService
{
    /// <summary>
    /// Declares the SOAP operations and the data contracts they exchange. Every data contract
    /// shares one namespace, and ConnectionString.Value travels under the element name
    /// ConnectionString, so these names must match what the clients send and read.
    /// </summary>
    [ServiceContract(Namespace = "http://tempuri.org/", Name = "IProfiles")]
    public interface IProfiles
    {
        [OperationContract] ProfileStunnelData GetProfileStunnelData(string accessToken);
        [OperationContract] ProfileConfiguration GetProfileConfig(int contno, int? supportElevate, bool supportFeatures);
        [OperationContract] ProfileConfiguration GetProfileConfiguration(string cwskey, int contno, string machinename, int? supportElevate);
        [OperationContract] string GetConnectionString(string profile, string publisher, bool primary, bool hostednetwork, string connectiontype);
        [OperationContract] Dictionary<string, string> GetInsiderFeatures();
        [OperationContract] Dictionary<string, string> GetAccountsImportLogin(int reserved, string accessToken, string publisher);
        [OperationContract] void SendEmail(string authkey, string subject, string message, string toAddress, string from, string fromAddress);
    }

    public static class Ns { public const string Value = "http://schemas.datacontract.org/2004/07/BraberexManagementService"; }

    [DataContract(Namespace = Ns.Value)]
    public class ProfileConfiguration
    {
        [DataMember] public string CompNo { get; set; }
        [DataMember] public int ContNo { get; set; }
        [DataMember] public string Name { get; set; }
        [DataMember] public Profile[] Profiles { get; set; }
    }

    [DataContract(Namespace = Ns.Value)]
    public class Profile
    {
        [DataMember] public bool ConnectionFailed { get; set; }
        [DataMember] public Database[] Databases { get; set; }
        [DataMember] public int Id { get; set; }
        [DataMember] public string Name { get; set; }
    }

    [DataContract(Namespace = Ns.Value)]
    public class Database
    {
        [DataMember] public ConnectionString[] Connection { get; set; }
        [DataMember] public string Publisher { get; set; }
        [DataMember] public string Service1 { get; set; }
        [DataMember] public string Service2 { get; set; }
        [DataMember] public string Type { get; set; }
    }

    [DataContract(Namespace = Ns.Value)]
    public class ConnectionString
    {
        [DataMember(Name = "ConnectionString")] public string Value { get; set; }
        [DataMember] public string ConnectionType { get; set; }
    }

    [DataContract(Namespace = Ns.Value)]
    public class ProfileStunnelData
    {
        [DataMember] public int ProfileId { get; set; }
        [DataMember] public string ServiceName1 { get; set; }
        [DataMember] public string ServiceName2 { get; set; }
    }
}
