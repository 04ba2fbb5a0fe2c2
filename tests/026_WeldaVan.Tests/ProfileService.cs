using System;
using System.Collections.Generic;
using System.ServiceModel;
using WeldaVan.BraberexClientService;

namespace WeldaVan.VersionSpecific.Tests
{
    /// <summary>Plays the profile service (029) for the tests: the CRM database's connection string (DSN WeldaVanCRM).</summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    public class ProfileService : IProfileHandler
    {
        public const string ConnectionString = "DSN=WeldaVanCRM;UID=dba;PWD=sql";
        static ServiceHost host;
        static bool started;
        static readonly object sync = new object();

        public static void EnsureStarted()
        {
            lock (sync)
            {
                if (host != null || started) return;
                started = true;
                try
                {
                    host = new ServiceHost(new ProfileService());
                    host.AddServiceEndpoint(typeof(IProfileHandler), WeldaVan.Database.Utility.CreateProfileHandlerBinding(), WeldaVan.Database.Utility.ProfileHandlerAddress);
                    // Each App's client keeps its session open until it is collected, and Mono's WCF accepts no more
                    // than 10 open sessions by default: beyond that a test's login would wait for ever.
                    host.Description.Behaviors.Add(new System.ServiceModel.Description.ServiceThrottlingBehavior { MaxConcurrentSessions = int.MaxValue, MaxConcurrentCalls = int.MaxValue });
                    host.Open();
                    AppDomain.CurrentDomain.DomainUnload += (s, e) => host.Abort();
                }
                catch (Exception) { host = null; } // another process of the test run already serves this address
            }
        }

        public string GetConnectionString(int profileId, string publisher, string username, string password, string connectionType)
        {
            if (profileId != 1) return "";
            // The database checks the user's own login, as the hosted profile service hands it on.
            string cs = string.IsNullOrEmpty(username) ? ConnectionString : "DSN=WeldaVanCRM;UID=" + username + ";PWD=" + password;
            return connectionType == "powerbuilder" ? "ConnectString='" + cs + "'" : cs;
        }
        public ProfileConfiguration GetContactProfiles(int contno, string cwskey, int? profileid) { throw new NotSupportedException(); }
        public void ReloadProfilesFromWeb() { }
        public void InitialiseStunnelConfig() { }
        public void UpdateStunnelConfig() { }
        public PingResult Ping(int profile, WeldaVan.BraberexClientService.Database database, bool force) { throw new NotSupportedException(); }
        public void ClearPingCache() { }
        public void InstallPlugins() { }
        public Dictionary<string, string> GetInsiderFeatures() { return new Dictionary<string, string>(); }
    }
}
