// Stands in for the hosted queuing manager's message sender service (IMessageSenderService at
// http://queuingmanager.<domain>/Services/MessageSenderService.svc), which cannot be had here.
// A small working replacement on loopback: it answers the SOAP 1.1 call ProcessMessages(profileId, priority)
// that 006's QueueHandler makes, and sends the pending e-mail rows of that priority from
// dba.system_messagequeue (statusflag 'P') over SMTP to the server named by the installation setting
// smtpserver; a sent row gets 'S', a failed one loses an attempt and gets 'F' when none are left.
// SMS rows stay pending: no SMS gateway is to be had.
using System;
using System.Data.Odbc;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Mail;
using System.Text;
using System.Threading;
using System.Xml.Linq;
using Microsoft.Win32;

namespace WeldaVan.MessageSenderService
{
    public sealed class MessageSenderServer : IDisposable
    {
        private static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        private static readonly XNamespace Contract = "http://tempuri.org/";
        private readonly HttpListener _listener = new HttpListener();
        private readonly string _connectionString;

        public MessageSenderServer(string prefix, string connectionString)
        {
            _connectionString = connectionString;
            _listener.Prefixes.Add(prefix.EndsWith("/") ? prefix : prefix + "/");
        }

        public void Start()
        {
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); } catch (HttpListenerException) { return; } catch (ObjectDisposedException) { return; }
                try
                {
                    XElement call;
                    using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                        call = XDocument.Parse(reader.ReadToEnd()).Root.Element(Soap + "Body").Elements().First();
                    if (call.Name != Contract + "ProcessMessages") throw new NotSupportedException(call.Name.LocalName);
                    ProcessMessages((string)call.Element(Contract + "profileId"), (string)call.Element(Contract + "priority"));
                    Reply(context, 200, new XElement(Contract + "ProcessMessagesResponse"));
                }
                catch (Exception ex)
                {
                    // This Fault element is built outside any namespace. A WCF service sends its
                    // SOAP 1.1 fault as s:Fault in the envelope namespace.
                    Reply(context, 500, new XElement("Fault", new XElement("faultcode", "s:Server"), new XElement("faultstring", ex.Message)));
                }
            }
        }

        private static void Reply(HttpListenerContext context, int status, XElement body)
        {
            var bytes = Encoding.UTF8.GetBytes(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "s", Soap), new XElement(Soap + "Body", body)).ToString(SaveOptions.DisableFormatting));
            context.Response.StatusCode = status;
            context.Response.ContentType = "text/xml; charset=utf-8";
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.Close();
        }

        /// <summary>Sends the profile's pending e-mails of the given priority (MessagePriority: 1 immediate, 2 bulk).</summary>
        public void ProcessMessages(string profileId, string priority)
        {
            var host = (string)Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "smtpserver", "");
            using (var connection = new OdbcConnection(_connectionString))
            {
                connection.Open();
                var select = new OdbcCommand("select itemid, fromaddress, fromname, toaddresses, ccaddresses, bccaddresses, subject, bodycontent from dba.system_messagequeue where statusflag = 'P' and type = 'email' and priority = ? order by itemid", connection);
                select.Parameters.AddWithValue("priority", int.Parse(priority));
                var rows = new System.Data.DataTable();
                new OdbcDataAdapter(select).Fill(rows);
                foreach (System.Data.DataRow row in rows.Rows)
                {
                    string status;
                    try
                    {
                        using (var mail = new MailMessage { From = new MailAddress((string)row["fromaddress"], row["fromname"] as string), Subject = row["subject"] as string, Body = row["bodycontent"] as string })
                        using (var smtp = new SmtpClient(host, 25))
                        {
                            AddAddresses(mail.To, row["toaddresses"]);
                            AddAddresses(mail.CC, row["ccaddresses"]);
                            AddAddresses(mail.Bcc, row["bccaddresses"]);
                            smtp.Send(mail);
                        }
                        status = "update dba.system_messagequeue set statusflag = 'S' where itemid = ?";
                    }
                    catch (Exception ex) when (ex is SmtpException || ex is FormatException || ex is InvalidCastException)
                    {
                        status = "update dba.system_messagequeue set sendattemptsremaining = sendattemptsremaining - 1, statusflag = case when sendattemptsremaining > 1 then 'P' else 'F' end where itemid = ?";
                    }
                    var update = new OdbcCommand(status, connection);
                    update.Parameters.AddWithValue("itemid", row["itemid"]);
                    update.ExecuteNonQuery();
                }
            }
        }

        private static void AddAddresses(MailAddressCollection addresses, object list)
        {
            foreach (var address in ((list as string) ?? "").Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
                if (address.Trim().Length > 0) addresses.Add(address.Trim());
        }

        public void Dispose() => _listener.Close();

        /// <summary>WeldaVan.MessageSenderService.exe [prefix] [connection string]: serves until Enter.</summary>
        public static void Main(string[] args)
        {
            using (var server = new MessageSenderServer(args.Length > 0 ? args[0] : "http://queuingmanager.localhost:8736/Services/", args.Length > 1 ? args[1] : "DSN=WeldaVanCRM"))
            {
                server.Start();
                Console.WriteLine("message sender stand-in listening; Enter stops it");
                Console.ReadLine();
            }
        }
    }
}
