// Stands in for DataWindow .NET (Sybase.DataWindow.DataStore): a non-visual DataWindow. Holds the definition
// (from Create(syntax) or a DataWindowObject found through the LibraryList), retrieves its rows over the
// Transaction's ODBC connection, keeps them in primary/filter/delete buffers with item and row status and
// writes the changes back with INSERT/UPDATE/DELETE built from the update table and key columns.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.Odbc;
using System.Data.SqlTypes;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

namespace Sybase.DataWindow
{
    public interface IDataWindowBase
    {
        int RowCount { get; }
        string Describe(string propertyList);
        string Modify(string modifyText);
    }

    public class DataStore : Component, IDataWindowBase, IDwExpressionContext
    {
        internal DwDefinition Definition;
        internal DwData Data = new DwData();
        private Transaction _transaction;
        private string _dataWindowObject = "";
        private bool _cancelRetrieve;
        private readonly Dictionary<string, DataWindowChild> _children = new Dictionary<string, DataWindowChild>(StringComparer.OrdinalIgnoreCase);

        public event BeginRetrieveEventHandler BeginRetrieve;
        public event EndRetrieveEventHandler EndRetrieve;
        public event RowRetrievedEventHandler RowRetrieved;
        public event DataWindowCreatedEventHandler DataWindowCreated;

        public DataStore() { }

        // ---------------------------------------------------------------- definition

        /// <summary>Libraries separated by ';' or ','. A library is a folder (or the folder named like a .pbl/.pbd file)
        /// holding DataWindow sources exported as name.srd.</summary>
        public string LibraryList { get; set; } = "";

        public string DataWindowObject
        {
            get => _dataWindowObject;
            set
            {
                _dataWindowObject = value ?? "";
                if (_dataWindowObject.Trim() == "") { Definition = null; Data.Clear(); return; }
                string syntax = FindInLibraries(LibraryList, _dataWindowObject);
                if (syntax == null) throw new DataWindowLoadFailedException(_dataWindowObject);
                CreateDefinition(syntax);
            }
        }

        internal static string FindInLibraries(string libraryList, string name)
        {
            foreach (string raw in (libraryList ?? "").Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string entry = raw.Trim();
                if (Path.DirectorySeparatorChar == '/') entry = entry.Replace('\\', '/');
                foreach (string folder in new[] { entry, Path.ChangeExtension(entry, null) })
                {
                    if (string.IsNullOrEmpty(folder) || !Directory.Exists(folder)) continue;
                    string file = Directory.EnumerateFiles(folder, "*.srd")
                        .FirstOrDefault(f => string.Equals(Path.GetFileNameWithoutExtension(f), name, StringComparison.OrdinalIgnoreCase));
                    if (file != null) return File.ReadAllText(file);
                }
            }
            return null;
        }

        public string Syntax => Definition?.Syntax ?? "";

        public bool IsCreated => Definition != null;

        public void Create(string syntax)
        {
            CreateDefinition(syntax);
        }

        private void CreateDefinition(string syntax)
        {
            DwDefinition definition;
            try { definition = new DwDefinition(syntax); }
            catch (FormatException ex) { throw new MethodFailureException("Create did not complete successfully, the error message is : " + ex.Message, -1); }
            Definition = definition;
            Data = new DwData();
            _children.Clear();
            LoadInlineData();
            OnDataWindowCreated(new DataWindowCreatedEventArgs());
        }

        /// <summary>Rows stored in the source itself: data(v1, v2, ...).</summary>
        private void LoadInlineData()
        {
            var node = Definition.Node("data");
            if (node == null) return;
            var columns = Definition.Columns;
            if (columns.Count == 0) return;
            for (int i = 0; i + columns.Count <= node.Items.Count; i += columns.Count)
            {
                var row = new DwRow(columns.Count);
                for (int c = 0; c < columns.Count; c++)
                {
                    var v = node.Items[i + c].Value;
                    row.Values[c] = v.Text == null || (!v.Quoted && v.Text.Equals("null", StringComparison.OrdinalIgnoreCase)) ? null : DwValues.Convert(v.Text, columns[c].ValueType);
                }
                row.AcceptChanges();
                Data.Primary.Add(row);
            }
        }

        internal virtual void EnsureCreated()
        {
            if (Definition == null) throw new DataWindowNotCreatedException();
        }

        protected virtual void OnDataWindowCreated(DataWindowCreatedEventArgs e) => DataWindowCreated?.Invoke(this, e);
        protected virtual void OnBeginRetrieve(BeginRetrieveEventArgs e) => BeginRetrieve?.Invoke(this, e);
        protected virtual void OnEndRetrieve(EndRetrieveEventArgs e) => EndRetrieve?.Invoke(this, e);
        protected virtual void OnRowRetrieved(RowRetrievedEventArgs e) => RowRetrieved?.Invoke(this, e);

        // ---------------------------------------------------------------- Describe / Modify

        public string Describe(string propertyList)
        {
            var results = new List<string>();
            foreach (string path in DwSyntaxParser.SplitDescribe(propertyList))
                results.Add(DescribeOne(path));
            return string.Join("\n", results);
        }

        private string DescribeOne(string path)
        {
            string lower = path.ToLowerInvariant();
            if (lower.StartsWith("evaluate("))
            {
                // Evaluate('expression', row)
                var inner = DwSyntaxParser.Parse("x" + path.Substring("evaluate".Length));
                var items = inner.Count > 0 ? inner[0].Items : new List<DwItem>();
                if (items.Count == 0) return "!";
                int row = items.Count > 1 && int.TryParse(items[1].Value.Text, out int r) ? r : 0;
                try
                {
                    object value = new DwExpression(items[0].Value.Text).Evaluate(this, row);
                    return DwExpression.ToText(value) ?? "";
                }
                catch (Exception) { return "!"; }
            }
            if (Definition == null) return "!";
            switch (lower)
            {
                case "datawindow.data": return DataAsText("\t", false);
                case "datawindow.data.xml": return DwExport.Xml(this, false);
                case "datawindow.data.xmldtd": return DwExport.XmlSchema(this);
                case "datawindow.data.html": case "datawindow.data.htmltable": return DwExport.HtmlTable(this);
            }
            return Definition.DescribeOne(path) ?? "!";
        }

        public string Modify(string modifyText)
        {
            EnsureCreated();
            List<(string action, string path, DwValue value)> actions;
            try { actions = DwSyntaxParser.ParseModify(modifyText); }
            catch (FormatException ex) { return ex.Message; }
            int columnCount = Definition.Columns.Count;
            foreach (var a in actions)
            {
                string error;
                switch (a.action)
                {
                    case "create": error = Definition.Create(a.value.Text); break;
                    case "destroy": error = Definition.Destroy(a.path, false); break;
                    case "destroycolumn": error = Definition.Destroy(a.path, true); break;
                    default:
                        error = Definition.ModifyOne(a.path, a.value);
                        if (a.path.IndexOf(".dddw.name", StringComparison.OrdinalIgnoreCase) > 0) _children.Clear();
                        break;
                }
                if (error != "") return error;
            }
            if (Definition.Columns.Count != columnCount) Data.Clear();
            if (modifyText.IndexOf("querymode", StringComparison.OrdinalIgnoreCase) >= 0) SyncQueryMode();
            return "";
        }

        // ---------------------------------------------------------------- query mode

        /// <summary>DataWindow.QueryMode=yes puts one empty criteria row in the primary buffer (the rows are kept
        /// aside); =no turns the criteria rows into the criteria of the next retrieves and brings the rows back.</summary>
        private void SyncQueryMode()
        {
            bool on = DwColumn.IsYes(Definition.DescribeOne("datawindow.querymode"));
            if (on && Data.QueryStash == null)
            {
                Data.QueryStash = new List<DwRow>(Data.Primary);
                Data.Primary.Clear();
                Data.Primary.Add(new DwRow(Definition.Columns.Count));
                Data.CurrentRow = 1;
            }
            else if (!on && Data.QueryStash != null)
            {
                var columns = Definition.Columns;
                Data.Criteria = Data.Primary
                    .Select(r => columns.Select((c, i) => new KeyValuePair<string, string>(c.Name, Convert.ToString(r.Values[i], CultureInfo.InvariantCulture)))
                                        .Where(kv => !string.IsNullOrWhiteSpace(kv.Value)).ToList())
                    .Where(r => r.Count > 0).ToList();
                Data.Primary.Clear();
                Data.Primary.AddRange(Data.QueryStash);
                Data.QueryStash = null;
                Data.CurrentRow = Data.Primary.Count > 0 ? 1 : 0;
            }
            Data.Version++;
        }

        private static readonly System.Text.RegularExpressions.Regex CriterionPattern = new System.Text.RegularExpressions.Regex(
            @"^\s*(not\s+like|like|<>|!=|>=|<=|=|>|<)?\s*(.*?)\s*$", System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.Singleline);

        /// <summary>The statement limited to the rows that meet the criteria: the columns of a criteria row must all
        /// match, one of the rows must. A text may start with an operator (=, &lt;&gt;, &gt;, &lt;, &gt;=, &lt;=, like,
        /// not like); without one a text holding % or _ is matched with like, any other with =.</summary>
        private string WithCriteria(string sql, List<object> parameters)
        {
            var criteria = Data.Criteria;
            if (criteria == null || criteria.Count == 0) return sql;
            var rows = new List<string>();
            foreach (var row in criteria)
            {
                var terms = new List<string>();
                foreach (var kv in row)
                {
                    var m = CriterionPattern.Match(kv.Value);
                    string op = m.Groups[1].Success ? System.Text.RegularExpressions.Regex.Replace(m.Groups[1].Value.ToLowerInvariant(), @"\s+", " ") : "";
                    string text = m.Groups[2].Value;
                    if (text.Length > 1 && text[0] == '\'' && text[text.Length - 1] == '\'') text = text.Substring(1, text.Length - 2).Replace("''", "'");
                    if (op == "") op = text.IndexOf('%') >= 0 || text.IndexOf('_') >= 0 ? "like" : "=";
                    if (op == "!=") op = "<>";
                    var column = Definition.Columns[ColumnIndex(kv.Key)];
                    bool textMatch = op.EndsWith("like");
                    terms.Add((textMatch ? "cast(dwq." + kv.Key + " as varchar(32000)) " : "dwq." + kv.Key + " ") + op + " ?");
                    parameters.Add(textMatch ? text : DwValues.Convert(text, column.ValueType));
                }
                rows.Add("(" + string.Join(" AND ", terms) + ")");
            }
            return "SELECT * FROM (" + sql + ") dwq WHERE " + string.Join(" OR ", rows);
        }

        // ---------------------------------------------------------------- SQL

        public string GetSqlSelect()
        {
            EnsureCreated();
            return Definition.SqlSelect;
        }

        public void SetSqlSelect(string sql)
        {
            EnsureCreated();
            if (string.IsNullOrWhiteSpace(sql)) throw new MethodFailureException("SetSqlSelect: the statement is empty.", -1);
            Definition.Retrieve = sql;
        }

        // ---------------------------------------------------------------- transaction

        public void SetTransaction(Transaction transaction) => _transaction = transaction;

        internal Transaction CurrentTransaction => _transaction;

        private Transaction ConnectedTransaction()
        {
            if (_transaction == null || !_transaction.IsConnected)
                throw new TransactionException("The transaction is not connected.", -1, "The transaction is not connected.");
            return _transaction;
        }

        // ---------------------------------------------------------------- retrieve

        public virtual int Retrieve(params object[] arguments)
        {
            EnsureCreated();
            var transaction = ConnectedTransaction();
            var begin = new BeginRetrieveEventArgs();
            OnBeginRetrieve(begin);
            if (begin.Action == BeginRetrieveAction.CancelRetrieve) return 0;
            if (begin.Action != BeginRetrieveAction.DontResetRows) Data.Clear();

            var parameters = new List<object>();
            string sql = WithCriteria(BindArguments(Definition.SqlSelect, arguments ?? new object[0], parameters), parameters);
            var columns = Definition.Columns;
            _cancelRetrieve = false;
            try
            {
                using (var command = transaction.CreateCommand(sql, false))
                {
                    foreach (object p in parameters) command.Parameters.Add(NewParameter(p));
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var row = new DwRow(columns.Count);
                            for (int c = 0; c < columns.Count && c < reader.FieldCount; c++)
                                row.Values[c] = DwValues.Convert(reader.IsDBNull(c) ? null : reader.GetValue(c), columns[c].ValueType);
                            row.AcceptChanges();
                            Data.Primary.Add(row);
                            var e = new RowRetrievedEventArgs(Data.Primary.Count);
                            OnRowRetrieved(e);
                            if (e.Cancel || _cancelRetrieve) break;
                        }
                    }
                }
            }
            catch (OdbcException ex)
            {
                throw new DbErrorException(ex.Message, Transaction.NativeCode(ex), ex.Message, sql, 0, DataBuffer.Primary);
            }
            if (!string.IsNullOrWhiteSpace(FilterText)) Filter();
            if (!string.IsNullOrWhiteSpace(SortText)) SortRows(SortText);
            Data.CurrentRow = Data.Primary.Count > 0 ? 1 : 0;
            Data.Version++;
            RetrieveDropDowns(transaction);
            OnEndRetrieve(new EndRetrieveEventArgs(Data.Primary.Count));
            return Data.Primary.Count;
        }

        /// <summary>Drop-down DataWindows (dddw.autoretrieve not "no") without rows and arguments are retrieved with
        /// the parent's transaction, so their display values are there; a failing one stays empty.</summary>
        private void RetrieveDropDowns(Transaction transaction)
        {
            foreach (var node in Definition.Nodes.Where(n => n.Statement == null && n.Get("dddw.name") != null && n.Name != null).ToList())
            {
                if (string.Equals(node.Get("dddw.autoretrieve"), "no", StringComparison.OrdinalIgnoreCase)) continue;
                try
                {
                    var child = GetChild(node.Name);
                    if (child.CurrentTransaction == null) child.SetTransaction(transaction);
                    child.EnsureCreated();
                    if (child.RowCount == 0 && child.Definition.Arguments.Count == 0) child.Retrieve();
                }
                catch (Exception ex) when (ex is DbErrorException || ex is DataWindowLoadFailedException || ex is TransactionException || ex is MethodFailureException || ex is OdbcException) { }
            }
        }

        /// <summary>Fills the primary buffer from a DataTable whose columns are in result-set order.</summary>
        public int Retrieve(DataTable table)
        {
            EnsureCreated();
            Data.Clear();
            var columns = Definition.Columns;
            foreach (DataRow source in table.Rows)
            {
                var row = new DwRow(columns.Count);
                for (int c = 0; c < columns.Count && c < table.Columns.Count; c++)
                    row.Values[c] = DwValues.Convert(source[c], columns[c].ValueType);
                row.AcceptChanges();
                Data.Primary.Add(row);
            }
            Data.CurrentRow = Data.Primary.Count > 0 ? 1 : 0;
            Data.Version++;
            return Data.Primary.Count;
        }

        public void DbCancel() => _cancelRetrieve = true;

        /// <summary>Turns :name retrieval arguments into positional ? parameters (lists expand to ?, ?, ...).</summary>
        internal string BindArguments(string sql, object[] arguments, List<object> parameters)
        {
            var declared = Definition.Arguments;
            var sb = new StringBuilder();
            for (int i = 0; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '\'' || c == '"')
                {
                    int end = sql.IndexOf(c, i + 1);
                    while (end > 0 && end + 1 < sql.Length && sql[end + 1] == c) end = sql.IndexOf(c, end + 2);
                    if (end < 0) end = sql.Length - 1;
                    sb.Append(sql, i, end - i + 1);
                    i = end;
                    continue;
                }
                if (c == ':' && i + 1 < sql.Length && (char.IsLetter(sql[i + 1]) || sql[i + 1] == '_') && (i == 0 || sql[i - 1] != ':'))
                {
                    int start = i + 1, j = start;
                    while (j < sql.Length && (char.IsLetterOrDigit(sql[j]) || sql[j] == '_')) j++;
                    string name = sql.Substring(start, j - start);
                    int index = declared.FindIndex(a => string.Equals(a.Key, name, StringComparison.OrdinalIgnoreCase));
                    if (index >= 0)
                    {
                        object value = index < arguments.Length ? arguments[index] : null;
                        if (value is System.Collections.IEnumerable list && !(value is string) && !(value is byte[]))
                        {
                            var items = list.Cast<object>().ToList();
                            if (items.Count == 0) sb.Append("NULL");
                            for (int k = 0; k < items.Count; k++)
                            {
                                if (k > 0) sb.Append(", ");
                                sb.Append('?');
                                parameters.Add(items[k]);
                            }
                        }
                        else if (System.Text.RegularExpressions.Regex.IsMatch(sql.Substring(j), @"^\s+is\s+(not\s+)?null\b", System.Text.RegularExpressions.RegexOptions.IgnoreCase))
                        {
                            // ":arg IS NULL" gives the parameter no type the server could infer: take the declared one.
                            sb.Append("CAST(? AS ").Append(SqlType(declared[index].Value)).Append(')');
                            parameters.Add(value);
                        }
                        else
                        {
                            sb.Append('?');
                            parameters.Add(value);
                        }
                        i = j - 1;
                        continue;
                    }
                }
                sb.Append(c);
            }
            return sb.ToString();
        }

        private static string SqlType(string argumentType)
        {
            switch (argumentType)
            {
                case "number": case "decimal": case "long": case "ulong": case "real": case "numberlist": return "NUMERIC";
                case "date": case "datelist": return "DATE";
                case "datetime": case "datetimelist": return "TIMESTAMP";
                case "time": case "timelist": return "TIME";
                default: return "VARCHAR";
            }
        }

        internal static OdbcParameter NewParameter(object value)
        {
            if (value == null || value is DBNull) return new OdbcParameter { OdbcType = OdbcType.VarChar, Value = DBNull.Value };
            if (value is SqlDateTime sdt) value = sdt.IsNull ? (object)DBNull.Value : sdt.Value;
            if (value is bool b) value = b ? 1 : 0;
            if (value is DateTime d) return new OdbcParameter { OdbcType = OdbcType.DateTime, Value = d };
            return new OdbcParameter { Value = value };
        }

        // ---------------------------------------------------------------- update

        public int UpdateData() => UpdateData(true, true);

        public int UpdateData(bool acceptText) => UpdateData(acceptText, true);

        public virtual int UpdateData(bool acceptText, bool resetFlag)
        {
            EnsureCreated();
            var columns = Definition.Columns;
            var work = new List<(DwRow row, DataBuffer buffer, int number)>();
            for (int i = 0; i < Data.Delete.Count; i++)
                if (!Data.Delete[i].IsNew) work.Add((Data.Delete[i], DataBuffer.Delete, i + 1));
            foreach (var buffer in new[] { DataBuffer.Primary, DataBuffer.Filter })
            {
                var rows = Data.Buffer(buffer);
                for (int i = 0; i < rows.Count; i++)
                    if (rows[i].RowModified) work.Add((rows[i], buffer, i + 1));
            }
            if (work.Count == 0)
            {
                if (resetFlag) ResetUpdateStatus();
                return 1;
            }
            string table = Definition.UpdateTable;
            if (table == null) throw new MethodFailureException("The DataWindow has no update table.", -1);
            var keys = Enumerable.Range(0, columns.Count).Where(c => columns[c].Key).ToList();
            var transaction = ConnectedTransaction();
            foreach (var (row, buffer, number) in work)
            {
                var parameters = new List<object>();
                string sql;
                if (buffer == DataBuffer.Delete)
                    sql = "DELETE FROM " + table + Where(row, columns, keys, parameters);
                else if (row.IsNew)
                {
                    var insert = Enumerable.Range(0, columns.Count)
                        .Where(c => columns[c].Update && !columns[c].Identity && (row.Modified[c] || row.Values[c] != null)).ToList();
                    if (insert.Count == 0) continue;
                    sql = "INSERT INTO " + table + " (" + string.Join(", ", insert.Select(c => columns[c].DbColumn)) + ") VALUES (" +
                          string.Join(", ", insert.Select(c => "?")) + ")";
                    parameters.AddRange(insert.Select(c => ParameterValue(row.Values[c], columns[c])));
                }
                else
                {
                    var set = Enumerable.Range(0, columns.Count).Where(c => columns[c].Update && row.Modified[c]).ToList();
                    if (set.Count == 0) set = Enumerable.Range(0, columns.Count).Where(c => columns[c].Update).ToList();
                    if (set.Count == 0) continue;
                    sql = "UPDATE " + table + " SET " + string.Join(", ", set.Select(c => columns[c].DbColumn + " = ?"));
                    parameters.AddRange(set.Select(c => ParameterValue(row.Values[c], columns[c])));
                    sql += Where(row, columns, keys, parameters);
                }
                try
                {
                    using (var command = transaction.CreateCommand(sql, true))
                    {
                        foreach (object p in parameters) command.Parameters.Add(NewParameter(p));
                        int count = command.ExecuteNonQuery();
                        if (count == 0 && !row.IsNew)
                            throw new DbErrorException("Row changed between retrieve and update.", -3, "Row changed between retrieve and update. No changes made to database.", sql, number, buffer);
                    }
                }
                catch (OdbcException ex)
                {
                    throw new DbErrorException(ex.Message, Transaction.NativeCode(ex), ex.Message, sql, number, buffer);
                }
            }
            if (resetFlag) ResetUpdateStatus();
            return 1;
        }

        private string Where(DwRow row, List<DwColumn> columns, List<int> keys, List<object> parameters)
        {
            if (keys.Count == 0) throw new MethodFailureException("The DataWindow has no key columns for its update table.", -1);
            var where = new List<int>(keys);
            int mode = Definition.UpdateWhere;
            for (int c = 0; c < columns.Count; c++)
            {
                if (where.Contains(c) || !columns[c].Update) continue;
                if (columns[c].Get("updatewhereclause") != null && !DwColumn.IsYes(columns[c].Get("updatewhereclause"))) continue;
                if (mode == 1 || (mode == 2 && row.Modified[c])) where.Add(c);
            }
            var parts = new List<string>();
            foreach (int c in where)
            {
                object original = row.IsNew ? row.Values[c] : row.Original[c];
                if (original == null) parts.Add(columns[c].DbColumn + " IS NULL");
                else
                {
                    parts.Add(columns[c].DbColumn + " = ?");
                    parameters.Add(ParameterValue(original, columns[c]));
                }
            }
            return " WHERE " + string.Join(" AND ", parts);
        }

        private static object ParameterValue(object value, DwColumn column)
        {
            if (value is DateTime d && column.Type == "time") return d.TimeOfDay;
            return value;
        }

        public void ResetUpdateStatus()
        {
            Data.Delete.Clear();
            foreach (var row in Data.Primary) row.AcceptChanges();
            foreach (var row in Data.Filter) row.AcceptChanges();
            Data.Version++;
        }

        public void Reset()
        {
            Data.Clear();
        }

        // ---------------------------------------------------------------- counts, rows

        public int RowCount => Data.Primary.Count;
        public int FilteredCount => Data.Filter.Count;
        public int DeletedCount => Data.Delete.Count(r => !r.IsNew);
        public int ModifiedCount => Data.Primary.Count(r => r.RowModified) + Data.Filter.Count(r => r.RowModified);

        public int GetRow() => Data.CurrentRow;

        public int CurrentRow => Data.CurrentRow;

        public virtual void SetRow(int row)
        {
            if (row < 0 || row > RowCount) throw new InvalidRowNumberException(row);
            Data.CurrentRow = row;
        }

        private int _currentColumn;

        public short GetColumnNumber() => (short)_currentColumn;

        public short GetColumnNumber(string column)
        {
            EnsureCreated();
            return (short)(Definition.ColumnIndex(column) + 1);
        }

        public string GetColumnName()
        {
            EnsureCreated();
            return _currentColumn > 0 ? Definition.Columns[_currentColumn - 1].Name : "";
        }

        public void SetColumn(string column) => _currentColumn = ColumnIndex(column) + 1;
        public void SetColumn(short column) => _currentColumn = column;

        public GraphicObjectColumn GetColumnObjectByNumber(short column)
        {
            EnsureCreated();
            var columns = Definition.Columns;
            if (column < 1 || column > columns.Count) throw new InvalidColumnException("#" + column);
            return new GraphicObjectColumn(this, columns[column - 1].Name, columns[column - 1].Type);
        }

        public int InsertRow(int beforeRow)
        {
            EnsureCreated();
            var columns = Definition.Columns;
            var row = new DwRow(columns.Count) { IsNew = true };
            for (int c = 0; c < columns.Count; c++)
            {
                string initial = columns[c].Get("initial");
                if (string.IsNullOrEmpty(initial) || initial.Equals("null", StringComparison.OrdinalIgnoreCase)) continue;
                try
                {
                    row.Values[c] = initial.Equals("today", StringComparison.OrdinalIgnoreCase) ? DateTime.Today
                        : DwValues.Convert(initial, columns[c].ValueType);
                }
                catch (FormatException) { }
            }
            var rows = Data.Primary;
            // A row inserted into an empty DataWindow with a connected transaction fetches its empty drop-downs.
            if (rows.Count == 0 && _transaction != null && _transaction.IsConnected) RetrieveDropDowns(_transaction);
            Data.Version++;
            int number = beforeRow <= 0 || beforeRow > rows.Count ? rows.Count + 1 : beforeRow;
            rows.Insert(number - 1, row);
            // With no current row the new row becomes current; otherwise the current row does not change.
            if (Data.CurrentRow == 0) Data.CurrentRow = number;
            return number;
        }

        public bool DeleteRow(int row)
        {
            EnsureCreated();
            if (row == 0) row = Data.CurrentRow;
            var dwRow = RowAt(row, DataBuffer.Primary);
            Data.Primary.RemoveAt(row - 1);
            Data.Version++;
            if (!dwRow.IsNew) Data.Delete.Add(dwRow);
            if (Data.CurrentRow > Data.Primary.Count) Data.CurrentRow = Data.Primary.Count;
            return true;
        }

        internal static DataStore EngineOf(IDataWindowBase target)
        {
            if (target is DataStore store) return store;
            if (target is DataWindowControl control) return control.Store;
            throw new ArgumentException("Unknown DataWindow: " + target);
        }

        /// <summary>Copies rows; in the target they are new rows (NewModified) holding the same values.</summary>
        public int RowsCopy(int startRow, int endRow, DataBuffer fromBuffer, IDataWindowBase target, int beforeRow, DataBuffer toBuffer)
        {
            var rows = RowRange(startRow, endRow, fromBuffer).Select(r =>
            {
                var copy = r.Copy();
                copy.IsNew = true;
                copy.RowModified = true;
                for (int c = 0; c < copy.Modified.Length; c++) { copy.Modified[c] = copy.Values[c] != null; copy.Original[c] = null; }
                return copy;
            }).ToList();
            InsertRows(EngineOf(target), rows, beforeRow, toBuffer);
            return 1;
        }

        /// <summary>Moves rows; into the delete buffer of the same DataWindow they keep their status (a delete).</summary>
        public int RowsMove(int startRow, int endRow, DataBuffer fromBuffer, IDataWindowBase target, int beforeRow, DataBuffer toBuffer)
        {
            var source = Data.Buffer(fromBuffer);
            var rows = RowRange(startRow, endRow, fromBuffer).ToList();
            var engine = EngineOf(target);
            bool sameData = ReferenceEquals(engine.Data, Data);
            source.RemoveRange(startRow - 1, rows.Count);
            Data.Version++;
            if (!sameData)
                foreach (var r in rows)
                {
                    r.IsNew = true;
                    r.RowModified = true;
                    for (int c = 0; c < r.Modified.Length; c++) r.Modified[c] = r.Values[c] != null;
                }
            if (toBuffer == DataBuffer.Delete && sameData) rows = rows.Where(r => !r.IsNew).ToList();
            InsertRows(engine, rows, beforeRow, toBuffer);
            if (Data.CurrentRow > Data.Primary.Count) Data.CurrentRow = Data.Primary.Count;
            return 1;
        }

        public int RowsDiscard(int startRow, int endRow, DataBuffer buffer)
        {
            var rows = RowRange(startRow, endRow, buffer).ToList();
            Data.Buffer(buffer).RemoveRange(startRow - 1, rows.Count);
            Data.Version++;
            if (Data.CurrentRow > Data.Primary.Count) Data.CurrentRow = Data.Primary.Count;
            return 1;
        }

        private IEnumerable<DwRow> RowRange(int startRow, int endRow, DataBuffer buffer)
        {
            var rows = Data.Buffer(buffer);
            if (startRow < 1 || startRow > rows.Count) throw new InvalidRowNumberException(startRow);
            endRow = Math.Min(endRow, rows.Count);
            for (int i = startRow; i <= endRow; i++) yield return rows[i - 1];
        }

        private static void InsertRows(DataStore target, List<DwRow> rows, int beforeRow, DataBuffer toBuffer)
        {
            target.EnsureCreated();
            int width = target.Definition.Columns.Count;
            foreach (var r in rows)
                if (r.Values.Length != width)
                {
                    Array.Resize(ref r.Values, width); Array.Resize(ref r.Original, width); Array.Resize(ref r.Modified, width);
                }
            var list = target.Data.Buffer(toBuffer);
            target.Data.Version++;
            if (beforeRow <= 0 || beforeRow > list.Count) list.AddRange(rows);
            else list.InsertRange(beforeRow - 1, rows);
        }

        public int ShareData(IDataWindowBase secondary)
        {
            // The target's data is replaced with no check that the two result sets match, so a
            // target with a different column layout reads rows of the wrong width. In
            // PowerBuilder, ShareData requires both DataWindow objects to have the same result set
            // description.
            var target = EngineOf(secondary);
            target.Data = Data;
            return 1;
        }

        public int ShareDataOff()
        {
            // Only this store gets a new, empty DwData, and any secondaries keep the shared rows.
            // In PowerBuilder, calling ShareDataOff on the primary leaves the primary's rows in
            // place and disconnects every secondary, which is then left without data.
            Data = new DwData();
            return 1;
        }

        // ---------------------------------------------------------------- item access

        internal int ColumnIndex(string column)
        {
            EnsureCreated();
            int index = Definition.ColumnIndex(column);
            if (index < 0 || index >= Definition.Columns.Count) throw new InvalidColumnException(column);
            return index;
        }

        internal int ColumnIndex(short column)
        {
            EnsureCreated();
            if (column < 1 || column > Definition.Columns.Count) throw new InvalidColumnException("#" + column);
            return column - 1;
        }

        internal DwRow RowAt(int row, DataBuffer buffer)
        {
            var rows = Data.Buffer(buffer);
            if (row < 1 || row > rows.Count) throw new InvalidRowNumberException(row);
            return rows[row - 1];
        }

        internal object Value(int row, int column, DataBuffer buffer, bool original)
        {
            var r = RowAt(row, buffer);
            return original ? (r.IsNew && !r.Modified[column] ? r.Values[column] : r.Original[column]) : r.Values[column];
        }

        internal object GetItemObject(int row, string column) => Value(row, ColumnIndex(column), DataBuffer.Primary, false);
        public object GetItemObject(int row, string column, DataBuffer buffer, bool original) => Value(row, ColumnIndex(column), buffer, original);

        public string GetItemString(int row, string column) => GetItemString(row, column, DataBuffer.Primary, false);
        public string GetItemString(int row, short column) => AsString(Value(row, ColumnIndex(column), DataBuffer.Primary, false));
        public string GetItemString(int row, string column, DataBuffer buffer, bool original) => AsString(Value(row, ColumnIndex(column), buffer, original));

        public double GetItemDouble(int row, string column) => GetItemDouble(row, column, DataBuffer.Primary, false);
        public double GetItemDouble(int row, short column) => AsDouble(Value(row, ColumnIndex(column), DataBuffer.Primary, false));
        public double GetItemDouble(int row, string column, DataBuffer buffer, bool original) => AsDouble(Value(row, ColumnIndex(column), buffer, original));

        public decimal GetItemDecimal(int row, string column) => GetItemDecimal(row, column, DataBuffer.Primary, false);
        public decimal GetItemDecimal(int row, short column) => (decimal)AsDecimal(Value(row, ColumnIndex(column), DataBuffer.Primary, false));
        public decimal GetItemDecimal(int row, string column, DataBuffer buffer, bool original) => (decimal)AsDecimal(Value(row, ColumnIndex(column), buffer, original));

        public DateTime GetItemDateTime(int row, string column) => GetItemDateTime(row, column, DataBuffer.Primary, false);
        public DateTime GetItemDateTime(int row, short column) => AsDate(Value(row, ColumnIndex(column), DataBuffer.Primary, false));
        public DateTime GetItemDateTime(int row, string column, DataBuffer buffer, bool original) => AsDate(Value(row, ColumnIndex(column), buffer, original));

        public DateTime GetItemDate(int row, string column) => GetItemDateTime(row, column).Date;
        public DateTime GetItemDate(int row, short column) => GetItemDateTime(row, column).Date;
        public DateTime GetItemDate(int row, string column, DataBuffer buffer, bool original) => GetItemDateTime(row, column, buffer, original).Date;

        public DateTime GetItemTime(int row, string column) => GetItemDateTime(row, column);
        public DateTime GetItemTime(int row, short column) => GetItemDateTime(row, column);
        public DateTime GetItemTime(int row, string column, DataBuffer buffer, bool original) => GetItemDateTime(row, column, buffer, original);

        public bool IsItemNull(int row, string column) => Value(row, ColumnIndex(column), DataBuffer.Primary, false) == null;
        public bool IsItemNull(int row, short column) => Value(row, ColumnIndex(column), DataBuffer.Primary, false) == null;
        public bool IsItemNull(int row, string column, DataBuffer buffer, bool original) => Value(row, ColumnIndex(column), buffer, original) == null;

        private static string AsString(object v) => v == null ? null : v is string s ? s : DwExpression.ToText(v);
        private static double AsDouble(object v) => v == null ? 0 : v is DateTime ? 0 : DwExpression.ToDouble(v);
        private static decimal? AsDecimal(object v) => v == null ? 0m : v is decimal d ? d : (decimal)AsDouble(v);
        private static DateTime AsDate(object v) => v == null ? DateTime.MinValue : v is DateTime d ? d : DwExpression.ParseDate(DwExpression.ToText(v)) ?? DateTime.MinValue;

        internal void Set(int row, int column, object value)
        {
            var r = RowAt(row, DataBuffer.Primary);
            object converted;
            // A criteria row (query mode) keeps the text as typed.
            if (Data.QueryStash != null) converted = Convert.ToString(value, CultureInfo.InvariantCulture);
            else try { converted = DwValues.Convert(value, Definition.Columns[column].ValueType); }
            catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException)
            {
                throw new MethodFailureException("SetItem: the value does not match the type of column " + Definition.Columns[column].Name + ".", -1);
            }
            r.Values[column] = converted;
            r.Modified[column] = true;
            r.RowModified = true;
            Data.Version++;
        }

        public void SetItem(int row, string column, object value) => Set(row, ColumnIndex(column), value);
        public void SetItem(int row, short column, object value) => Set(row, ColumnIndex(column), value);
        public void SetItemString(int row, string column, string value) => Set(row, ColumnIndex(column), value);
        public void SetItemString(int row, short column, string value) => Set(row, ColumnIndex(column), value);
        public void SetItemSqlString(int row, string column, System.Data.SqlTypes.SqlString value) => Set(row, ColumnIndex(column), value.IsNull ? null : value.Value);
        public void SetItemSqlString(int row, short column, System.Data.SqlTypes.SqlString value) => Set(row, ColumnIndex(column), value.IsNull ? null : value.Value);
        public void SetItemDouble(int row, string column, double value) => Set(row, ColumnIndex(column), value);
        public void SetItemDouble(int row, short column, double value) => Set(row, ColumnIndex(column), value);
        public void SetItemDecimal(int row, string column, decimal value) => Set(row, ColumnIndex(column), value);
        public void SetItemDecimal(int row, short column, decimal value) => Set(row, ColumnIndex(column), value);
        public void SetItemDateTime(int row, string column, DateTime value) => Set(row, ColumnIndex(column), value);
        public void SetItemDateTime(int row, short column, DateTime value) => Set(row, ColumnIndex(column), value);
        public void SetItemDate(int row, string column, DateTime value) => Set(row, ColumnIndex(column), value.Date);
        public void SetItemDate(int row, short column, DateTime value) => Set(row, ColumnIndex(column), value.Date);
        public void SetItemSqlDateTime(int row, string column, SqlDateTime value) => Set(row, ColumnIndex(column), value.IsNull ? null : (object)value.Value);
        public void SetItemSqlDateTime(int row, short column, SqlDateTime value) => Set(row, ColumnIndex(column), value.IsNull ? null : (object)value.Value);
        public void SetItemNull(int row, string column) => Set(row, ColumnIndex(column), null);
        public void SetItemNull(int row, short column) => Set(row, ColumnIndex(column), null);

        // ---------------------------------------------------------------- status

        public RowStatus GetRowStatus(int row, DataBuffer buffer) => RowAt(row, buffer).Status;

        public void SetRowStatus(int row, DataBuffer buffer, RowStatus status) => RowAt(row, buffer).SetStatus(status);

        public ItemStatus GetItemStatus(int row, string column, DataBuffer buffer)
        {
            if (string.IsNullOrEmpty(column) || column == "0") return (ItemStatus)RowAt(row, buffer).Status;
            return RowAt(row, buffer).Modified[ColumnIndex(column)] ? ItemStatus.DataModified : ItemStatus.NotModified;
        }

        public void SetItemStatus(int row, string column, DataBuffer buffer, ItemStatus status)
        {
            if (string.IsNullOrEmpty(column) || column == "0") { RowAt(row, buffer).SetStatus((RowStatus)status); return; }
            var r = RowAt(row, buffer);
            int c = ColumnIndex(column);
            if (status == ItemStatus.NotModified || status == ItemStatus.New)
            {
                r.Modified[c] = false;
                if (!r.IsNew) r.Original[c] = r.Values[c];
                if (!r.Modified.Any(m => m) && !r.IsNew) r.RowModified = false;
            }
            else
            {
                r.Modified[c] = true;
                r.RowModified = true;
            }
        }

        // ---------------------------------------------------------------- filter, sort, find

        public void SetFilter(string expression)
        {
            EnsureCreated();
            if (!string.IsNullOrWhiteSpace(expression)) new DwExpression(expression);
            FilterText = expression;
        }

        /// <summary>Rows that fail the filter go to the filter buffer; rows that pass come back to the end of the primary buffer.</summary>
        public int Filter()
        {
            EnsureCreated();
            var all = new List<DwRow>(Data.Primary);
            all.AddRange(Data.Filter);
            Data.Primary.Clear();
            Data.Filter.Clear();
            Data.Primary.AddRange(all);
            if (string.IsNullOrWhiteSpace(FilterText)) return 1;
            var expression = new DwExpression(FilterText);
            var pass = new List<DwRow>();
            var fail = new List<DwRow>();
            for (int i = 0; i < all.Count; i++) (expression.IsTrue(this, i + 1) ? pass : fail).Add(all[i]);
            Data.Primary.Clear();
            Data.Primary.AddRange(pass);
            Data.Filter.AddRange(fail);
            Data.Version++;
            if (Data.CurrentRow > Data.Primary.Count) Data.CurrentRow = Data.Primary.Count;
            return 1;
        }

        /// <summary>Sets the sort criteria; they are part of the definition (table sort=) like the filter.</summary>
        public void SetSort(string sort)
        {
            EnsureCreated();
            SortText = sort;
        }

        public string GetSortString() => SortText ?? "";

        public int Sort()
        {
            EnsureCreated();
            if (!string.IsNullOrWhiteSpace(SortText)) SortRows(SortText);
            return 1;
        }

        /// <summary>"col A, col2 D" (also asc/desc, #n and expressions such as LookUpDisplay(col)).</summary>
        private void SortRows(string sort)
        {
            var keys = new List<(DwExpression expression, bool descending)>();
            // "col A, col2 D" (SetSort) or "col A col2 D" (as the painter stores it)
            foreach (string part in SplitTopLevel(sort))
            {
                var expression = new List<string>();
                foreach (string word in DwSyntaxParser.SplitDescribe(part))
                {
                    string dir = word.ToLowerInvariant();
                    if (expression.Count > 0 && (dir == "a" || dir == "asc" || dir == "d" || dir == "desc"))
                    {
                        keys.Add((new DwExpression(string.Join(" ", expression)), dir.StartsWith("d")));
                        expression.Clear();
                    }
                    else expression.Add(word);
                }
                if (expression.Count > 0) keys.Add((new DwExpression(string.Join(" ", expression)), false));
            }
            if (keys.Count == 0) return;
            var rows = Data.Primary;
            var values = rows.Select((r, i) => (row: r, keys: keys.Select(k => k.expression.Evaluate(this, i + 1)).ToArray(), index: i)).ToList();
            values.Sort((a, b) =>
            {
                for (int k = 0; k < keys.Count; k++)
                {
                    object x = a.keys[k], y = b.keys[k];
                    int cmp = x == null ? (y == null ? 0 : -1) : y == null ? 1 : DwExpression.Compare(x, y);
                    if (cmp != 0) return keys[k].descending ? -cmp : cmp;
                }
                return a.index.CompareTo(b.index);
            });
            rows.Clear();
            rows.AddRange(values.Select(v => v.row));
            Data.Version++;
        }

        internal static List<string> SplitTopLevel(string text)
        {
            var parts = new List<string>();
            int depth = 0, start = 0;
            char quote = '\0';
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (quote != '\0') { if (c == quote) quote = '\0'; continue; }
                if (c == '\'' || c == '"') quote = c;
                else if (c == '(') depth++;
                else if (c == ')') depth--;
                else if (c == ',' && depth == 0) { parts.Add(text.Substring(start, i - start)); start = i + 1; }
            }
            parts.Add(text.Substring(start));
            return parts;
        }

        /// <summary>First row from start to end (backwards when end &lt; start) where the expression is true; 0 if none.</summary>
        public int FindRow(string expression, int startRow, int endRow)
        {
            EnsureCreated();
            var e = new DwExpression(expression);
            int count = RowCount;
            if (count == 0) return 0;
            startRow = Math.Max(1, Math.Min(startRow, count));
            endRow = Math.Max(1, Math.Min(endRow, count));
            int step = endRow >= startRow ? 1 : -1;
            for (int row = startRow; ; row += step)
            {
                if (e.IsTrue(this, row)) return row;
                if (row == endRow) break;
            }
            return 0;
        }

        // IDwExpressionContext
        object IDwExpressionContext.GetValue(string name, int row)
        {
            int index = Definition.ColumnIndex(name);
            if (index >= 0 && index < Definition.Columns.Count)
                return row >= 1 && row <= RowCount ? Data.Primary[row - 1].Values[index] : null;
            var node = Definition.VisualObject(name);
            if (node != null && node.Kind.Equals("compute", StringComparison.OrdinalIgnoreCase))
                return new DwExpression(node.Get("expression")).Evaluate(this, row);
            throw new InvalidExpressionException("Unknown column " + name, name);
        }

        bool IDwExpressionContext.HasColumn(string name) => Definition.ColumnIndex(name) >= 0;

        string IDwExpressionContext.LookUpDisplay(string name, int row)
        {
            int index = Definition.ColumnIndex(name);
            if (index < 0 || row < 1 || row > RowCount) return "";
            return DisplayValue(index, Data.Primary[row - 1].Values[index]);
        }

        int IDwExpressionContext.RowCount => RowCount;
        int IDwExpressionContext.CurrentRow => Data.CurrentRow;

        /// <summary>The text shown for a value: code table (values="Display~tcode/...") or the value itself.</summary>
        internal string DisplayValue(int column, object value)
        {
            string text = AsString(value) ?? "";
            string values = Definition.Columns[column].Get("values") ?? Definition.ColumnNode(column)?.Get("values");
            if (!string.IsNullOrEmpty(values))
                foreach (string pair in values.Split('/'))
                {
                    int tab = pair.IndexOf('\t');
                    if (tab < 0) continue;
                    string code = pair.Substring(tab + 1);
                    if (code == text || (value != null && DwExpression.IsNumber(value) && DwExpression.Compare(value, code) == 0))
                        return pair.Substring(0, tab);
                }
            var node = Definition.ColumnNode(column);
            string dataColumn = node?.Get("dddw.datacolumn"), displayColumn = node?.Get("dddw.displaycolumn");
            if (value != null && dataColumn != null && displayColumn != null && node.Name != null)
            {
                try
                {
                    var child = GetChild(node.Name);
                    if (child.IsCreated)
                        for (int row = 1; row <= child.RowCount; row++)
                        {
                            object code = child.GetItemObject(row, dataColumn);
                            if (code != null && DwExpression.Compare(code, value) == 0) return child.GetItemString(row, displayColumn) ?? "";
                        }
                }
                catch (Exception ex) when (ex is ChildNotFoundException || ex is InvalidColumnException) { }
            }
            return text;
        }

        /// <summary>The stored value behind a shown text (code table or drop-down display value); the text itself otherwise.</summary>
        internal object DataValueOf(int column, string text)
        {
            string values = Definition.Columns[column].Get("values") ?? Definition.ColumnNode(column)?.Get("values");
            if (!string.IsNullOrEmpty(values))
                foreach (string pair in values.Split('/'))
                {
                    int tab = pair.IndexOf('\t');
                    if (tab >= 0 && pair.Substring(0, tab) == text) return pair.Substring(tab + 1);
                }
            var node = Definition.ColumnNode(column);
            string dataColumn = node?.Get("dddw.datacolumn"), displayColumn = node?.Get("dddw.displaycolumn");
            if (dataColumn != null && displayColumn != null && node.Name != null)
            {
                try
                {
                    var child = GetChild(node.Name);
                    if (child.IsCreated)
                        for (int row = 1; row <= child.RowCount; row++)
                            if (child.GetItemString(row, displayColumn) == text) return child.GetItemObject(row, dataColumn);
                }
                catch (Exception ex) when (ex is ChildNotFoundException || ex is InvalidColumnException) { }
            }
            return text;
        }

        // ---------------------------------------------------------------- child DataWindows

        public DataWindowChild GetChild(string name)
        {
            EnsureCreated();
            int index = Definition.ColumnIndex(name);
            var node = index >= 0 ? Definition.ColumnNode(index) ?? Definition.VisualObject(name) : Definition.VisualObject(name);
            string dataObject = node?.Get("dddw.name") ?? (node != null && node.Kind.Equals("report", StringComparison.OrdinalIgnoreCase) ? node.Get("dataobject") : null);
            if (string.IsNullOrEmpty(dataObject)) throw new ChildNotFoundException(name);
            if (!_children.TryGetValue(name, out var child))
            {
                child = new DataWindowChild(dataObject, LibraryList);
                _children[name] = child;
            }
            return child;
        }

        // ---------------------------------------------------------------- state, import, export

        public DataWindowFullState GetFullState()
        {
            EnsureCreated();
            return DwFullStateWriter.Write(this);
        }

        public void SetFullState(DataWindowFullState state)
        {
            DwFullStateWriter.Read(this, state);
        }

        internal string FilterText
        {
            get => Definition?.Table.Get("filter");
            set => SetTableText("filter", value);
        }

        internal string SortText
        {
            get => Definition?.Table.Get("sort");
            set => SetTableText("sort", value);
        }

        private void SetTableText(string key, string value)
        {
            if (string.IsNullOrWhiteSpace(value)) Definition.Table.Items.RemoveAll(i => string.Equals(i.Key, key, StringComparison.OrdinalIgnoreCase));
            else Definition.Table.Set(key, DwValue.Str(value));
        }
        internal void SetDataWindowObjectName(string name) => _dataWindowObject = name ?? "";
        internal void SetDefinition(DwDefinition definition) { Definition = definition; _children.Clear(); }

        internal IEnumerable<KeyValuePair<string, DataWindowChild>> Children => _children;

        public int ImportString(string text) => ImportString(text, FileSaveAsType.Text);

        public int ImportString(string text, FileSaveAsType type)
        {
            EnsureCreated();
            return DwExport.Import(this, text, type);
        }

        public int SaveAs(string fileName, FileSaveAsType type, bool headings)
        {
            EnsureCreated();
            DwExport.Save(this, fileName, type, headings);
            return 1;
        }

        public int SaveAs(string fileName, FileSaveAsType type, bool headings, Encoding encoding)
        {
            EnsureCreated();
            DwExport.Save(this, fileName, type, headings, encoding);
            return 1;
        }

        internal string DataAsText(string separator, bool headings)
        {
            var sb = new StringBuilder();
            var columns = Definition.Columns;
            if (headings) sb.Append(string.Join(separator, columns.Select(c => c.Name))).Append("\r\n");
            foreach (var row in Data.Primary)
                sb.Append(string.Join(separator, row.Values.Select(v => AsString(v) ?? ""))).Append("\r\n");
            return sb.ToString();
        }

        public int AcceptText() => 1;
    }
}
