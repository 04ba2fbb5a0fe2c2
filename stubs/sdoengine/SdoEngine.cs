// Stands in for Sage 50's Sage Data Objects (COM server "SDOEngine.27", created by 002's SdoHelper through
// CreateObject and used late-bound), which cannot be had here. A small working replacement over the Sage stand-in
// data: the tables of schema sage in an ODBC data source (the workspace's "data path" names the DSN). Only the
// members 002 calls: Register, Workspaces.Add, Workspace.Connect/Disconnect/CreateObject, records (MoveFirst,
// MoveNext, Fields.Item(name).Value) and a sales record's aged balances.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Runtime.InteropServices;

namespace SageDataObjects
{
    [ProgId("SDOEngine.27")]
    public class SDOEngine
    {
        public Workspaces Workspaces { get; } = new Workspaces();
        public SDOError LastError { get; } = new SDOError();

        /// <summary>Registers the calling program with its serial number and activation key. No key is valid
        /// here (none is made): the registration is refused and the engine goes on unregistered.</summary>
        public bool Register(string serialNumber, string activationKey, string applicationName, string companyName, int version)
        {
            LastError.Code = 2;
            LastError.Text = "The SDO serial number and activation key are not valid.";
            return false;
        }
    }

    public class SDOError
    {
        public int Code { get; set; }
        public string Text { get; set; } = "";
    }

    public class Workspaces
    {
        private readonly Dictionary<string, Workspace> _items = new Dictionary<string, Workspace>(StringComparer.OrdinalIgnoreCase);

        public Workspace Add(string name)
        {
            var ws = new Workspace(name);
            _items[name] = ws;
            return ws;
        }

        public Workspace Item(string name) => _items[name];
    }

    public class Workspace
    {
        internal OdbcConnection Connection;

        public Workspace(string name) { Name = name; }

        public string Name { get; }

        /// <summary>Whether Sage's own dialogs may show (none here).</summary>
        public bool ui { get; set; } = true;

        /// <summary>Connects to the company data at dataPath (here: the ODBC data source of the Sage data).</summary>
        public bool Connect(string dataPath, string userName, string password, string uniqueName)
        {
            Disconnect();
            var connection = new OdbcConnection("DSN=" + dataPath + ";UID=" + userName + ";PWD=" + password);
            connection.Open();
            Connection = connection;
            return true;
        }

        public void Disconnect()
        {
            Connection?.Dispose();
            Connection = null;
        }

        /// <summary>A record object of the connected company: SalesRecord, SetupData, CurrencyData, InvoiceRecord, InvoiceItem.</summary>
        public object CreateObject(string name)
        {
            if (Connection == null) throw new InvalidOperationException("The workspace is not connected.");
            switch (name.ToUpperInvariant())
            {
                case "SALESRECORD": return new SalesRecord(this);
                case "SETUPDATA": return new SageRecord(this, "sage.setup", "1");
                case "CURRENCYDATA": return new SageRecord(this, "sage.currency", "number");
                case "INVOICERECORD": return new SageRecord(this, "sage.invoice", "invoice_number");
                case "INVOICEITEM": return new SageRecord(this, "sage.invoice_item", "invoice_number, item_number");
                default: throw new ArgumentException("Unknown SDO object: " + name);
            }
        }
    }

    /// <summary>A Sage record set: the rows of one table in key order, one current.</summary>
    public class SageRecord
    {
        protected readonly Workspace Workspace;
        private readonly DataTable _rows = new DataTable();
        private int _position;

        public SageRecord(Workspace workspace, string table, string orderBy)
        {
            Workspace = workspace;
            using (var command = new OdbcCommand("select * from " + table + " order by " + orderBy, workspace.Connection))
            using (var adapter = new OdbcDataAdapter(command))
                adapter.Fill(_rows);
            Fields = new Fields(this);
        }

        public Fields Fields { get; }
        public int Count => _rows.Rows.Count;

        internal object Value(string name)
        {
            if (_position >= _rows.Rows.Count) throw new InvalidOperationException("No current record.");
            object value = _rows.Rows[_position][name.ToLowerInvariant()];
            return value is DBNull ? null : value;
        }

        public bool MoveFirst() { _position = 0; return _rows.Rows.Count > 0; }
        public bool MoveNext() { if (_position + 1 >= _rows.Rows.Count) return false; _position++; return true; }
        public bool MoveLast() { _position = Math.Max(0, _rows.Rows.Count - 1); return _rows.Rows.Count > 0; }
        public bool IsEOF() => _position >= _rows.Rows.Count;
    }

    public class Fields
    {
        private readonly SageRecord _record;
        internal Fields(SageRecord record) { _record = record; }
        public Field Item(string name) => new Field(_record, name);
    }

    public class Field
    {
        private readonly SageRecord _record;
        internal Field(SageRecord record, string name) { _record = record; Name = name; }
        public string Name { get; }
        public object Value => _record.Value(Name);
    }

    /// <summary>The customer accounts (sales ledger), each with its aged balances.</summary>
    public class SalesRecord : SageRecord
    {
        public SalesRecord(Workspace workspace) : base(workspace, "sage.sales_ledger", "account_ref") { }

        public AgedBalances GetAgedBalances() => new AgedBalances(Workspace, (string)Fields.Item("ACCOUNT_REF").Value);
    }

    /// <summary>
    /// The balance of one account split by age: the outstanding amounts of its transactions (sage.audit_header:
    /// invoices SI count up, credits SC, receipts SR and payments on account SA count down) aged at the balance date
    /// by transaction date (mode 0) or due date (mode 1): current under 30 days, periods 1-3 for each further 30 days,
    /// older from 120 days; transactions after the balance date are future, in the total only when included.
    /// Receipts and payments dated after the payment date are left out. Enumerating gives periods 1 to 3.
    /// </summary>
    public class AgedBalances : IEnumerable
    {
        private readonly Workspace _workspace;
        private readonly string _account;
        private DateTime _balanceDate = DateTime.Today, _paymentDate = DateTime.MaxValue;
        private int _mode, _includeFuture;
        private readonly decimal[] _periods = new decimal[3];

        internal AgedBalances(Workspace workspace, string account) { _workspace = workspace; _account = account; }

        public void SetAgedBalanceDate(DateTime date) { _balanceDate = date; }
        public void SetIncludePaymentDate(DateTime date) { _paymentDate = date; }
        public void SetAgedMode(int mode) { _mode = mode; }
        public void SetIncludeFuture(int include) { _includeFuture = include; }

        public decimal GetCurrentBalance { get; private set; }
        public decimal GetFutureBalance { get; private set; }
        public decimal GetOlderBalance { get; private set; }
        public decimal GetTotalBalance { get; private set; }

        public bool Calculate()
        {
            GetCurrentBalance = GetFutureBalance = GetOlderBalance = GetTotalBalance = 0;
            Array.Clear(_periods, 0, _periods.Length);
            using (var command = new OdbcCommand("select type, date, due_date, outstanding from sage.audit_header where account_ref = ? and outstanding <> 0", _workspace.Connection))
            {
                command.Parameters.AddWithValue("@account", _account);
                using (var reader = command.ExecuteReader())
                    while (reader.Read())
                    {
                        string type = reader.GetString(0).Trim().ToUpperInvariant();
                        DateTime date = reader.GetDateTime(1);
                        DateTime ageDate = _mode == 1 && !reader.IsDBNull(2) ? reader.GetDateTime(2) : date;
                        decimal amount = Convert.ToDecimal(reader.GetValue(3));
                        bool payment = type == "SR" || type == "SA";
                        if (payment && date.Date > _paymentDate.Date) continue;
                        if (payment || type == "SC") amount = -amount;
                        int days = (_balanceDate.Date - ageDate.Date).Days;
                        if (days < 0) { GetFutureBalance += amount; if (_includeFuture == 0) continue; }
                        else if (days < 30) GetCurrentBalance += amount;
                        else if (days < 120) _periods[days / 30 - 1] += amount;
                        else GetOlderBalance += amount;
                        GetTotalBalance += amount;
                    }
            }
            return true;
        }

        public IEnumerator GetEnumerator() => _periods.GetEnumerator();
    }
}
