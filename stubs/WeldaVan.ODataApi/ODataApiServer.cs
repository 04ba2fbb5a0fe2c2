// Stands in for the CRM's hosted OData API (https://api-batch-v1.<domain>/), which cannot be had here.
// A small working replacement: JSON over HTTP on loopback (HttpListener), backed by the CRM database
// through ODBC. Entity sets map to tables (property names = column names, matched without case):
//   GET   <Set>[?$filter=a eq 'x' and (b eq 1 or c ne 2)&$select=a,b&$orderby=a&$top=n]  -> {"value":[rows]}
//   GET   <Set>(<key>) / <Set>(k1=v1,k2=v2)                                   -> {"value":[row]}
//   POST  <Set>  body {..}                                                     -> the inserted row
//   PATCH <Set>(<key>)  body {..}                                              -> the updated row
//   GET   SystemOptions/GetSystemOption(option='X',operatingCompany='UK',userCode='') -> {"value":"..."}
//   GET   <Set>...?$expand=Nav($expand=...;$select=...;$filter=...;$orderby=...)  (the Navigations below)
//   GET   Quotes(<id>)/GetExpectedLedger(), POST ProductItems/GetPrices()  (SQL functions of 097_integration_odata.sql)
// Later parts add their entity sets to EntitySets.
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace WeldaVan.ODataApi
{
    public sealed class ODataApiServer : IDisposable
    {
        /// <summary>Entity set -> (table, key columns).</summary>
        public static readonly Dictionary<string, (string Table, string[] Keys)> EntitySets =
            new Dictionary<string, (string, string[])>(StringComparer.OrdinalIgnoreCase)
            {
                { "SystemExtensions", ("dba.system_extensions", new[] { "extensionid" }) },
                { "SystemOptions", ("dba.options", new[] { "option" }) },
                { "SystemOptionByOperatingCompanies", ("dba.systemoptionbyoperatingcompanies", new[] { "optionid", "operatingcompanycode" }) },
                { "AutomationSchedules", ("dba.automationschedules", new[] { "scheduleid" }) },
                { "AutomationScheduleRuns", ("dba.automationscheduleruns", new[] { "schedulerunid" }) },
                { "AutomationMessages", ("dba.automationmessages", new[] { "messageid" }) },
                { "AutomationScheduleSettings", ("dba.automationschedulesettings", new[] { "scheduleid", "section", "name" }) },
                { "ProductItems", ("dba.productitems", new[] { "operatingcompanycode", "productitemid" }) },
                { "SalesLedgers", ("dba.salesledgers", new[] { "operatingcompanycode", "salesledgerid" }) },
                { "Quotes", ("dba.quotes", new[] { "quoteid" }) },
                { "QuoteLines", ("dba.quotelines", new[] { "lineid" }) },
                { "PaymentReceipts", ("dba.paymentreceipts", new[] { "paymentid" }) },
                { "PaymentTypeCurrencies", ("dba.paymenttypecurrencies", new[] { "typecode", "operatingcompanycode", "currencycode" }) },
                { "ForeignCurrencies", ("dba.foreigncurrencies", new[] { "operatingcompanycode", "currencycode" }) },
                { "HomeCurrencies", ("dba.homecurrencies", new[] { "operatingcompanycode" }) },
                { "Countries", ("dba.countries", new[] { "countrycode" }) },
            };

        /// <summary>$expand: "table/Property" -> (related table, this row's columns, the related columns, a collection?).</summary>
        public static readonly Dictionary<string, (string Table, string[] From, string[] To, bool Many)> Navigations =
            new Dictionary<string, (string, string[], string[], bool)>(StringComparer.OrdinalIgnoreCase)
            {
                { "dba.quotes/Contact", ("dba.contacts", new[] { "contactid" }, new[] { "contactid" }, false) },
                { "dba.quotes/Division", ("dba.divisions", new[] { "divisionid" }, new[] { "divisionid" }, false) },
                { "dba.quotes/ForeignCurrency", ("dba.currencies", new[] { "operatingcompanycode", "currencycode" }, new[] { "operatingcompanycode", "currencycode" }, false) },
                { "dba.quotes/QuoteLines", ("dba.quotelines", new[] { "quoteid" }, new[] { "quoteid" }, true) },
                { "dba.contacts/Address", ("dba.addresses", new[] { "addressid" }, new[] { "addressid" }, false) },
                { "dba.divisions/Address", ("dba.addresses", new[] { "addressid" }, new[] { "addressid" }, false) },
                { "dba.salesledgers/Currency", ("dba.currencies", new[] { "operatingcompanycode", "currencycode" }, new[] { "operatingcompanycode", "currencycode" }, false) },
                { "dba.quotelines/ProductItem", ("dba.productitems", new[] { "operatingcompanycode", "productitemid" }, new[] { "operatingcompanycode", "productitemid" }, false) },
            };

        private readonly HttpListener _listener = new HttpListener();
        private readonly string _connectionString;

        /// <summary>The management service stand-in's settings file (profiles.json): the sign-in's tokens, whom WhoAmI names.</summary>
        public string ProfilesFile { get; set; }

        public ODataApiServer(string prefix, string connectionString)
        {
            _connectionString = connectionString;
            _listener.Prefixes.Add(prefix.EndsWith("/") ? prefix : prefix + "/");
        }

        public void Start()
        {
            _listener.Start();
            new Thread(Listen) { IsBackground = true, Name = "ODataApi" }.Start();
        }

        public void Dispose()
        {
            try { _listener.Stop(); _listener.Close(); } catch (ObjectDisposedException) { }
        }

        public static void Main(string[] args)
        {
            string prefix = args.Length > 0 ? args[0] : "http://localhost:8735/";
            string cs = args.Length > 1 ? args[1] : "DSN=WeldaVanCRM;UID=dba;PWD=sql";
            using (var server = new ODataApiServer(prefix, cs) { ProfilesFile = args.Length > 2 ? args[2] : null })
            {
                server.Start();
                Console.WriteLine("OData API stand-in listening on " + prefix);
                Thread.Sleep(Timeout.Infinite);
            }
        }

        private void Listen()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Handle(context));
            }
        }

        private void Handle(HttpListenerContext context)
        {
            // Every success is answered with 200 and a body, including the created entity after
            // POST and the updated one after PATCH. An OData v4 service answers a create with 201
            // Created. It answers a PATCH with 204 No Content unless the client sends Prefer:
            // return=representation.
            int status = 200;
            string body;
            try
            {
                body = Dispatch(context.Request).ToString(Formatting.None);
            }
            catch (KeyNotFoundException ex) { status = 404; body = Error(ex.Message); }
            catch (UnauthorizedAccessException ex) { status = 401; body = Error(ex.Message); }
            catch (Exception ex) { status = 400; body = Error(ex.Message); }
            try
            {
                byte[] bytes = Encoding.UTF8.GetBytes(body);
                context.Response.StatusCode = status;
                context.Response.ContentType = "application/json; charset=utf-8";
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// The error object holds only a message, while the OData JSON error format also requires a
        /// code beside it.
        /// </summary>
        private static string Error(string message) =>
            new JObject { ["error"] = new JObject { ["message"] = message } }.ToString(Formatting.None);

        private JToken Dispatch(HttpListenerRequest request)
        {
            string raw = request.RawUrl;
            string path = raw, query = "";
            int q = raw.IndexOf('?');
            if (q >= 0) { path = raw.Substring(0, q); query = raw.Substring(q + 1); }
            path = Uri.UnescapeDataString(path.TrimStart('/'));

            if (path.Equals("_odata/gp_SystemService.svc/WhoAmI", StringComparison.OrdinalIgnoreCase))
                return WhoAmI(request.Headers["Authorization"]);

            var function = Regex.Match(path, @"^SystemOptions/GetSystemOption\((.*)\)$", RegexOptions.IgnoreCase);
            if (function.Success)
                return new JObject { ["@odata.context"] = "$metadata#Edm.String", ["value"] = GetSystemOption(ParseKeys(function.Groups[1].Value, null)) };

            var expected = Regex.Match(path, @"^Quotes\((.*)\)/GetExpectedLedger\(\)$", RegexOptions.IgnoreCase);
            if (expected.Success)
                return new JObject { ["@odata.context"] = "$metadata#Edm.String", ["value"] = (string)Scalar("select dba.quote_expectedledger(?)", Literal(expected.Groups[1].Value)) };
            if (Regex.IsMatch(path, @"^ProductItems/GetPrices\(\)$", RegexOptions.IgnoreCase) && request.HttpMethod == "POST")
                return GetPrices(ReadBody(request));

            var m = Regex.Match(path, @"^([A-Za-z_]+)(?:\((.*)\))?$");
            if (!m.Success || !EntitySets.TryGetValue(m.Groups[1].Value, out var set))
                throw new KeyNotFoundException("Unknown resource: " + path);
            var keys = m.Groups[2].Success ? ParseKeys(m.Groups[2].Value, set.Keys) : null;

            using (var conn = new OdbcConnection(_connectionString))
            {
                conn.Open();
                switch (request.HttpMethod.ToUpperInvariant())
                {
                    case "GET":
                        var options = ParseQuery(query);
                        // A key in the URL still yields a collection: one row in value, or an
                        // empty value with status 200 when no row has that key. OData returns a
                        // single entity as the object itself and answers a missing key with 404
                        // Not Found.
                        return new JObject { ["@odata.context"] = "$metadata#" + m.Groups[1].Value, ["value"] = Select(conn, set.Table, keys, options) };
                    case "POST":
                        return Insert(conn, set.Table, set.Keys, ReadBody(request));
                    case "PATCH":
                    case "MERGE":
                        if (keys == null) throw new ArgumentException("PATCH needs a key");
                        Update(conn, set.Table, keys, ReadBody(request));
                        var rows = Select(conn, set.Table, keys, new Dictionary<string, string>());
                        if (rows.Count == 0) throw new KeyNotFoundException("No such entity");
                        return rows[0];
                    default:
                        throw new ArgumentException("Method not supported: " + request.HttpMethod);
                }
            }
        }

        /// <summary>The signed-in user and profile of a bearer token (bare or with the clients' "OData:" prefix).</summary>
        private JObject WhoAmI(string authorization)
        {
            string token = (authorization ?? "").StartsWith("Bearer ") ? authorization.Substring(7) : "";
            if (token.StartsWith("OData:")) token = token.Substring(6);
            if (token.Length > 0 && ProfilesFile != null)
                foreach (var contact in JObject.Parse(File.ReadAllText(ProfilesFile))["Contacts"])
                    foreach (var profile in contact["Profiles"])
                        if ((string)profile["Token"] == token)
                            return new JObject { ["Name"] = contact["Name"], ["ProfileName"] = profile["Name"], ["ProfileId"] = profile["Id"], ["ContactId"] = contact["ContNo"] };
            throw new UnauthorizedAccessException("Unknown token");
        }

        private static JObject ReadBody(HttpListenerRequest request)
        {
            using (var reader = new StreamReader(request.InputStream, Encoding.UTF8))
                return JObject.Parse(reader.ReadToEnd());
        }

        private static Dictionary<string, string> ParseQuery(string query)
        {
            var result = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var part in query.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int eq = part.IndexOf('=');
                string name = Uri.UnescapeDataString(eq < 0 ? part : part.Substring(0, eq));
                string value = eq < 0 ? "" : Uri.UnescapeDataString(part.Substring(eq + 1).Replace('+', ' '));
                result[name] = value;
            }
            return result;
        }

        /// <summary>"'A'" or "k1='a',k2=2" -> column/value pairs; a lone value goes to the first key column.</summary>
        private static List<KeyValuePair<string, object>> ParseKeys(string text, string[] keyColumns)
        {
            var result = new List<KeyValuePair<string, object>>();
            foreach (Match item in Regex.Matches(text, @"(?:([A-Za-z_]\w*)\s*=\s*)?('(?:[^']|'')*'|[^,]+)"))
            {
                string name = item.Groups[1].Success ? item.Groups[1].Value : keyColumns[result.Count];
                result.Add(new KeyValuePair<string, object>(name, Literal(item.Groups[2].Value)));
            }
            return result;
        }

        /// <summary>An OData literal: 'text' (quotes doubled, values encoded up to three times by the client), number, true/false, null.</summary>
        private static object Literal(string text)
        {
            text = text.Trim();
            if (text.StartsWith("'") && text.EndsWith("'") && text.Length >= 2)
            {
                string s = text.Substring(1, text.Length - 2).Replace("''", "'");
                for (int i = 0; i < 3 && s.Contains("%"); i++) s = Uri.UnescapeDataString(s);
                return s;
            }
            if (text.Equals("null", StringComparison.OrdinalIgnoreCase)) return DBNull.Value;
            if (text.Equals("true", StringComparison.OrdinalIgnoreCase)) return 1;
            if (text.Equals("false", StringComparison.OrdinalIgnoreCase)) return 0;
            // A number goes to the database as text, which PostgreSQL reads as the compared column's type
            // (flags such as TempAccount are character columns there).
            if (decimal.TryParse(text, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out _)) return text;
            throw new ArgumentException("Not a literal: " + text);
        }

        private static string[] Columns(OdbcConnection conn, string table)
        {
            using (var cmd = new OdbcCommand("select * from " + table + " where 1 = 0", conn))
            using (var reader = cmd.ExecuteReader())
                return Enumerable.Range(0, reader.FieldCount).Select(reader.GetName).ToArray();
        }

        private static string Column(string[] columns, string name) =>
            columns.FirstOrDefault(c => c.Equals(name, StringComparison.OrdinalIgnoreCase))
            ?? throw new ArgumentException("Unknown property: " + name);

        private static string Quote(string column) => "\"" + column + "\"";

        private static JArray Select(OdbcConnection conn, string table, List<KeyValuePair<string, object>> keys, Dictionary<string, string> options)
        {
            string[] columns = Columns(conn, table);
            var where = new List<string>();
            var args = new List<object>();
            foreach (var k in keys ?? new List<KeyValuePair<string, object>>()) { where.Add(Quote(Column(columns, k.Key)) + " = ?"); args.Add(k.Value); }
            if (options.TryGetValue("$filter", out string filter))
            {
                // Comparisons <property> eq|ne|gt|ge|lt|le <literal>, joined by and/or/not and parentheses.
                string condition = Regex.Replace(filter, @"([A-Za-z_]\w*)\s+(eq|ne|gt|ge|lt|le)\s+('(?:[^']|'')*'|[^\s()]+)|\b(and|or|not)\b|([()])|(\S+)", t =>
                {
                    // Any other token gives a 400 here, including a function call such as
                    // contains(Name,'x') or startswith(Name,'x') and an arithmetic operator such
                    // as add. Comparing one property with another also gives a 400, because its
                    // right side fails in Literal. OData defines all of these, and a full service
                    // evaluates them.
                    if (t.Groups[6].Success) throw new ArgumentException("Filter not supported: " + filter);
                    if (!t.Groups[1].Success) return " " + t.Value.ToLowerInvariant() + " ";
                    object value = Literal(t.Groups[3].Value);
                    string col = Quote(Column(columns, t.Groups[1].Value));
                    string op = t.Groups[2].Value.ToLowerInvariant();
                    if (value == DBNull.Value) return col + (op == "ne" ? " is not null" : " is null");
                    args.Add(value);
                    string sign = new Dictionary<string, string> { { "eq", "=" }, { "ne", "<>" }, { "gt", ">" }, { "ge", ">=" }, { "lt", "<" }, { "le", "<=" } }[op];
                    // A text compared for (in)equality matches ignoring case, as the API's SQL Anywhere database compares:
                    // 006's extension lookup asks for the upper-cased id of an extension registered in its class's case.
                    if (t.Groups[3].Value.StartsWith("'") && (op == "eq" || op == "ne")) return "upper(" + col + "::text) " + sign + " upper(?)";
                    return col + " " + sign + " ?";
                }, RegexOptions.IgnoreCase);
                where.Add("(" + condition + ")");
            }
            string select = options.TryGetValue("$select", out string sel)
                ? string.Join(", ", sel.Split(',').Select(s => Quote(Column(columns, s.Trim()))))
                : "*";
            string sql = "select " + select + " from " + table + (where.Count > 0 ? " where " + string.Join(" and ", where) : "");
            if (options.TryGetValue("$orderby", out string order))
                sql += " order by " + string.Join(", ", order.Split(',').Select(o =>
                {
                    var parts = o.Trim().Split(' ');
                    return Quote(Column(columns, parts[0])) + (parts.Length > 1 && parts[1].Equals("desc", StringComparison.OrdinalIgnoreCase) ? " desc" : "");
                }));
            // $skip, $count and $search are stored by ParseQuery but never read here, so they are
            // silently ignored. A request with $skip=10 gets its rows from the first one, where
            // OData would leave out the first ten.
            if (options.TryGetValue("$top", out string top)) sql += " limit " + int.Parse(top);

            var rows = new JArray();
            using (var cmd = new OdbcCommand(sql, conn))
            {
                foreach (var a in args) cmd.Parameters.AddWithValue("@p", a);
                using (var reader = cmd.ExecuteReader())
                    while (reader.Read())
                    {
                        var row = new JObject();
                        for (int i = 0; i < reader.FieldCount; i++)
                            row[reader.GetName(i)] = reader.IsDBNull(i) ? JValue.CreateNull() : JToken.FromObject(reader.GetValue(i));
                        rows.Add(row);
                    }
            }
            if (options.TryGetValue("$expand", out string expand)) Expand(conn, table, rows, expand);
            return rows;
        }

        /// <summary>
        /// Inserts the entity; a key the body leaves out is the table's to give (its default) and is read back.
        /// A body whose key already exists updates that entity (the clients post changed entities again).
        /// </summary>
        private static JObject Insert(OdbcConnection conn, string table, string[] keyColumns, JObject body)
        {
            string[] columns = Columns(conn, table);
            var props = body.Properties().Where(p => !p.Name.StartsWith("@")).ToList();
            JProperty KeyProp(string k) => props.FirstOrDefault(p => p.Name.Equals(k, StringComparison.OrdinalIgnoreCase) && p.Value.Type != JTokenType.Null);
            if (keyColumns.All(k => KeyProp(k) != null))
            {
                var keys = keyColumns.Select(k => new KeyValuePair<string, object>(k, Value(KeyProp(k).Value))).ToList();
                if (Select(conn, table, keys, new Dictionary<string, string>()).Count > 0)
                {
                    var rest = new JObject(props.Where(p => !keyColumns.Any(k => k.Equals(p.Name, StringComparison.OrdinalIgnoreCase))));
                    if (rest.Count > 0) Update(conn, table, keys, rest);
                    return (JObject)Select(conn, table, keys, new Dictionary<string, string>())[0];
                }
            }
            props = props.Where(p => p.Value.Type != JTokenType.Null).ToList();
            string sql = "insert into " + table + " (" + string.Join(", ", props.Select(p => Quote(Column(columns, p.Name)))) +
                         ") values (" + string.Join(", ", props.Select(_ => "?")) + ") returning " + string.Join(", ", keyColumns.Select(k => Quote(Column(columns, k))));
            var inserted = new List<KeyValuePair<string, object>>();
            using (var cmd = new OdbcCommand(sql, conn))
            {
                foreach (var p in props) cmd.Parameters.AddWithValue("@p", Value(p.Value));
                using (var reader = cmd.ExecuteReader())
                {
                    reader.Read();
                    for (int i = 0; i < keyColumns.Length; i++) inserted.Add(new KeyValuePair<string, object>(keyColumns[i], reader.GetValue(i)));
                }
            }
            return (JObject)Select(conn, table, inserted, new Dictionary<string, string>())[0];
        }

        private static void Update(OdbcConnection conn, string table, List<KeyValuePair<string, object>> keys, JObject body)
        {
            string[] columns = Columns(conn, table);
            // The entity's key comes from the URL: key properties in the body are left alone, as are its navigations and
            // the nulls of properties this stand-in does not keep.
            var props = body.Properties().Where(p => !p.Name.StartsWith("@") && !keys.Any(k => k.Key.Equals(p.Name, StringComparison.OrdinalIgnoreCase))
                                                    && !Navigations.ContainsKey(table + "/" + p.Name)
                                                    && (p.Value.Type != JTokenType.Null || columns.Contains(p.Name, StringComparer.OrdinalIgnoreCase))).ToList();
            if (props.Count == 0) return;
            string sql = "update " + table + " set " + string.Join(", ", props.Select(p => Quote(Column(columns, p.Name)) + " = ?")) +
                         " where " + string.Join(" and ", keys.Select(k => Quote(Column(columns, k.Key)) + " = ?"));
            using (var cmd = new OdbcCommand(sql, conn))
            {
                foreach (var p in props) cmd.Parameters.AddWithValue("@p", Value(p.Value));
                foreach (var k in keys) cmd.Parameters.AddWithValue("@p", k.Value);
                if (cmd.ExecuteNonQuery() == 0) throw new KeyNotFoundException("No such entity");
            }
        }

        private static object Value(JToken token) =>
            token.Type == JTokenType.Null ? DBNull.Value : (object)((JValue)token).Value;

        /// <summary>
        /// Adds each row's related entities: $expand=A,B($expand=C;$select=x,y;$filter=...;$orderby=...).
        /// </summary>
        private static void Expand(OdbcConnection conn, string table, JArray rows, string expand)
        {
            foreach (string item in SplitOutside(expand, ','))
            {
                var e = Regex.Match(item.Trim(), @"^(\w+)(?:\((.*)\))?$", RegexOptions.Singleline);
                if (!e.Success || !Navigations.TryGetValue(table + "/" + e.Groups[1].Value, out var nav))
                    throw new ArgumentException("Expand not supported: " + item);
                var options = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                if (e.Groups[2].Success)
                    foreach (string option in SplitOutside(e.Groups[2].Value, ';'))
                    {
                        int eq = option.IndexOf('=');
                        options[option.Substring(0, eq).Trim()] = option.Substring(eq + 1);
                    }
                foreach (JObject row in rows)
                {
                    var keys = nav.From.Select((c, i) => new KeyValuePair<string, object>(nav.To[i], Value(row.GetValue(c, StringComparison.OrdinalIgnoreCase) ?? JValue.CreateNull()))).ToList();
                    var related = keys.Any(k => k.Value == DBNull.Value) ? new JArray() : Select(conn, nav.Table, keys, options);
                    row[e.Groups[1].Value] = nav.Many ? related : related.Count > 0 ? related[0] : JValue.CreateNull();
                }
            }
        }

        /// <summary>Splits at the separators that stand outside parentheses and quotes.</summary>
        private static IEnumerable<string> SplitOutside(string text, char separator)
        {
            int depth = 0, start = 0;
            bool quoted = false;
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (c == '\'') quoted = !quoted;
                else if (!quoted && c == '(') depth++;
                else if (!quoted && c == ')') depth--;
                else if (!quoted && depth == 0 && c == separator) { yield return text.Substring(start, i - start); start = i + 1; }
            }
            if (start < text.Length) yield return text.Substring(start);
        }

        private object Scalar(string sql, params object[] args)
        {
            using (var conn = new OdbcConnection(_connectionString))
            using (var cmd = new OdbcCommand(sql, conn))
            {
                conn.Open();
                foreach (var a in args) cmd.Parameters.AddWithValue("@p", a);
                object value = cmd.ExecuteScalar();
                return value == DBNull.Value ? null : value;
            }
        }

        /// <summary>ProductItems/GetPrices(): each requested product's discount on the quote, in the order asked.</summary>
        private JObject GetPrices(JObject body)
        {
            var prices = new JArray();
            foreach (JObject product in body["Products"] ?? new JArray())
            {
                object discount = Scalar("select dba.quote_productdiscount(?, ?, ?)", (string)body["QuoteId"], (string)product["ProductReference"], (string)product["Quantity"]);
                prices.Add(new JObject
                {
                    ["OperatingCompanyCode"] = body["OperatingCompanyCode"], ["ProductReference"] = product["ProductReference"],
                    ["Quantity"] = product["Quantity"], ["Discount"] = JToken.FromObject(discount ?? 0m)
                });
            }
            return new JObject { ["value"] = prices };
        }

        /// <summary>The operating company's value of a system option, else the general one, else "".</summary>
        private string GetSystemOption(List<KeyValuePair<string, object>> args)
        {
            string Arg(string name) => args.FirstOrDefault(a => a.Key.Equals(name, StringComparison.OrdinalIgnoreCase)).Value as string ?? "";
            using (var conn = new OdbcConnection(_connectionString))
            {
                conn.Open();
                using (var cmd = new OdbcCommand(
                    "select \"value\" from (select \"value\", 1 as rank from dba.options_homecurrency where lower(\"option\") = lower(?) and opco_code = ? " +
                    "union all select \"value\", 2 from dba.options where lower(\"option\") = lower(?)) v order by rank", conn))
                {
                    cmd.Parameters.AddWithValue("@p", Arg("option"));
                    cmd.Parameters.AddWithValue("@p", Arg("operatingCompany"));
                    cmd.Parameters.AddWithValue("@p", Arg("option"));
                    object value = cmd.ExecuteScalar();
                    return value == null || value == DBNull.Value ? "" : value.ToString();
                }
            }
        }
    }
}
