// Stands in for the Sage 50 order connector (COM server "AcsSop.L50Sop", created by 002 through CreateObject and
// used late-bound), which cannot be had here. A small working replacement over the Sage stand-in data, the tables
// of schema sage in the ODBC data source the data path names: customer accounts (sales_ledger), stock records
// (stock) and sales orders with their items (sales_order, sales_order_item). A field is a column of the record's
// table (by its Sage name), read as the column's value (an empty one as Nothing); a field that is not one is refused
// with ErrorMessage set, as every failed call is.
// Only the members 002 calls.
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;

namespace AcsSop
{
    [ProgId("AcsSop.L50Sop")]
    public class L50Sop
    {
        private OdbcConnection _connection;
        private string _customer, _product;
        private Dictionary<string, string> _order;
        private List<Dictionary<string, string>> _lines;

        public string ErrorMessage { get; private set; } = "";
        public int OrderNumber { get; private set; }

        public bool ConnectToData(string dataPath, string userName, string password)
        {
            return Try(() =>
            {
                _connection?.Dispose();
                _connection = new OdbcConnection("DSN=" + dataPath + ";UID=" + userName + ";PWD=" + password);
                _connection.Open();
            });
        }

        // Customers (sales ledger accounts): GetCustomer/AddCustomer select the account the field calls act on.
        public bool GetCustomer(string accountRef) => Select("sales_ledger", "account_ref", accountRef, ref _customer);
        public bool AddCustomer(string accountRef, string name) => Add("sales_ledger", "account_ref", accountRef, "name", name, ref _customer);
        public object GetCustomerField(string field) => GetField("sales_ledger", "account_ref", _customer, field);
        public bool PutCustomerField(string field, object value) => PutField("sales_ledger", "account_ref", _customer, field, value);

        /// <summary>Whether the company's Sage has the Foreign Trader module on (sage.setup.foreign_trader = 1).</summary>
        public bool ForeignTrader => Convert.ToInt32(Scalar("select coalesce(max(foreign_trader), 0) from sage.setup", null), CultureInfo.InvariantCulture) == 1;

        // Products (stock records).
        public bool GetProduct(string stockCode) => Select("stock", "stock_code", stockCode, ref _product);
        public bool AddProduct(string stockCode, string description) => Add("stock", "stock_code", stockCode, "description", description, ref _product);
        public object GetProductField(string field) => GetField("stock", "stock_code", _product, field);
        public bool PutProductField(string field, object value) => PutField("stock", "stock_code", _product, field, value);

        // Sales orders: a new order for an account, its header fields, its lines, then written as one.
        public bool StartNewOrder(string accountRef, string orderType)
        {
            _order = null;
            if (!GetCustomer(accountRef)) return false;
            _order = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase) { ["ACCOUNT_REF"] = accountRef, ["ORDER_TYPE"] = orderType };
            _lines = new List<Dictionary<string, string>>();
            return true;
        }

        public bool AddHeaderField(string field, object value) => Stage(_order, "sales_order", field, value);

        public bool StartNewProductLine(string productRef, object quantity)
        {
            if (_order == null) return Fail("No order has been started.");
            if (productRef != "M" && productRef != "S1" && productRef != "S2" && productRef != "S3" && !Exists("stock", "stock_code", productRef))
                return Fail("Product " + productRef + " does not exist.");
            _lines.Add(new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase) { ["STOCK_CODE"] = productRef, ["QTY_ORDER"] = Text(quantity) });
            return true;
        }

        public bool AddLineField(string field, object value) =>
            _lines == null || _lines.Count == 0 ? Fail("No order line has been started.") : Stage(_lines.Last(), "sales_order_item", field, value);

        public bool WriteOrder()
        {
            if (_order == null) return Fail("No order has been started.");
            return Try(() =>
            {
                using (var transaction = _connection.BeginTransaction())
                {
                    int number = Convert.ToInt32(Scalar("select coalesce(max(order_number), 0) + 1 from sage.sales_order", transaction));
                    _order["ORDER_NUMBER"] = number.ToString(CultureInfo.InvariantCulture);
                    Insert("sales_order", _order, transaction);
                    int item = 0;
                    foreach (var line in _lines)
                    {
                        line["ORDER_NUMBER"] = _order["ORDER_NUMBER"];
                        line["ITEM_NUMBER"] = (++item).ToString(CultureInfo.InvariantCulture);
                        Insert("sales_order_item", line, transaction);
                    }
                    transaction.Commit();
                    OrderNumber = number;
                }
                _order = null;
                _lines = null;
            });
        }

        private bool Select(string table, string key, string value, ref string selected)
        {
            bool found = false;
            if (!Try(() => found = Exists(table, key, value))) return false;
            if (!found) return Fail("Record " + value + " not found.");
            selected = value;
            return true;
        }

        private bool Add(string table, string key, string value, string nameColumn, string name, ref string selected)
        {
            bool found = false;
            if (!Try(() => found = Exists(table, key, value))) return false;
            if (found) return Fail("Record " + value + " already exists.");
            if (!Try(() => Insert(table, new Dictionary<string, string> { [key] = value, [nameColumn] = name }, null))) return false;
            selected = value;
            return true;
        }

        private object GetField(string table, string key, string selected, string field)
        {
            if (selected == null) { Fail("No record is selected."); return null; }
            object value = null;
            if (!Try(() => value = Scalar("select \"" + Column(table, field).Name + "\" from sage." + table + " where " + key + " = ?", null, selected))) return null;
            return value is DBNull ? null : value;
        }

        private bool PutField(string table, string key, string selected, string field, object value)
        {
            if (selected == null) return Fail("No record is selected.");
            return Try(() =>
            {
                var column = Column(table, field);
                Scalar("update sage." + table + " set \"" + column.Name + "\" = cast(nullif(?, '') as " + column.Type + ") where " + key + " = ?", null, Text(value), selected);
            });
        }

        private bool Stage(Dictionary<string, string> record, string table, string field, object value)
        {
            if (record == null) return Fail("No order has been started.");
            return Try(() => { Column(table, field); record[field] = Text(value); });
        }

        private bool Exists(string table, string key, string value) =>
            Convert.ToInt32(Scalar("select count(*) from sage." + table + " where " + key + " = ?", null, value)) > 0;

        private void Insert(string table, Dictionary<string, string> fields, OdbcTransaction transaction)
        {
            var columns = fields.Keys.Select(f => Column(table, f, transaction)).ToList();
            Scalar("insert into sage." + table + " (" + string.Join(", ", columns.Select(c => "\"" + c.Name + "\"")) + ") values (" +
                   string.Join(", ", columns.Select(c => "cast(nullif(?, '') as " + c.Type + ")")) + ")", transaction, fields.Values.ToArray());
        }

        /// <summary>The column of a Sage field (its name in lower case) and its type; a name that is none throws.</summary>
        private (string Name, string Type) Column(string table, string field, OdbcTransaction transaction = null)
        {
            string name = (field ?? "").ToLowerInvariant();
            object type = Scalar("select data_type from information_schema.columns where table_schema = 'sage' and table_name = ? and column_name = ?", transaction, table, name);
            if (type == null || type is DBNull) throw new ArgumentException("Field " + field + " is not a field of " + table + ".");
            return (name, (string)type);
        }

        private object Scalar(string sql, OdbcTransaction transaction, params object[] args)
        {
            if (_connection == null) throw new InvalidOperationException("Not connected to Sage data.");
            using (var command = new OdbcCommand(sql, _connection, transaction))
            {
                foreach (var arg in args) command.Parameters.AddWithValue("@p", (object)arg ?? DBNull.Value);
                return command.ExecuteScalar();
            }
        }

        private static string Text(object value) =>
            value == null || value is DBNull ? "" : Convert.ToString(value, CultureInfo.InvariantCulture);

        private bool Try(Action action)
        {
            try { action(); ErrorMessage = ""; return true; }
            catch (Exception ex) { return Fail(ex.Message); }
        }

        private bool Fail(string message) { ErrorMessage = message; return false; }
    }
}
