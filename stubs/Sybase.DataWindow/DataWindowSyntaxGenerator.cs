// Stands in for DataWindow .NET (Sybase.DataWindow.DataWindowSyntaxGenerator): DataWindow source built from a
// SELECT statement's result columns, read through the transaction's connection.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Sybase.DataWindow
{
    /// <summary>
    /// Builds DataWindow source from a SELECT by running it schema-only over the transaction's ODBC
    /// connection. Each result column's .NET type is mapped to a DataWindow type, and each column
    /// is named from the select-list text, which is parsed with regular expressions; the fallbacks
    /// are the reader's column name and then compute_NNNN. When the FROM clause holds one plain
    /// table, with or without an alias, columns that carry a database name are marked updatable,
    /// with key columns read from information_schema. The layout is fixed, one header text and one
    /// detail column per result column, left to right, and the style changes only processing: 1 for
    /// Grid, 0 otherwise.
    /// </summary>
    public static class DataWindowSyntaxGenerator
    {
        public static string DataWindowSyntaxFromSql(Transaction transaction, string sql, DataWindowStyle style)
        {
            if (transaction == null || !transaction.IsConnected)
                throw new TransactionException("The transaction is not connected.", -1, "The transaction is not connected.");
            var columns = new List<(string name, string type, string dbname)>();
            try
            {
                using (var command = transaction.CreateCommand(sql, false))
                using (var reader = command.ExecuteReader(CommandBehavior.SchemaOnly))
                {
                    DataTable schema = null;
                    try { schema = reader.GetSchemaTable(); } catch (Exception) { }
                    var selectItems = SelectItems(sql);
                    string singleTable = SingleTable(sql);
                    var correlations = Correlations(sql);
                    // A select list of one "table.*" names its columns table_column, as the painter expands it.
                    var star = selectItems != null && selectItems.Count == 1 ? Regex.Match(selectItems[0].Replace("\"", ""), @"^(?:\w+\.)?(?<table>\w+)\.\*$") : Match.Empty;
                    for (int i = 0; i < reader.FieldCount; i++)
                    {
                        string type = ColumnType(reader, schema, i);
                        string name, dbname;
                        if (star.Success)
                        {
                            string table = star.Groups["table"].Value.ToLowerInvariant(), column = reader.GetName(i).ToLowerInvariant();
                            name = table + "_" + column; dbname = table + "." + column;
                        }
                        else if (selectItems != null && selectItems.Count == reader.FieldCount) (name, dbname) = NameOf(selectItems[i], singleTable, correlations, i);
                        else { name = reader.GetName(i); dbname = singleTable == null ? name : singleTable + "." + name; }
                        if (string.IsNullOrEmpty(name)) name = "compute_" + (i + 1).ToString("0000", CultureInfo.InvariantCulture);
                        columns.Add((Unique(columns.Select(c => c.name), name.ToLowerInvariant()), type, dbname));
                    }
                }
            }
            catch (OdbcException ex)
            {
                throw new DbErrorException(ex.Message, Transaction.NativeCode(ex), ex.Message, sql, 0, DataBuffer.Primary);
            }
            // A SELECT from one table is updatable: that table, its columns, its primary key.
            string updateTable = OnlyTable(sql);
            var keys = updateTable == null ? new List<string>() : PrimaryKey(transaction, updateTable);
            return Write(columns, sql, style, updateTable, keys);
        }

        private static string Unique(IEnumerable<string> taken, string name)
        {
            var set = new HashSet<string>(taken, StringComparer.OrdinalIgnoreCase);
            if (!set.Contains(name)) return name;
            for (int i = 2; ; i++) if (!set.Contains(name + "_" + i)) return name + "_" + i;
        }

        private static string ColumnType(IDataRecord reader, DataTable schema, int i)
        {
            Type t = reader.GetFieldType(i);
            string dbType = (reader.GetDataTypeName(i) ?? "").ToLowerInvariant();
            int size = 0, scale = 0;
            if (schema != null && i < schema.Rows.Count)
            {
                var row = schema.Rows[i];
                if (schema.Columns.Contains("ColumnSize") && !(row["ColumnSize"] is DBNull)) size = Convert.ToInt32(row["ColumnSize"], CultureInfo.InvariantCulture);
                if (schema.Columns.Contains("NumericScale") && !(row["NumericScale"] is DBNull)) scale = Convert.ToInt32(row["NumericScale"], CultureInfo.InvariantCulture);
            }
            if (t == typeof(string) || t == typeof(char) || t == typeof(Guid))
                return "char(" + (size > 0 && size < 32767 ? size : 32766).ToString(CultureInfo.InvariantCulture) + ")";
            if (t == typeof(int) || t == typeof(short) || t == typeof(long) || t == typeof(byte) || t == typeof(bool)) return "long";
            if (t == typeof(decimal)) return "decimal(" + Math.Max(0, scale).ToString(CultureInfo.InvariantCulture) + ")";
            if (t == typeof(double) || t == typeof(float)) return "number";
            if (t == typeof(TimeSpan)) return "time";
            if (t == typeof(DateTime)) return dbType == "date" ? "date" : dbType.Contains("time") && !dbType.Contains("stamp") && !dbType.Contains("date") ? "time" : "datetime";
            if (t == typeof(byte[])) return "blob";
            return "char(32766)";
        }

        /// <summary>The select-list items of a plain SELECT (null when it can't be split).</summary>
        private static List<string> SelectItems(string sql)
        {
            var m = Regex.Match(sql, @"^\s*select\s+(distinct\s+)?(top\s+\d+\s+)?(?<list>.*?)\s+from\s", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (!m.Success) return null;
            return DataStore.SplitTopLevel(m.Groups["list"].Value).Select(s => s.Trim()).ToList();
        }

        /// <summary>The one table of the FROM clause, ignoring sys.dummy and the owner.</summary>
        private static string SingleTable(string sql)
        {
            var m = Regex.Match(sql, @"\sfrom\s+(?<from>.*?)(\swhere\s|\sorder\s+by\s|\sgroup\s+by\s|\shaving\s|$)", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (!m.Success) return null;
            var tables = DataStore.SplitTopLevel(m.Groups["from"].Value).Select(s => s.Trim().Split(' ')[0].Replace("\"", ""))
                .Where(s => !s.Equals("sys.dummy", StringComparison.OrdinalIgnoreCase) && s.Length > 0).ToList();
            if (tables.Count != 1 || tables[0].Contains("(")) return null;
            string table = tables[0];
            int dot = table.LastIndexOf('.');
            return (dot >= 0 ? table.Substring(dot + 1) : table).ToLowerInvariant();
        }

        /// <summary>The FROM clause's table as written when it is the only one (no join, no sys.dummy).</summary>
        private static string OnlyTable(string sql)
        {
            var m = Regex.Match(sql, @"\sfrom\s+(?<from>.*?)(\swhere\s|\sorder\s+by\s|\sgroup\s+by\s|\shaving\s|$)", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (!m.Success) return null;
            var tables = DataStore.SplitTopLevel(m.Groups["from"].Value).Select(t => t.Trim()).ToList();
            if (tables.Count != 1 || !Regex.IsMatch(tables[0], @"^[\w.""]+(\s+\w+)?$") || Regex.IsMatch(tables[0], @"\sjoin\s", RegexOptions.IgnoreCase)) return null;
            return tables[0].Split(' ')[0].Replace("\"", "");
        }

        /// <summary>The primary-key columns of a table, from the standard information schema.</summary>
        private static List<string> PrimaryKey(Transaction transaction, string table)
        {
            int dot = table.LastIndexOf('.');
            string owner = dot < 0 ? null : table.Substring(0, dot).ToLowerInvariant(), name = table.Substring(dot + 1).ToLowerInvariant();
            var keys = new List<string>();
            using (var command = transaction.CreateCommand(
                "SELECT k.column_name FROM information_schema.table_constraints c JOIN information_schema.key_column_usage k " +
                "ON k.constraint_name = c.constraint_name AND k.table_schema = c.table_schema AND k.table_name = c.table_name " +
                "WHERE c.constraint_type = 'PRIMARY KEY' AND lower(c.table_name) = ?" + (owner == null ? "" : " AND lower(c.table_schema) = ?") +
                " ORDER BY k.ordinal_position", false))
            {
                command.Parameters.Add(DataStore.NewParameter(name));
                if (owner != null) command.Parameters.Add(DataStore.NewParameter(owner));
                using (var reader = command.ExecuteReader())
                    while (reader.Read()) keys.Add(reader.GetString(0).ToLowerInvariant());
            }
            return keys;
        }

        /// <summary>The FROM clause's correlation names, each with its table ("dba.system_dbconnections dbc" gives dbc).</summary>
        private static Dictionary<string, string> Correlations(string sql)
        {
            var result = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            var m = Regex.Match(sql, @"\sfrom\s+(?<from>.*?)(\swhere\s|\sorder\s+by\s|\sgroup\s+by\s|\shaving\s|$)", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (!m.Success) return result;
            foreach (Match t in Regex.Matches(m.Groups["from"].Value.Replace("\"", ""),
                @"(?:^|,|\bjoin\b)\s*(?:\w+\.)?(?<table>\w+)\s+(?:as\s+)?(?<alias>(?!(?:on|join|inner|left|right|full|outer|cross|natural|key|using)\b)\w+)", RegexOptions.IgnoreCase))
                result[t.Groups["alias"].Value] = t.Groups["table"].Value.ToLowerInvariant();
            return result;
        }

        /// <summary>
        /// table.column gives name table_column and dbname table.column; an alias keeps the table prefix. A correlation
        /// name stands for its table: dbc.connection_name gives system_dbconnections_connection_name when the FROM clause
        /// has "dba.system_dbconnections dbc".
        /// </summary>
        private static (string name, string dbname) NameOf(string item, string singleTable, Dictionary<string, string> correlations, int index)
        {
            string alias = null, expression = item;
            var asMatch = Regex.Match(item, @"^(?<expr>.*)\s+as\s+(?<alias>[""\w]+)\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (asMatch.Success) { expression = asMatch.Groups["expr"].Value.Trim(); alias = asMatch.Groups["alias"].Value.Replace("\"", ""); }
            string plain = expression.Replace("\"", "");
            var colMatch = Regex.Match(plain, @"^(?:(?<owner>\w+)\.)?(?:(?<table>\w+)\.)(?<column>\w+)$");
            if (colMatch.Success)
            {
                string table = colMatch.Groups["table"].Value.ToLowerInvariant(), column = colMatch.Groups["column"].Value.ToLowerInvariant();
                if (correlations.TryGetValue(table, out string correlated)) table = correlated;
                return (table + "_" + (alias ?? column).ToLowerInvariant(), table + "." + column);
            }
            if (Regex.IsMatch(plain, @"^\w+$"))
                return ((alias ?? plain).ToLowerInvariant(), (singleTable == null ? "" : singleTable + ".") + plain.ToLowerInvariant());
            return (alias ?? "compute_" + (index + 1).ToString("0000", CultureInfo.InvariantCulture), null);
        }

        private static string Write(List<(string name, string type, string dbname)> columns, string sql, DataWindowStyle style, string updateTable, List<string> keys)
        {
            var sb = new StringBuilder();
            sb.Append("release 12;\r\n");
            sb.Append("datawindow(units=0 timer_interval=0 color=1073741824 processing=").Append(style == DataWindowStyle.Grid ? "1" : "0")
              .Append(" print.margin.left=110 print.margin.right=110 print.margin.top=96 print.margin.bottom=96 selected.mouse=no )\r\n");
            sb.Append("header(height=80 color=\"536870912\" )\r\nsummary(height=0 color=\"536870912\" )\r\nfooter(height=0 color=\"536870912\" )\r\ndetail(height=84 color=\"536870912\" )\r\n");
            sb.Append("table(");
            foreach (var c in columns)
            {
                sb.Append("column=(type=").Append(c.type);
                if (updateTable != null && c.dbname != null)
                {
                    sb.Append(" update=yes");
                    if (keys.Contains(c.dbname.Substring(c.dbname.LastIndexOf('.') + 1))) sb.Append(" key=yes");
                }
                sb.Append(" updatewhereclause=yes name=").Append(c.name);
                if (c.dbname != null) sb.Append(" dbname=").Append(DwSyntaxParser.Quote(c.dbname));
                sb.Append(" )\r\n ");
            }
            sb.Append("retrieve=").Append(DwSyntaxParser.Quote(sql));
            if (updateTable != null) sb.Append(" update=").Append(DwSyntaxParser.Quote(updateTable)).Append(" updatewhere=0 updatekeyinplace=no");
            sb.Append(" )\r\n");
            int x = 9;
            for (int i = 0; i < columns.Count; i++)
            {
                var c = columns[i];
                int width = c.type.StartsWith("char") ? 600 : 350;
                sb.Append("text(band=header alignment=\"0\" text=").Append(DwSyntaxParser.Quote(Heading(c.name)))
                  .Append(" border=\"0\" color=\"33554432\" x=\"").Append(x).Append("\" y=\"8\" height=\"64\" width=\"").Append(width)
                  .Append("\" name=").Append(c.name).Append("_t font.face=\"Tahoma\" font.height=\"-10\" background.mode=\"1\" background.color=\"536870912\" )\r\n");
                sb.Append("column(band=detail id=").Append(i + 1).Append(" alignment=\"0\" tabsequence=").Append((i + 1) * 10)
                  .Append(" border=\"0\" color=\"33554432\" x=\"").Append(x).Append("\" y=\"8\" height=\"68\" width=\"").Append(width)
                  .Append("\" format=\"[general]\" name=").Append(c.name)
                  .Append(" edit.limit=0 edit.case=any edit.autoselect=yes font.face=\"Tahoma\" font.height=\"-10\" background.mode=\"1\" background.color=\"536870912\" )\r\n");
                x += width + 14;
            }
            return sb.ToString();
        }

        private static string Heading(string name)
        {
            var words = name.Split(new[] { '_' }, StringSplitOptions.RemoveEmptyEntries);
            return string.Join(" ", words.Select(w => char.ToUpperInvariant(w[0]) + w.Substring(1)));
        }
    }
}
