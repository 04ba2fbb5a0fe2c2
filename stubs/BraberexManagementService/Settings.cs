// Stand-in for the hosted management service: its data, read from the settings file (profiles.json).
using System.Collections.Generic;
using System.IO;
using Newtonsoft.Json;

namespace BraberexManagementService
{
    public class Settings
    {
        public string Address { get; set; }
        /// <summary>Folder that SendEmail drops its messages into (.eml files).</summary>
        public string MailPickupDirectory { get; set; }
        public Dictionary<string, string> InsiderFeatures { get; set; } = new Dictionary<string, string>();
        public List<ContactSettings> Contacts { get; set; } = new List<ContactSettings>();

        public static Settings Load(string path)
        {
            var settings = JsonConvert.DeserializeObject<Settings>(File.ReadAllText(path));
            if (string.IsNullOrEmpty(settings.MailPickupDirectory))
                settings.MailPickupDirectory = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(path)), "mail");
            return settings;
        }
    }

    public class ContactSettings
    {
        public int ContNo { get; set; }
        public string CompNo { get; set; }
        public string Name { get; set; }
        /// <summary>The contact's web service key (GetProfileConfiguration checks it).</summary>
        public string CwsKey { get; set; }
        public List<ProfileSettings> Profiles { get; set; } = new List<ProfileSettings>();
    }

    public class ProfileSettings
    {
        public int Id { get; set; }
        public string Name { get; set; }
        /// <summary>The access token of the profile (saved logins of the clients carry it).</summary>
        public string Token { get; set; }
        public string ServiceName1 { get; set; }
        public string ServiceName2 { get; set; }
        /// <summary>The accounts import login (keys username, password).</summary>
        public Dictionary<string, string> AccountsImportLogin { get; set; } = new Dictionary<string, string>();
        public List<DatabaseSettings> Databases { get; set; } = new List<DatabaseSettings>();
    }

    public class DatabaseSettings
    {
        public string Publisher { get; set; }
        /// <summary>C consolidated, F failover, R remote.</summary>
        public string Type { get; set; }
        public string Service1 { get; set; }
        public string Service2 { get; set; }
        /// <summary>Connection string templates by connection type (odbc, powerbuilder, oledb ...); {CREDENTIALS} and {stunnelhost} stay for the client to fill.</summary>
        public Dictionary<string, string> Connections { get; set; } = new Dictionary<string, string>();
    }
}
