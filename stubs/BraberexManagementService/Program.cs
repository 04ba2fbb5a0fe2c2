// Stand-in for the hosted "Braberex Management Service" (IProfiles, SOAP basicHttpBinding at
// https://ws.<domain>/BraberexManagementService.Controller.svc), which cannot be had here. It listens on
// loopback only and answers the operations the suite's clients call, from a settings file (profiles.json).
// Usage: mono BraberexManagementService.exe [settings.json]   (Ctrl-C stops it)
using System;
using System.IO;
using System.ServiceModel;
using System.Threading;

namespace BraberexManagementService
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            string settingsPath = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "profiles.json");
            var settings = Settings.Load(settingsPath);
            var address = new Uri(settings.Address);
            if (!address.IsLoopback)
            {
                Console.Error.WriteLine("The stand-in listens on loopback only: " + address);
                return 1;
            }
            var binding = new BasicHttpBinding { HostNameComparisonMode = HostNameComparisonMode.Exact, MaxReceivedMessageSize = 6553600 };
            using (var host = new ServiceHost(new ProfilesService(settings)))
            {
                host.AddServiceEndpoint(typeof(IProfiles), binding, address);
                host.Description.Behaviors.Add(new FaultWithExceptionText());
                host.Open();
                Console.WriteLine("Braberex management service stand-in listening on " + address);
                var stop = new ManualResetEvent(false);
                Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
                stop.WaitOne();
                host.Close();
            }
            return 0;
        }
    }
}
