// Stand-in for the PowerBuilder .NET runtime: the Transaction object and embedded SQL (PBSQL select/
// insert/update/delete, dynamic cursors) run over ODBC through the DataWindow stand-in's Transaction, with
// SQL Anywhere syntax rewritten by WeldaVan.SqlTranslation.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.Odbc;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using Sybase.PowerBuilder.DB;

namespace Sybase.PowerBuilder
{
    /// <summary>PowerScript Transaction: connection settings, the SQLCA result fields, and the connection itself.</summary>
    public class PBTransaction : PBNonVisualObject
    {
        public PBString DBMS = new PBString("");
        public PBString Database = new PBString("");
        public PBString UserID = new PBString("");
        public PBString DBPass = new PBString("");
        public PBString LogID = new PBString("");
        public PBString LogPass = new PBString("");
        public PBString ServerName = new PBString("");
        public PBString DBParm = new PBString("");
        public PBString Lock = new PBString("");
        public PBBoolean AutoCommit = new PBBoolean(false);
        public PBLong SQLCode = new PBLong(0);
        public PBLong SQLDBCode = new PBLong(0);
        public PBString SQLErrText = new PBString("");
        public PBLong SQLNRows = new PBLong(0);
        public PBString SQLReturnData = new PBString("");

        internal Sybase.DataWindow.Transaction dw;
        public PBTransaction() { }
        /// <summary>A transaction object on the same connection as another.</summary>
        public PBTransaction(PBTransaction other)
        {
            if (other == null) return;
            dw = other.dw; DBMS = other.DBMS; Database = other.Database; DBParm = other.DBParm; AutoCommit = other.AutoCommit;
            LogID = other.LogID; LogPass = other.LogPass; UserID = other.UserID; DBPass = other.DBPass; ServerName = other.ServerName;
        }
        /// <summary>The DataWindow stand-in's transaction this one runs on (for DataStores bound to it).</summary>
        public Sybase.DataWindow.Transaction DataWindowTransaction { get { return dw; } }
        internal static PBTransaction LastConnected;

        /// <summary>SQLPreview event: runs before each embedded statement.</summary>
        public virtual PBLong sqlpreview(PBSQLFunctionValue sqlfunc, PBString sqlsyntax) { return new PBLong(0); }

        public bool IsConnected { get { return dw != null && dw.IsConnected; } }

        internal void SetResult(long code, long dbcode, string text, long rows)
        {
            SQLCode = new PBLong((int)code); SQLDBCode = new PBLong((int)dbcode); SQLErrText = new PBString(text ?? ""); SQLNRows = new PBLong((int)rows);
        }

        /// <summary>The ODBC connect string: DBParm's ConnectString='...' (else DSN=Database), with UserID/DBPass filled in.</summary>
        internal string ConnectString()
        {
            string parm = DBParm;
            var m = Regex.Match(parm ?? "", @"ConnectString\s*=\s*'([^']*)'", RegexOptions.IgnoreCase);
            string cs = m.Success ? m.Groups[1].Value : (parm ?? "").Contains("=") ? (string)parm : ("DSN=" + (string)Database);
            if (!Regex.IsMatch(cs, @"(^|;)\s*(UID|LogId)\s*=", RegexOptions.IgnoreCase) && !string.IsNullOrEmpty(LogID)) cs += ";UID=" + (string)LogID;
            if (!Regex.IsMatch(cs, @"(^|;)\s*(PWD|Password)\s*=", RegexOptions.IgnoreCase) && !string.IsNullOrEmpty(LogPass)) cs += ";PWD=" + (string)LogPass;
            return cs;
        }

        /// <summary>CONNECT USING this transaction.</summary>
        public PBLong Connect()
        {
            if (IsConnected) { SetResult(-1, -1, "Transaction already connected", 0); return SQLCode; }
            var t = new Sybase.DataWindow.Transaction();
            t.DbParameter = "ConnectString='" + ConnectString() + "'";
            t.AutoCommit = AutoCommit;
            try { t.Connect(); }
            catch (Exception ex)
            {
                var te = ex as Sybase.DataWindow.TransactionException;
                SetResult(-1, te != null ? te.SqlDbCode : -1, ex.Message, 0);
                return SQLCode;
            }
            dw = t; LastConnected = this;
            SetResult(0, 0, "", 0);
            return SQLCode;
        }

        public PBLong Disconnect()
        {
            if (!IsConnected) { SetResult(-1, -1, "Transaction not connected", 0); return SQLCode; }
            try { dw.Disconnect(); SetResult(0, 0, "", 0); } catch (Exception ex) { SetResult(-1, -1, ex.Message, 0); }
            if (LastConnected == this) LastConnected = null;
            dw = null;
            return SQLCode;
        }

        public PBLong Commit()
        {
            if (!IsConnected) { SetResult(-1, -1, "Transaction not connected", 0); return SQLCode; }
            try { dw.Commit(); SetResult(0, 0, "", 0); } catch (Exception ex) { SetResult(-1, -1, ex.Message, 0); }
            return SQLCode;
        }

        public PBLong Rollback()
        {
            if (!IsConnected) { SetResult(-1, -1, "Transaction not connected", 0); return SQLCode; }
            try { dw.Rollback(); SetResult(0, 0, "", 0); } catch (Exception ex) { SetResult(-1, -1, ex.Message, 0); }
            return SQLCode;
        }

        static readonly MethodInfo createCommand = typeof(Sybase.DataWindow.Transaction).GetMethod("CreateCommand", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);

        internal OdbcCommand Command(string sql, bool forUpdate)
        {
            if (AutoCommit != dw.AutoCommit) dw.AutoCommit = AutoCommit;
            return (OdbcCommand)createCommand.Invoke(dw, new object[] { sql, forUpdate });
        }

        /// <summary>Runs sql with ? parameters; reader gets the open reader. Sets SQLCode etc.; false on error.</summary>
        internal bool Run(string sql, object[] args, bool query, Action<IDataReader> reader)
        {
            if (!IsConnected) { SetResult(-1, -1, "Transaction not connected", 0); return false; }
            try
            {
                using (var cmd = Command(sql, !query))
                {
                    foreach (var a in args) cmd.Parameters.Add(new OdbcParameter { Value = a ?? DBNull.Value });
                    if (query)
                    {
                        using (var r = cmd.ExecuteReader()) reader(r);
                    }
                    else
                    {
                        int n = cmd.ExecuteNonQuery();
                        // An UPDATE or DELETE that touches no row succeeds (SQLCode 0, SQLNRows 0); 100 is for a row not found.
                        SetResult(0, 0, "", Math.Max(n, 0));
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                var inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                var oe = inner as OdbcException;
                var te = inner as Sybase.DataWindow.TransactionException;
                SetResult(-1, oe != null && oe.Errors.Count > 0 ? oe.Errors[0].NativeError : te != null ? te.SqlDbCode : -1, inner.Message, 0);
                return false;
            }
        }

        /// <summary>
        /// As PowerBuilder's SyntaxFromSQL does for a SELECT from one table: that table becomes the update table and its
        /// primary-key columns (read from the catalog) the key columns.
        /// </summary>
        string UpdatableSyntax(string syntax)
        {
            if (syntax == null || syntax.Contains(" update=\"")) return syntax;
            var tables = new HashSet<string>();
            foreach (Match m in Regex.Matches(syntax, @"dbname=""(\w+)\.\w+""")) tables.Add(m.Groups[1].Value.ToLowerInvariant());
            if (tables.Count != 1) return syntax;
            string table = tables.First();
            var keys = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            Run("select kcu.column_name from information_schema.table_constraints tc join information_schema.key_column_usage kcu " +
                "on kcu.constraint_name = tc.constraint_name and kcu.table_schema = tc.table_schema and kcu.table_name = tc.table_name " +
                "where tc.constraint_type = 'PRIMARY KEY' and tc.table_schema = 'dba' and tc.table_name = ?", new object[] { table }, true,
                r => { while (r.Read()) keys.Add(r.GetString(0)); });
            syntax = Regex.Replace(syntax, @"(column=\(type=\S+) (updatewhereclause=yes name=\w+ dbname=""" + table + @"\.(\w+)"")",
                m => m.Groups[1].Value + " update=yes" + (keys.Contains(m.Groups[3].Value) ? " key=yes" : "") + " " + m.Groups[2].Value, RegexOptions.IgnoreCase);
            var rm = Regex.Match(syntax, @"retrieve=""(?:[^""~]|~.)*""");
            if (rm.Success) syntax = syntax.Insert(rm.Index + rm.Length, " update=\"" + table + "\" updatewhere=0 updatekeyinplace=no");
            return syntax;
        }

        /// <summary>Builds DataWindow source for a SELECT (the columns' types are read from the result).</summary>
        public PBString SyntaxFromSQL(PBString sql, PBString presentation, ref PBString errors)
        {
            errors = new PBString("");
            string syntax = null; string err = null;
            try
            {
                if (!IsConnected) throw new InvalidOperationException("Transaction not connected");
                // This stub ignores the presentation argument, so every result uses the grid
                // style; PowerBuilder's SyntaxFromSQL takes the style from the presentation
                // string, such as style(type=tabular).
                syntax = UpdatableSyntax(Sybase.DataWindow.DataWindowSyntaxGenerator.DataWindowSyntaxFromSql(dw, sql, Sybase.DataWindow.DataWindowStyle.Grid));
            }
            catch (Exception ex) { err = (ex.InnerException ?? ex).Message; }
            if (err != null) { errors = new PBString(err); return new PBString(""); }
            return new PBString(syntax);
        }
    }

    public class PBDynamicStagingArea : PBNonVisualObject
    {
        internal string Sql = "";
        internal PBTransaction Transaction;
    }

    /// <summary>Dynamic description area: the values and types of the current row of a dynamic cursor.</summary>
    public class PBDynamicDescriptionArea : PBNonVisualObject
    {
        public PBInt NumInputs = new PBInt(0);
        public PBInt NumOutputs = new PBInt(0);
        public PBArray InParmType = new PBUnboundedArray(typeof(PBParmTypeValue));
        public PBArray OutParmType = new PBUnboundedArray(typeof(PBParmTypeValue));
        internal object[] row = new object[0];
        object At(PBInt i) { int k = (int)i - 1; return k >= 0 && k < row.Length ? row[k] : null; }
        public PBString GetDynamicString(PBInt i) { var v = At(i); return v == null ? new PBString() : new PBString(PBSystemFunctions.ToText(v)); }
        public PBDouble GetDynamicNumber(PBInt i) { var v = At(i); return v == null ? new PBDouble() : new PBDouble(v); }
        public PBDate GetDynamicDate(PBInt i) { var v = At(i); return v == null ? new PBDate() : new PBDate(v); }
        public PBTime GetDynamicTime(PBInt i) { var v = At(i); return v == null ? new PBTime() : new PBTime(v); }
        public PBDateTime GetDynamicDateTime(PBInt i) { var v = At(i); return v == null ? new PBDateTime() : new PBDateTime(v); }
    }
}

namespace Sybase.PowerBuilder.DB
{
    public enum DBFetchDirection { Forward, Next = Forward, Prior, First, Last }

    public class DBOutputVarInfo
    {
        public bool HasIndicator;
        public DBOutputVarInfo(bool includeNullInfo) { HasIndicator = includeNullInfo; }
        public DBOutputVarInfo() { }
    }

    /// <summary>An embedded SQL statement: its text between host variables and the host variables.</summary>
    public class DBStatement
    {
        public string[] Parts;
        public IPBValue[] HostVariables;
        public DBOutputVarInfo[] Outputs;
        public string CursorName;
        public DBFetchDirection Direction;
        public DBStatement(string[] parts, IPBValue[] hostVariables) { Parts = parts ?? new string[0]; HostVariables = hostVariables ?? new IPBValue[0]; }
        public DBStatement(string[] parts) : this(parts, null) { }
        public DBStatement(string text, IPBValue[] hostVariables) : this(new[] { text }, hostVariables) { }
        public DBStatement(string text) { Parts = new[] { text ?? "" }; HostVariables = new IPBValue[0]; CursorName = text; }
        public DBStatement(string cursor, DBFetchDirection direction) : this(cursor) { Direction = direction; }
        public DBStatement(DBStatement inner, DBOutputVarInfo[] outputs) { Parts = inner.Parts; HostVariables = inner.HostVariables; Outputs = outputs; }

        /// <summary>The SQL text with a ? for each host variable, and the host variables' values.</summary>
        internal string Sql(IPBValue[] inputs, out object[] args)
        {
            var vars = inputs ?? HostVariables ?? new IPBValue[0];
            var sb = new StringBuilder();
            var list = new List<object>();
            for (int i = 0; i < Parts.Length; i++)
            {
                sb.Append(Parts[i]);
                if (i < Parts.Length - 1)
                {
                    var v = i < vars.Length ? vars[i] : null;
                    // "? IS NULL" gives the parameter no type the server could infer: take the host variable's.
                    if (Regex.IsMatch(Parts[i + 1], @"^\s*is\s+(not\s+)?null\b", RegexOptions.IgnoreCase))
                        sb.Append("CAST(? AS ").Append(v is PBString ? "VARCHAR" : v is PBDate ? "DATE" : v is PBDateTime ? "TIMESTAMP" : v is PBTime ? "TIME" : "NUMERIC").Append(')');
                    else
                        sb.Append('?');
                    list.Add(v == null || v.IsNullValue ? null : ToDb(v.ObjectValue));
                }
            }
            args = list.ToArray();
            return sb.ToString();
        }

        static object ToDb(object o)
        {
            if (o is TimeSpan) return new DateTime(1900, 1, 1).Add((TimeSpan)o);
            if (o is bool) return (bool)o ? 1 : 0;
            return o;
        }
    }

    public class DBCursor
    {
        public string Name;
        internal PBDynamicStagingArea Staging;
        internal List<object[]> Rows;
        internal int Position;
        public DBCursor(string name, PBDynamicStagingArea staging) { Name = name; Staging = staging; }
        public DBCursor(string name) { Name = name; }
    }

    /// <summary>Runs embedded SQL on a transaction, as the PowerScript statements do.</summary>
    public static class PBSQL
    {
        static PBTransaction Tr(object[] rest)
        {
            for (int i = rest.Length - 1; i >= 0; i--) if (rest[i] is PBTransaction) return (PBTransaction)rest[i];
            // With no transaction among the arguments, this stub falls back to whichever
            // transaction connected last, or to none once that one disconnects; PowerBuilder runs
            // a statement that has no USING clause on SQLCA.
            return PBTransaction.LastConnected;
        }

        /// <summary>SELECT ... INTO: the first row's columns go to the output variables (SQLCode 100 when there is none).</summary>
        public static void Select(object rt, DBStatement statement, params object[] rest)
        {
            var tr = Tr(rest);
            var arrays = new List<IPBValue[]>();
            foreach (var r in rest) if (r is IPBValue[]) arrays.Add((IPBValue[])r);
            IPBValue[] inputs = arrays.Count >= 2 ? arrays[0] : null;
            IPBValue[] outputs = arrays.Count >= 1 ? arrays[arrays.Count - 1] : new IPBValue[0];
            PBDataType[] types = null;
            foreach (var r in rest) if (r is PBDataType[]) types = (PBDataType[])r;
            object[] args;
            string sql = statement.Sql(inputs, out args);
            if (tr == null) return;
            tr.Run(sql, args, true, reader =>
            {
                if (!reader.Read()) { tr.SetResult(100, 0, "Row not found", 0); return; }
                // This stub reads only the first row, ignores any later rows and still reports
                // success; PowerBuilder's SELECT INTO reports an error (SQLCode -1) when the query
                // returns more than one row.
                for (int i = 0; i < outputs.Length && i < reader.FieldCount; i++)
                {
                    object v = reader.IsDBNull(i) ? null : reader.GetValue(i);
                    var target = outputs[i] != null ? (IPBValue)Activator.CreateInstance(outputs[i].GetType()) : OfType(types, i);
                    target.AssignFrom(v);
                    outputs[i] = target;
                }
                tr.SetResult(0, 0, "", 1);
            });
        }

        /// <summary>An empty output variable of the declared type (when the caller left the slot empty).</summary>
        static IPBValue OfType(PBDataType[] types, int i)
        {
            var t = types != null && i < types.Length ? types[i] : PBDataType.Any;
            switch (t)
            {
                case PBDataType.String: return new PBString();
                case PBDataType.Int: return new PBInt();
                case PBDataType.Long: return new PBLong();
                case PBDataType.Decimal: return new PBDecimal();
                case PBDataType.Date: return new PBDate();
                case PBDataType.DateTime: return new PBDateTime();
                case PBDataType.Time: return new PBTime();
                case PBDataType.Double: return new PBDouble();
                case PBDataType.Boolean: return new PBBoolean();
                default: return new PBAny();
            }
        }

        static void Exec(DBStatement statement, object[] rest)
        {
            var tr = Tr(rest);
            IPBValue[] inputs = null;
            foreach (var r in rest) if (r is IPBValue[]) inputs = (IPBValue[])r;
            object[] args;
            string sql = statement.Sql(inputs, out args);
            if (tr == null) return;
            tr.Run(sql, args, false, null);
        }
        public static void Insert(object rt, DBStatement statement, params object[] rest) { Exec(statement, rest); }
        public static void Update(object rt, DBStatement statement, params object[] rest) { Exec(statement, rest); }
        public static void Delete(object rt, DBStatement statement, params object[] rest) { Exec(statement, rest); }
        public static void Execute(object rt, DBStatement statement, params object[] rest) { Exec(statement, rest); }
        public static void Commit(object rt, PBTransaction tr) { if (tr != null) tr.Commit(); }
        public static void Rollback(object rt, PBTransaction tr) { if (tr != null) tr.Rollback(); }
        public static void Connect(object rt, PBTransaction tr) { if (tr != null) tr.Connect(); }
        public static void Disconnect(object rt, PBTransaction tr) { if (tr != null) tr.Disconnect(); }
        /// <summary>DISCONNECT through the legacy "stop" entry.</summary>
        public static void Stop(object rt, PBTransaction tr) { if (tr != null && tr.IsConnected) tr.Disconnect(); }

        public static void Prepare(object rt, PBDynamicStagingArea sa, string sql, PBTransaction tr) { sa.Sql = sql ?? ""; sa.Transaction = tr; if (tr != null) tr.SetResult(0, 0, "", 0); }
        /// <summary>
        /// DESCRIBE does nothing in this stub, so NumInputs, InParmType, NumOutputs and OutParmType
        /// stay as they were until OpenDynamically4 fills the output side. PowerBuilder's DESCRIBE
        /// fills both the input and output counts and types from the prepared statement.
        /// </summary>
        public static void Describe(object rt, PBDynamicStagingArea sa, PBDynamicDescriptionArea da) { }

        /// <summary>OPEN DYNAMIC cursor USING DESCRIPTOR: runs the prepared SELECT and keeps its rows.</summary>
        public static void OpenDynamically4(object rt, DBCursor cursor, DBStatement statement, PBDynamicDescriptionArea da)
        {
            var tr = cursor.Staging != null ? cursor.Staging.Transaction : PBTransaction.LastConnected;
            cursor.Rows = new List<object[]>(); cursor.Position = 0;
            if (tr == null) return;
            var types = new List<PBParmType>();
            // This stub runs the prepared SQL with no parameters, so the statement argument and
            // any input values in the descriptor are ignored. PowerBuilder's OPEN ... USING
            // DESCRIPTOR binds the input parameters held in the description area.
            tr.Run(cursor.Staging.Sql, new object[0], true, reader =>
            {
                for (int i = 0; i < reader.FieldCount; i++)
                {
                    var t = reader.GetFieldType(i);
                    types.Add(t == typeof(string) ? PBParmType.String : t == typeof(DateTime) ? PBParmType.DateTime : t == typeof(TimeSpan) ? PBParmType.Time : PBParmType.Number);
                }
                while (reader.Read()) { var row = new object[reader.FieldCount]; for (int i = 0; i < row.Length; i++) row[i] = reader.IsDBNull(i) ? null : reader.GetValue(i); cursor.Rows.Add(row); }
                tr.SetResult(0, 0, "", cursor.Rows.Count);
            });
            da.NumOutputs = new PBInt((short)types.Count);
            da.OutParmType.Clear();
            foreach (var t in types) da.OutParmType.Add(new PBParmTypeValue(t));
        }

        /// <summary>
        /// This stub ignores the statement argument, and with it any FIRST, PRIOR or LAST
        /// direction, so each call returns the next buffered row. PowerBuilder's FETCH moves in the
        /// direction named, where the DBMS supports it.
        /// </summary>
        public static void Fetch(object rt, DBCursor cursor, DBStatement statement, PBDynamicDescriptionArea da)
        {
            var tr = cursor.Staging != null ? cursor.Staging.Transaction : PBTransaction.LastConnected;
            if (cursor.Rows == null || cursor.Position >= cursor.Rows.Count) { if (tr != null) tr.SetResult(100, 0, "No more rows", 0); return; }
            da.row = cursor.Rows[cursor.Position++];
            if (tr != null) tr.SetResult(0, 0, "", 1);
        }

        /// <summary>
        /// In this stub, CLOSE leaves SQLCode, SQLErrText and SQLNRows as they were; PowerBuilder's
        /// CLOSE sets them like any other embedded SQL statement.
        /// </summary>
        public static void Close(object rt, DBCursor cursor) { cursor.Rows = null; cursor.Position = 0; }
    }
}
