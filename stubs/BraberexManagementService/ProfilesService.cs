// Stand-in for the hosted management service: the operations, answered from the settings file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Mail;
using System.ServiceModel;

namespace BraberexManagementService
{
    /// <summary>
    /// Answers every operation from the loaded settings, with one shared instance serving
    /// concurrent calls while only reading those settings. Token operations need a profile with a
    /// non-empty matching token, or they fail with "Authentication failed"; GetAccountsImportLogin
    /// fails the same way when reserved is not that profile's id. GetProfileConfiguration also
    /// checks the contact's CwsKey, while GetProfileConfig needs only a known contact number, and
    /// both build their contracts through ToConfiguration. GetConnectionString returns the stored
    /// template, matches the publisher regardless of case, and fails on an unknown profile,
    /// publisher or connection type.
    /// </summary>
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class ProfilesService : IProfiles
    {
        private readonly Settings _settings;

        public ProfilesService(Settings settings) { _settings = settings; }

        private IEnumerable<ProfileSettings> AllProfiles => _settings.Contacts.SelectMany(c => c.Profiles);

        /// <summary>Tokens may come bare or with the "OData:" prefix the clients put before an OData token.</summary>
        private ProfileSettings ProfileOfToken(string accessToken)
        {
            string token = accessToken != null && accessToken.StartsWith("OData:") ? accessToken.Substring(6) : accessToken;
            var profile = AllProfiles.FirstOrDefault(p => !string.IsNullOrEmpty(p.Token) && p.Token == token);
            if (profile == null) throw new InvalidOperationException("Authentication failed");
            return profile;
        }

        public ProfileStunnelData GetProfileStunnelData(string accessToken)
        {
            var p = ProfileOfToken(accessToken);
            return new ProfileStunnelData { ProfileId = p.Id, ServiceName1 = p.ServiceName1, ServiceName2 = p.ServiceName2 };
        }

        public ProfileConfiguration GetProfileConfig(int contno, int? supportElevate, bool supportFeatures)
        {
            var contact = _settings.Contacts.FirstOrDefault(c => c.ContNo == contno);
            if (contact == null) throw new InvalidOperationException("Unknown contact " + contno);
            return ToConfiguration(contact, supportElevate);
        }

        public ProfileConfiguration GetProfileConfiguration(string cwskey, int contno, string machinename, int? supportElevate)
        {
            var contact = _settings.Contacts.FirstOrDefault(c => c.ContNo == contno);
            if (contact == null || contact.CwsKey != cwskey) throw new InvalidOperationException("Authentication failed");
            return ToConfiguration(contact, supportElevate);
        }

        /// <summary>The contact's profiles, plus the profile a support user elevates to (supportElevate) when it is another contact's.</summary>
        private ProfileConfiguration ToConfiguration(ContactSettings contact, int? supportElevate)
        {
            var profiles = contact.Profiles.ToList();
            if (supportElevate.HasValue && !profiles.Any(p => p.Id == supportElevate.Value))
                profiles.AddRange(AllProfiles.Where(p => p.Id == supportElevate.Value).Take(1));
            return new ProfileConfiguration
            {
                CompNo = contact.CompNo,
                ContNo = contact.ContNo,
                Name = contact.Name,
                Profiles = profiles.Select(p => new Profile
                {
                    Id = p.Id,
                    Name = p.Name,
                    Databases = p.Databases.Select(d => new Database
                    {
                        Publisher = d.Publisher,
                        Type = d.Type,
                        Service1 = d.Service1,
                        Service2 = d.Service2,
                        Connection = d.Connections.Select(c => new ConnectionString { ConnectionType = c.Key, Value = c.Value }).ToArray()
                    }).ToArray()
                }).ToArray()
            };
        }

        /// <summary>The template of the profile's database (publisher) for the connection type; {CREDENTIALS} and {stunnelhost} are left for the caller.</summary>
        public string GetConnectionString(string profile, string publisher, bool primary, bool hostednetwork, string connectiontype)
        {
            int id = int.Parse(profile);
            var p = AllProfiles.FirstOrDefault(x => x.Id == id) ?? throw new InvalidOperationException("Unknown profile " + profile);
            var db = p.Databases.FirstOrDefault(d => string.Equals(d.Publisher, publisher, StringComparison.OrdinalIgnoreCase))
                     ?? throw new InvalidOperationException("Profile " + profile + " has no database " + publisher);
            if (!db.Connections.TryGetValue(connectiontype ?? "", out string template))
                throw new InvalidOperationException("No " + connectiontype + " connection for " + publisher);
            return template;
        }

        public Dictionary<string, string> GetInsiderFeatures() => new Dictionary<string, string>(_settings.InsiderFeatures);

        public Dictionary<string, string> GetAccountsImportLogin(int reserved, string accessToken, string publisher)
        {
            var p = ProfileOfToken(accessToken);
            if (p.Id != reserved) throw new InvalidOperationException("Authentication failed");
            return new Dictionary<string, string>(p.AccountsImportLogin);
        }

        /// <summary>Delivers the message as an .eml file into the pickup folder (no mail server here).</summary>
        public void SendEmail(string authkey, string subject, string message, string toAddress, string from, string fromAddress)
        {
            Directory.CreateDirectory(_settings.MailPickupDirectory);
            using (var client = new SmtpClient { DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory, PickupDirectoryLocation = _settings.MailPickupDirectory })
            using (var mail = new MailMessage(new MailAddress(string.IsNullOrEmpty(fromAddress) ? "noreply@localhost" : fromAddress, from), new MailAddress(toAddress)))
            {
                mail.Subject = subject;
                mail.Body = message;
                mail.IsBodyHtml = true;
                client.Send(mail);
            }
        }
    }
}
