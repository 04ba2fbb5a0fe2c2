// Gap: COM servers that 026 connects to by ProgId and that exist nowhere in the suite, written from their callers.
// There is no COM here: the PowerBuilder stand-in creates the class whose ProgId attribute fits.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;

namespace WeldaVan.VersionSpecific.ComServers
{
    /// <summary>EvtaRo.Object: starts a program for the application object.</summary>
    [ProgId("EvtaRo.Object")]
    internal class EvtaRoObject
    {
        public EvtaRoObject() { }

        /// <summary>Starts the program with its parameters; 1 when started, -1 when it cannot be.</summary>
        public int startprocess(string application, string parameters = "")
        {
            try { using (Process.Start(new ProcessStartInfo(application, parameters ?? "") { UseShellExecute = false })) return 1; }
            catch (Exception) { return -1; }
        }
    }

    /// <summary>PSCRMSystemControl.Object: the machine's network identity and URL encoding.</summary>
    [ProgId("PSCRMSystemControl.Object")]
    internal class SystemControlObject
    {
        public SystemControlObject() { }

        /// <summary>The physical address of the first working network interface (not loopback), as hex.</summary>
        public string getsystemcontrolobjectid()
        {
            var nic = NetworkInterface.GetAllNetworkInterfaces()
                .Where(n => n.NetworkInterfaceType != NetworkInterfaceType.Loopback && n.GetPhysicalAddress().GetAddressBytes().Length > 0)
                .OrderByDescending(n => n.OperationalStatus == OperationalStatus.Up).FirstOrDefault();
            return nic == null ? "" : nic.GetPhysicalAddress().ToString();
        }

        public string encodeurl(string value) { return Uri.EscapeDataString(value ?? ""); }
    }

    /// <summary>PSCRMMailMerge2000.Object: the id of this machine's board (read by the licence code).</summary>
    [ProgId("PSCRMMailMerge2000.Object")]
    internal class MailMergeObject
    {
        public MailMergeObject() { }

        /// <summary>The board serial number when the system lets it be read, else the machine id.</summary>
        public string getmailmergeobjectid()
        {
            foreach (var f in new[] { "/sys/class/dmi/id/board_serial", "/sys/class/dmi/id/product_uuid", "/etc/machine-id" })
                try { if (File.Exists(f)) { var v = File.ReadAllText(f).Trim(); if (v.Length > 0) return v; } } catch (Exception) { }
            return "";
        }
    }

    /// <summary>PSHostedVerification.VerificationManager: the hosted-server licence verification. No hosted server
    /// can be had, so it always refuses (its answer never matches the local check).</summary>
    [ProgId("PSHostedVerification.VerificationManager")]
    internal class VerificationManager
    {
        public VerificationManager() { }
        public string verify(string value) { return ""; }
    }
}
