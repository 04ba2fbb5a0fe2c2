// Stand-in for ExternalOutlookMailSender.exe: the CRM writes a mail's configuration (recipients, subject, HTML body,
// the CRM object it belongs to, Outlook user properties for quick e-mail tagging) with EmailConfiguration and starts
// this program on the saved file; the program makes the mail in Outlook (here: the Outlook stand-in, which keeps it)
// and shows it ("-show"), keeps it as a draft ("-save") or sends it (no switch).
using System;
using System.IO;
using System.Xml.Serialization;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace ExternalOutlookMailSender
{
    namespace Models
    {
        public class UserProperty
        {
            public string Name { get; set; }
            public Outlook.OlUserPropertyType UserPropertyType { get; set; }
            public object Value { get; set; }
        }

        public class EmailConfig
        {
            public string BodyType { get; set; }
            public string ToAddress { get; set; }
            public string CCAddress { get; set; }
            public string Subject { get; set; }
            public string Body { get; set; }
            public string ObjectId { get; set; }
            public string ObjectType { get; set; }
            public UserProperty[] UserProperties { get; set; }
        }
    }

    public class EmailConfiguration
    {
        private Models.EmailConfig config = new Models.EmailConfig { BodyType = "html", UserProperties = new Models.UserProperty[0] };

        public Models.EmailConfig getEmailConfig() { return config; }

        public void setEmailConfig(Models.EmailConfig value) { config = value; }

        /// <summary>The sender program (this assembly, where it was installed: not a shadow copy of it).</summary>
        public string getExePath() { return new Uri(typeof(EmailConfiguration).Assembly.CodeBase).LocalPath; }

        /// <summary>Writes the configuration to a new file in the temp folder and returns its path, quoted for a command line.</summary>
        public string saveXMLConfiguration()
        {
            var path = Path.Combine(Path.GetTempPath(), "crm-mail-" + Guid.NewGuid().ToString("N") + ".xml");
            using (var stream = File.Create(path))
                Serializer().Serialize(stream, config);
            return "\"" + path + "\"";
        }

        public static Models.EmailConfig Load(string path)
        {
            using (var stream = File.OpenRead(path))
                return (Models.EmailConfig)Serializer().Deserialize(stream);
        }

        private static XmlSerializer Serializer()
        {
            return new XmlSerializer(typeof(Models.EmailConfig), new[] { typeof(string), typeof(int), typeof(double), typeof(bool), typeof(DateTime) });
        }
    }

    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length == 0) { Console.Error.WriteLine("usage: ExternalOutlookMailSender <config.xml> [-show|-save]"); return 1; }
            var config = EmailConfiguration.Load(args[0]);
            var mail = (Outlook.MailItem)new Outlook.Application().CreateItem(Outlook.OlItemType.olMailItem);
            mail.To = config.ToAddress;
            mail.CC = config.CCAddress;
            mail.Subject = config.Subject;
            if (string.Equals(config.BodyType, "html", StringComparison.OrdinalIgnoreCase)) { mail.BodyFormat = Outlook.OlBodyFormat.olFormatHTML; mail.HTMLBody = config.Body; }
            else { mail.BodyFormat = Outlook.OlBodyFormat.olFormatPlain; mail.Body = config.Body; }
            foreach (var p in config.UserProperties ?? new Models.UserProperty[0])
                mail.UserProperties.Add(p.Name, p.UserPropertyType).Value = p.Value;
            var mode = args.Length > 1 ? args[1] : "";
            if (mode == "-show") mail.Display(false);
            else if (mode == "-save") mail.Save();
            else ((Outlook._MailItem)mail).Send();
            try { File.Delete(args[0]); } catch (IOException) { }
            return 0;
        }
    }
}
