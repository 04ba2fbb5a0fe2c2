// Stand-in for Exchequer's COM toolkit (Enterprise04, ENTTOOLK.EXE): the toolkit object. OpenToolkit opens the company
// data directory (Configuration.DataDirectory) whose JSON files hold the records (see Records.cs); system setup
// (currencies, VAT rates, periods, decimals) is the file system.json there.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Newtonsoft.Json;

namespace Enterprise04
{
    public interface IToolkit
    {
        int OpenToolkit();
        int CloseToolkit();
        TToolkitStatus Status { get; }
        string LastErrorString { get; }
        string Version { get; }
        IConfiguration Configuration { get; }
        ISystemSetup SystemSetup { get; }
        IFunctions Functions { get; }
        IAccount10 Customer { get; }
        IAccount10 Supplier { get; }
        IStock7 Stock { get; }
        ITransaction10 Transaction { get; }
        ICCDept3 CostCentre { get; }
        ICCDept3 Department { get; }
        IGeneralLedger3 GeneralLedger { get; }
        ILocation2 Location { get; }
        IJobCosting JobCosting { get; }
    }

    public interface IToolkit3 : IToolkit { }

    [ProgId("Enterprise04.Toolkit")]
    public class Toolkit : IToolkit3
    {
        readonly IConfiguration configuration = new IConfiguration();
        string directory;
        ISystemSetup setup;
        DataFile<IAccount10> customers, suppliers;
        DataFile<IStock7> stock;
        DataFile<ITransaction10> transactions;
        DataFile<ICCDept3> costCentres, departments;
        DataFile<IGeneralLedger3> ledger;
        DataFile<ILocation2> locations;
        DataFile<IJob7> jobs;
        DataFile<IJobAnalysis3> analyses;
        DataFile<IJobType2> jobTypes;

        public TToolkitStatus Status { get; private set; }
        public string LastErrorString { get; internal set; } = "";
        /// <summary>
        /// This always returns the same fixed text, whereas the real toolkit reports the version of
        /// the toolkit that is installed.
        /// </summary>
        public string Version { get { return "v8.00 (stand-in)"; } }
        public IConfiguration Configuration { get { return configuration; } }
        public IFunctions Functions { get { return new IFunctions(this); } }

        /// <summary>0 when the data directory's files are open, -4 for an invalid data directory, -2 when already open.</summary>
        public int OpenToolkit()
        {
            if (Status == TToolkitStatus.tkStatusOpen) { LastErrorString = "Toolkit already open"; return -2; }
            directory = configuration.DataDirectory;
            if (string.IsNullOrWhiteSpace(directory) || !Directory.Exists(directory))
            {
                LastErrorString = "Invalid Data Directory: " + directory;
                return -4;
            }
            string sys = Path.Combine(directory, "system.json");
            setup = File.Exists(sys) ? JsonConvert.DeserializeObject<ISystemSetup>(File.ReadAllText(sys)) : new ISystemSetup();
            setup.toolkit = this;
            customers = new DataFile<IAccount10>(directory, "customers");
            suppliers = new DataFile<IAccount10>(directory, "suppliers");
            stock = new DataFile<IStock7>(directory, "stock");
            transactions = new DataFile<ITransaction10>(directory, "transactions");
            costCentres = new DataFile<ICCDept3>(directory, "costcentres");
            departments = new DataFile<ICCDept3>(directory, "departments");
            ledger = new DataFile<IGeneralLedger3>(directory, "generalledger");
            locations = new DataFile<ILocation2>(directory, "locations");
            jobs = new DataFile<IJob7>(directory, "jobs");
            analyses = new DataFile<IJobAnalysis3>(directory, "jobanalyses");
            jobTypes = new DataFile<IJobType2>(directory, "jobtypes");
            cursors.Clear();
            Status = TToolkitStatus.tkStatusOpen;
            LastErrorString = "";
            return 0;
        }

        /// <summary>
        /// This only marks the toolkit closed. The loaded data files and the shared cursors stay in
        /// memory until the next OpenToolkit reloads them, whereas the real toolkit closes the
        /// company's data files here.
        /// </summary>
        public int CloseToolkit()
        {
            Status = TToolkitStatus.tkStatusClosed;
            return 0;
        }

        internal void RequireOpen()
        {
            if (Status != TToolkitStatus.tkStatusOpen) throw new COMException("The toolkit is not open");
        }

        readonly Dictionary<string, Record> cursors = new Dictionary<string, Record>();

        T Cursor<T>(DataFile<T> file) where T : Record, new()
        {
            RequireOpen();
            var c = new T();
            c.rows = file.Rows; c.toolkit = this; c.persist = file.Write; c.refresh = file.Refresh;
            return c;
        }

        /// <summary>The toolkit's one object of a kind (Customer, Stock ...), as the COM toolkit hands out.</summary>
        T Shared<T>(string name, DataFile<T> file) where T : Record, new()
        {
            RequireOpen();
            Record c;
            if (!cursors.TryGetValue(name, out c)) { c = Cursor(file); cursors[name] = c; }
            return (T)c;
        }

        public ISystemSetup SystemSetup { get { RequireOpen(); return setup; } }
        public IAccount10 Customer { get { var c = Shared("customer", customers); c.Ledger = "C"; return c; } }
        public IAccount10 Supplier { get { var c = Shared("supplier", suppliers); c.Ledger = "S"; return c; } }
        public IStock7 Stock { get { return Shared("stock", stock); } }
        public ITransaction10 Transaction { get { return Shared("transaction", transactions); } }
        public ICCDept3 CostCentre { get { return Shared("costcentre", costCentres); } }
        public ICCDept3 Department { get { return Shared("department", departments); } }
        public IGeneralLedger3 GeneralLedger { get { return Shared("generalledger", ledger); } }
        public ILocation2 Location { get { return Shared("location", locations); } }
        public IJobCosting JobCosting { get { RequireOpen(); return new IJobCosting(this); } }

        internal IJob7 Jobs { get { return Shared("job", jobs); } }
        internal IJobAnalysis3 JobAnalyses { get { return Shared("jobanalysis", analyses); } }
        internal IJobType2 JobTypes { get { return Shared("jobtype", jobTypes); } }

        internal IAccount10 FindAccount(string code, bool supplier)
        {
            var file = supplier ? suppliers : customers;
            file.Refresh();
            var row = file.Rows.FirstOrDefault(a => Record.CompareKeys(a.acCode, code) == 0);
            if (row == null) return null;
            var c = Cursor(file);
            c.Ledger = supplier ? "S" : "C";
            c.GetEqual(code);
            return c;
        }

        internal IStock7 FindStock(string code)
        {
            stock.Refresh();
            if (string.IsNullOrWhiteSpace(code) || !stock.Rows.Any(s => Record.CompareKeys(s.stCode, code) == 0)) return null;
            var c = Cursor(stock);
            c.GetEqual(code);
            return c;
        }

        internal IEnumerable<ITransaction10> Transactions { get { transactions.Refresh(); return transactions.Rows; } }
        internal void WriteStock() { stock.Write(); }
    }

    /// <summary>The creatable class of the toolkit (the COM coclass).</summary>
    public class ToolkitClass : Toolkit { }

    public class IConfiguration
    {
        public string DataDirectory { get; set; } = "";
    }

    public class IJobCosting
    {
        readonly Toolkit toolkit;
        internal IJobCosting(Toolkit toolkit) { this.toolkit = toolkit; }
        public IJob7 Job { get { return toolkit.Jobs; } }
        public IJobAnalysis3 JobAnalysis { get { return toolkit.JobAnalyses; } }
        public IJobType2 JobType { get { return toolkit.JobTypes; } }
    }

    /// <summary>The company's system setup (system.json in the data directory).</summary>
    public class ISystemSetup
    {
        [JsonIgnore] internal Toolkit toolkit;
        public int ssCurrentPeriod { get; set; } = 1;
        public int ssCurrentYear { get; set; } = 2026;
        public int ssQtyDecimals { get; set; } = 2;
        public int ssSalesDecimals { get; set; } = 2;
        public int ssCostDecimals { get; set; } = 2;
        public bool ssUseLocations { get; set; }
        public bool ssUseCCDept { get; set; }
        public bool ssUseIntrastat { get; set; }
        public bool ssProtectYourRef { get; set; }
        public TEnterpriseCurrencyVersion ssCurrencyVersion { get; set; } = TEnterpriseCurrencyVersion.ciVersionNonMC;
        /// <summary>Currencies by number (0 = none, 1 = the base currency).</summary>
        public List<ISystemSetupCurrency> Currencies { get; set; } = new List<ISystemSetupCurrency>();
        public List<ISystemSetupVAT> VATRates { get; set; } = new List<ISystemSetupVAT>();
        public List<ICountryDetails> Countries { get; set; } = new List<ICountryDetails>();
        public string ssCompanyCountryCode { get; set; } = "044";

        public int ssMaxCurrency { get { return Currencies.Count == 0 ? 0 : Currencies.Count - 1; } }

        /// <summary>
        /// This does nothing here: system.json is read only once, in OpenToolkit, so later changes
        /// to it are not seen until the toolkit is opened again. In the real toolkit, Refresh reads
        /// the company's setup again.
        /// </summary>
        public int Refresh() { return 0; }

        public ISystemSetupCurrency ssCurrency(int number)
        {
            return number >= 0 && number < Currencies.Count ? Currencies[number] : new ISystemSetupCurrency();
        }

        public ISystemSetupVAT ssVATRates(object code)
        {
            string c = Convert.ToString(code, CultureInfo.InvariantCulture);
            return VATRates.FirstOrDefault(v => string.Equals(v.svCode, c, StringComparison.OrdinalIgnoreCase)) ?? new ISystemSetupVAT { svCode = c };
        }

        public ICountryList ssCountryList { get { return new ICountryList(Countries); } }
    }

    public class ISystemSetupCurrency
    {
        public string scSymbol { get; set; } = "";
        public string scDesc { get; set; } = "";
        public double scCompanyRate { get; set; } = 1;
        public double scDailyRate { get; set; } = 1;
        public bool scTriInvert { get; set; }
    }

    public class ISystemSetupVAT
    {
        public string svCode { get; set; } = "";
        public string svDesc { get; set; } = "";
        public double svRate { get; set; }
    }

    /// <summary>The country list; IndexOf finds a code (column 0) or a name (column 1), -1 when absent.</summary>
    public class ICountryList
    {
        readonly List<ICountryDetails> countries;
        internal ICountryList(List<ICountryDetails> countries) { this.countries = countries; }

        public int IndexOf(int column, string value)
        {
            string v = (value ?? "").Trim();
            return countries.FindIndex(c => string.Equals(column == 0 ? c.cdCode2 : c.cdName, v, StringComparison.OrdinalIgnoreCase));
        }

        public ICountryDetails clCountry(int index)
        {
            return index >= 0 && index < countries.Count ? countries[index] : null;
        }
    }

    /// <summary>The toolkit's functions: dates and currency conversion by the setup's rates.</summary>
    public class IFunctions
    {
        readonly Toolkit toolkit;
        internal IFunctions(Toolkit toolkit) { this.toolkit = toolkit; }

        /// <summary>
        /// Formats an Exchequer date (yyyymmdd) with a picture of yyyy/yy, mm, dd; a blank or invalid date gives ""
        /// (the callers test the result with IsDate).
        /// </summary>
        public string entFormatDate(string exchequerDate, string format)
        {
            DateTime d;
            if (!DateTime.TryParseExact((exchequerDate ?? "").Trim(), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out d)) return "";
            string f = format ?? "";
            string result = "";
            for (int i = 0; i < f.Length;)
            {
                string rest = f.Substring(i).ToLowerInvariant();
                if (rest.StartsWith("yyyy")) { result += d.Year.ToString("D4"); i += 4; }
                else if (rest.StartsWith("yy")) { result += (d.Year % 100).ToString("D2"); i += 2; }
                else if (rest.StartsWith("mm")) { result += d.Month.ToString("D2"); i += 2; }
                else if (rest.StartsWith("dd")) { result += d.Day.ToString("D2"); i += 2; }
                else { result += f[i]; i++; }
            }
            return result;
        }

        double Rate(int currency, bool daily)
        {
            var c = toolkit.SystemSetup.ssCurrency(currency);
            double r = daily ? c.scDailyRate : c.scCompanyRate;
            return r == 0 ? 1 : r;
        }

        /// <summary>Converts between currencies through the base currency (rates are units of the currency per base unit).</summary>
        public double entConvertAmount(double amount, int fromCurrency, int toCurrency, bool useDailyRate)
        {
            return Math.Round(amount / Rate(fromCurrency, useDailyRate) * Rate(toCurrency, useDailyRate), 2, MidpointRounding.AwayFromZero);
        }

        /// <summary>Converts an amount to (or from) the base currency with the transaction's own rates.</summary>
        public double entConvertAmountWithRates(double amount, bool toBase, int currency, double companyRate, double dailyRate)
        {
            double rate = companyRate != 0 ? companyRate : dailyRate != 0 ? dailyRate : Rate(currency, false);
            return Math.Round(toBase ? amount / rate : amount * rate, 2, MidpointRounding.AwayFromZero);
        }
    }
}
