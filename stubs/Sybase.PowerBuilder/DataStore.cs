// Stand-in for the PowerBuilder .NET runtime: DataStore (PBDataStore) on top of the DataWindow stand-in
// (Sybase.DataWindow.DataStore does the data work). DataWindow objects come from the session's libraries
// (folders of .srd sources) or, as 006 does, from the rows of dba.system_reportdefs.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Sybase.DataWindow;

namespace Sybase.PowerBuilder.WinWebDataWindowCommon
{
    public interface IPBDataStore { }
    public interface IPBDataWindowControl { }

    public class PBDataStore : PBNonVisualObject, IPBDataStore
    {
        readonly DataStore dw = new DataStore();
        PBTransaction tr;
        string dataObject = "";
        /// <summary>The DataWindow stand-in's DataStore doing the work.</summary>
        public DataStore Engine { get { return dw; } }

        public PBDataStore() { }

        // ---- events (overridden by the PowerScript descendants)
        public virtual PBLong itemchanged(PBLong row, PBDWObject dwo, PBString data) { return new PBLong(0); }
        public virtual PBLong retrievestart() { return new PBLong(0); }
        public virtual PBLong retrieveend(PBLong rowcount) { return new PBLong(0); }
        public virtual PBLong updatestart() { return new PBLong(0); }
        public virtual PBLong updateend(PBLong inserted, PBLong updated, PBLong deleted) { return new PBLong(0); }
        public virtual PBLong dberror(PBLong sqldbcode, PBString sqlerrtext, PBString sqlsyntax, PBDWBufferValue buffer, PBLong row) { return new PBLong(0); }
        public virtual PBLong sqlpreview(PBSQLPreviewFunctionValue request, PBSQLPreviewTypeValue sqltype, PBString sqlsyntax, PBDWBufferValue buffer, PBLong row) { return new PBLong(0); }
        public virtual PBLong sqlpreview(PBSQLFunctionValue sqlfunc, PBString sqlsyntax) { return new PBLong(0); }

        // ---- definition
        public PBString DataObject
        {
            get { return new PBString(dataObject); }
            set
            {
                dataObject = (string)value ?? "";
                if (dataObject.Trim() == "") { dw.DataWindowObject = ""; return; }
                string syntax = FindDefinition(dataObject);
                if (syntax != null) dw.Create(syntax);
            }
        }

        string FindDefinition(string name)
        {
            var session = PBSessionBase.GetCurrentSession();
            try
            {
                dw.LibraryList = LibraryFolders(session != null ? session.LibraryList : "");
                dw.DataWindowObject = name;
                return dw.Syntax;
            }
            catch (Exception) { }
            return ReportDefinitions.Load(tr != null && tr.IsConnected ? tr : PBTransaction.LastConnected, name);
        }

        /// <summary>The session's libraries, relative ones taken beside the application's assembly.</summary>
        internal static string LibraryFolders(string list)
        {
            var asm = PBSessionBase.MainAssembly;
            string dir = asm != null && !string.IsNullOrEmpty(asm.Location) ? System.IO.Path.GetDirectoryName(asm.Location) : AppDomain.CurrentDomain.BaseDirectory;
            return string.Join(";", (list ?? "").Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(l => l.Trim().Replace('\\', System.IO.Path.DirectorySeparatorChar))
                .SelectMany(l => new[] { l, System.IO.Path.Combine(dir, System.IO.Path.GetFileName(l)) }));
        }

        public PBInt Create(PBString syntax) { PBString e = null; return Create(syntax, ref e); }
        public PBInt Create(PBString syntax, ref PBString errors)
        {
            try { dw.Create(syntax); errors = new PBString(""); return new PBInt(1); }
            catch (Exception ex) { errors = new PBString(ex.Message); return new PBInt(-1); }
        }
        public PBString Describe(PBString properties) { try { return new PBString(dw.Describe(properties)); } catch (Exception) { return new PBString("!"); } }
        public PBString Modify(PBString modify) { try { return new PBString(dw.Modify(modify)); } catch (Exception ex) { return new PBString(ex.Message); } }
        public PBString GetSQLSelect() { try { return new PBString(dw.GetSqlSelect()); } catch (Exception) { return new PBString(""); } }
        string sqlPreview;
        /// <summary>Replaces the statement about to run (in sqlpreview).</summary>
        public PBInt SetSQLPreview(PBString sql) { sqlPreview = sql; return new PBInt(1); }
        public virtual PBInt SetSQLSelect(PBString sql) { try { dw.SetSqlSelect(sql); return new PBInt(1); } catch (Exception) { return new PBInt(-1); } }

        // ---- transaction, retrieve, update
        public PBInt SetTransObject(PBTransaction t)
        {
            if (t == null) return new PBInt(-1);
            tr = t;
            if (t.DataWindowTransaction != null) dw.SetTransaction(t.DataWindowTransaction);
            return new PBInt(1);
        }
        /// <summary>
        /// SetTrans does the same as SetTransObject here; in PowerBuilder, SetTrans instead makes
        /// the DataWindow connect and disconnect on its own for each Retrieve or Update, using a
        /// copy of the transaction's values.
        /// </summary>
        public PBInt SetTrans(PBTransaction t) { return SetTransObject(t); }

        void Bind() { if (tr != null && tr.DataWindowTransaction != null) dw.SetTransaction(tr.DataWindowTransaction); }

        public PBLong Retrieve(params object[] args)
        {
            if (!dw.IsCreated) return new PBLong(-1);
            Bind();
            long start = (long)retrievestart();
            if (start == 1) return new PBLong(0);
            if (start != 2) dw.Reset();
            var values = args.Select(a => a is PBArray ? (object)((PBArray)a).ToArray().Select(PBSystemFunctions.Raw).ToArray() : PBSystemFunctions.Raw(a)).ToArray();
            int n;
            try { n = dw.Retrieve(values); }
            catch (Exception ex)
            {
                var te = ex as TransactionException;
                dberror(new PBLong(te != null ? te.SqlDbCode : -1), new PBString(te != null ? te.SqlErrorText : ex.Message), GetSQLSelect(), new PBDWBufferValue(PBDWBuffer.Primary), new PBLong(0));
                return new PBLong(-1);
            }
            retrieveend(new PBLong(n));
            return new PBLong(dw.RowCount);
        }

        public PBInt Update() { return Update(true, true); }
        public PBInt Update(PBBoolean acceptText) { return Update(acceptText, true); }
        public PBInt Update(PBBoolean acceptText, PBBoolean resetFlag)
        {
            if (!dw.IsCreated) return new PBInt(-1);
            Bind();
            if ((long)updatestart() == 1) return new PBInt(0);
            try { dw.UpdateData((bool)acceptText, (bool)resetFlag); }
            catch (Exception ex)
            {
                var te = ex as TransactionException;
                var de = ex as DbErrorException;
                // dberror always gets an empty sqlsyntax, the primary buffer and row 0 here,
                // whereas PowerBuilder passes the statement that failed and the buffer and row it
                // was for.
                dberror(new PBLong(te != null ? te.SqlDbCode : de != null ? de.SqlDbCode : -1), new PBString(te != null ? te.SqlErrorText : ex.Message), new PBString(""), new PBDWBufferValue(PBDWBuffer.Primary), new PBLong(0));
                if (tr != null) tr.SetResult(-1, te != null ? te.SqlDbCode : -1, ex.Message, 0);
                return new PBInt(-1);
            }
            // updateend always gets 0 for the inserted, updated and deleted counts here;
            // PowerBuilder passes the numbers of rows the update actually inserted, updated and
            // deleted.
            updateend(new PBLong(0), new PBLong(0), new PBLong(0));
            return new PBInt(1);
        }
        public PBInt ResetUpdate() { dw.ResetUpdateStatus(); return new PBInt(1); }
        public PBInt Reset() { dw.Reset(); return new PBInt(1); }
        public PBInt AcceptText() { return new PBInt(dw.AcceptText()); }

        // ---- rows
        public PBLong RowCount() { return new PBLong(dw.IsCreated ? dw.RowCount : 0); }
        public PBLong DeletedCount() { return new PBLong(dw.IsCreated ? dw.DeletedCount : 0); }
        public PBLong ModifiedCount() { return new PBLong(dw.IsCreated ? dw.ModifiedCount : 0); }
        public PBLong GetRow() { return new PBLong(dw.IsCreated ? dw.GetRow() : 0); }
        public PBInt SetRow(PBLong row) { try { dw.SetRow((int)row); return new PBInt(1); } catch (Exception) { return new PBInt(-1); } }
        /// <summary>Inserts a row; the first row of an empty DataStore becomes the current row.</summary>
        public PBLong InsertRow(PBLong before)
        {
            try { bool first = dw.GetRow() == 0; int r = dw.InsertRow((int)before); if (first) dw.SetRow(r); return new PBLong(r); }
            catch (Exception) { return new PBLong(-1); }
        }
        public PBInt DeleteRow(PBLong row) { try { return new PBInt(dw.DeleteRow((int)row) ? 1 : -1); } catch (Exception) { return new PBInt(-1); } }
        public PBLong Find(PBString expression, PBLong start, PBLong end) { try { return new PBLong(dw.FindRow(expression, (int)start, (int)end)); } catch (Exception) { return new PBLong(-1); } }
        public PBInt SetFilter(PBString f) { try { dw.SetFilter(f); return new PBInt(1); } catch (Exception) { return new PBInt(-1); } }
        public PBInt Filter() { try { return new PBInt((short)dw.Filter()); } catch (Exception) { return new PBInt(-1); } }
        public PBInt SetSort(PBString s) { try { dw.SetSort(s); return new PBInt(1); } catch (Exception) { return new PBInt(-1); } }
        public PBInt Sort() { try { return new PBInt((short)dw.Sort()); } catch (Exception) { return new PBInt(-1); } }
        public PBInt ShareData(object other)
        {
            var ds = other as PBDataStore;
            if (ds == null) return new PBInt(-1);
            try { return new PBInt((short)dw.ShareData(ds.dw)); } catch (Exception) { return new PBInt(-1); }
        }

        // ---- items
        static DataBuffer Buf(PBDWBufferValue b) { return (object)b == null ? DataBuffer.Primary : (DataBuffer)(int)(PBDWBuffer)b; }
        string Col(object column)
        {
            var raw = PBSystemFunctions.Raw(column);
            if (raw is string) return (string)raw;
            int n = Convert.ToInt32(raw);
            if (n <= 0) return "0";
            return dw.Describe("#" + n + ".Name");
        }
        object Get(PBLong row, object column, PBDWBufferValue buffer, PBBoolean original) { return Value((int)row, Col(column), Buf(buffer), (object)original != null && (bool)original); }

        /// <summary>The item as a .NET value of its column's type (null for a null item).</summary>
        object Value(int row, string c, DataBuffer b, bool o)
        {
            if (dw.IsItemNull(row, c, b, o)) return null;
            string t = (dw.Describe(c + ".ColType") ?? "").ToLowerInvariant();
            if (t == "date" || t == "datetime" || t == "timestamp") return dw.GetItemDateTime(row, c, b, o);
            if (t == "time") return dw.GetItemDateTime(row, c, b, o).TimeOfDay;
            if (t.StartsWith("decimal") || t.StartsWith("number") || t == "long" || t == "ulong" || t == "int" || t.StartsWith("real") || t == "double")
                return dw.GetItemDecimal(row, c, b, o);
            return dw.GetItemString(row, c, b, o);
        }
        public PBString GetItemString(PBLong row, object column) { return GetItemString(row, column, null, false); }
        public PBString GetItemString(PBLong row, object column, PBDWBufferValue buffer, PBBoolean original)
        {
            var v = Get(row, column, buffer, original);
            return v == null ? new PBString() : new PBString(PBSystemFunctions.ToText(v));
        }
        public PBDouble GetItemNumber(PBLong row, object column) { return GetItemNumber(row, column, null, false); }
        public PBDouble GetItemNumber(PBLong row, object column, PBDWBufferValue buffer, PBBoolean original) { var v = Get(row, column, buffer, original); return v == null ? new PBDouble() : new PBDouble(v); }
        public PBDecimal GetItemDecimal(PBLong row, object column) { return GetItemDecimal(row, column, null, false); }
        public PBDecimal GetItemDecimal(PBLong row, object column, PBDWBufferValue buffer, PBBoolean original) { var v = Get(row, column, buffer, original); return v == null ? new PBDecimal() : new PBDecimal(v); }
        public PBDateTime GetItemDateTime(PBLong row, object column) { return GetItemDateTime(row, column, null, false); }
        public PBDateTime GetItemDateTime(PBLong row, object column, PBDWBufferValue buffer, PBBoolean original) { var v = Get(row, column, buffer, original); return v == null ? new PBDateTime() : new PBDateTime(v); }
        public PBDate GetItemDate(PBLong row, object column) { return GetItemDate(row, column, null, false); }
        public PBDate GetItemDate(PBLong row, object column, PBDWBufferValue buffer, PBBoolean original) { var v = Get(row, column, buffer, original); return v == null ? new PBDate() : new PBDate(v); }
        public PBTime GetItemTime(PBLong row, object column) { return GetItemTime(row, column, null, false); }
        public PBTime GetItemTime(PBLong row, object column, PBDWBufferValue buffer, PBBoolean original) { var v = Get(row, column, buffer, original); return v == null ? new PBTime() : new PBTime(v); }

        public PBInt SetItem(PBLong row, object column, object value)
        {
            try { dw.SetItem((int)row, Col(column), PBSystemFunctions.Raw(value)); return new PBInt(1); }
            catch (Exception) { return new PBInt(-1); }
        }
        public PBDWItemStatusValue GetItemStatus(PBLong row, object column, PBDWBufferValue buffer)
        {
            try { return new PBDWItemStatusValue((PBDWItemStatus)(int)dw.GetItemStatus((int)row, Col(column), Buf(buffer))); }
            catch (Exception) { return new PBDWItemStatusValue(); }
        }
        public PBInt SetItemStatus(PBLong row, object column, PBDWBufferValue buffer, PBDWItemStatusValue status)
        {
            try
            {
                string c = Col(column);
                if (c == "0") dw.SetRowStatus((int)row, Buf(buffer), (RowStatus)(int)(PBDWItemStatus)status);
                else dw.SetItemStatus((int)row, c, Buf(buffer), (ItemStatus)(int)(PBDWItemStatus)status);
                return new PBInt(1);
            }
            catch (Exception) { return new PBInt(-1); }
        }

        // ---- state and import/export
        public PBLong GetFullState(ref PBBlob state) { try { state = new PBBlob(dw.GetFullState().ToByteArray()); return new PBLong(state.Length); } catch (Exception) { return new PBLong(-1); } }
        public PBLong SetFullState(PBBlob state) { try { dw.SetFullState(DataWindowFullState.FromByteArray(state.Value)); return new PBLong(1); } catch (Exception) { return new PBLong(-1); } }
        public PBLong ImportString(PBString text) { try { return new PBLong(dw.ImportString(text)); } catch (Exception) { return new PBLong(-1); } }
        public PBLong ImportString(PBSaveAsTypeValue type, PBString text) { try { return new PBLong(dw.ImportString(text, SaveType(type))); } catch (Exception) { return new PBLong(-1); } }
        public PBInt SaveAs(PBString file, PBSaveAsTypeValue type, PBBoolean headings) { return SaveAs(file, type, headings, new PBEncodingValue(PBEncoding.UTF8)); }
        /// <summary>
        /// enc is ignored here; PowerBuilder's SaveAs writes text output in the encoding given.
        /// </summary>
        public PBInt SaveAs(PBString file, PBSaveAsTypeValue type, PBBoolean headings, PBEncodingValue enc)
        {
            try { return new PBInt((short)dw.SaveAs(file, SaveType(type), (bool)headings)); } catch (Exception) { return new PBInt(-1); }
        }
        static FileSaveAsType SaveType(PBSaveAsTypeValue t)
        {
            switch ((PBSaveAsType)t)
            {
                case PBSaveAsType.CSV: return FileSaveAsType.CSV;
                case PBSaveAsType.Excel8: return FileSaveAsType.Excel8;
                case PBSaveAsType.HTMLTable: return FileSaveAsType.HTMLTable;
                case PBSaveAsType.PDF: return FileSaveAsType.PDF;
                case PBSaveAsType.SQLInsert: return FileSaveAsType.SQLInsert;
                case PBSaveAsType.XMLType: return FileSaveAsType.XML;
                default: return FileSaveAsType.Text;
            }
        }

        /// <summary>Dot notation (dw.Object.column[rows]).</summary>
        public PBExtObject Object { get { return new PBDWObject(this); } }

        internal PBAny GetDot(string column, PBArray rows)
        {
            int row = rows != null && rows.Count > 0 ? (int)new PBLong(rows.GetItem(1)) : 1;
            return new PBAny(Value(row, column, DataBuffer.Primary, false));
        }
        internal void SetDot(string column, PBArray rows, object value)
        {
            if (rows == null || rows.Count == 0) { for (int r = 1; r <= dw.RowCount; r++) dw.SetItem(r, column, PBSystemFunctions.Raw(value)); return; }
            foreach (var r in rows) dw.SetItem((int)new PBLong(r), column, PBSystemFunctions.Raw(value));
        }
    }

    /// <summary>The DataWindow object reached through dot notation.</summary>
    public class PBDWObject : PBExtObject
    {
        readonly PBDataStore ds;
        readonly string path;
        public PBDWObject(PBDataStore ds) : this(ds, "") { }
        public PBDWObject(PBDataStore ds, string path) { this.ds = ds; this.path = path ?? ""; }
        public override PBAny this[PBString name, PBUInt kind, PBArray rows]
        {
            get { return ds.GetDot(name, rows); }
            set { ds.SetDot(name, rows, value); }
        }
        /// <summary>A property: "name" of a column object, nested objects (datawindow.data ...), else Describe of the path.</summary>
        public override PBAny this[PBString name, PBBoolean flag]
        {
            get
            {
                string n = name;
                if (path != "" && string.Equals(n, "name", StringComparison.OrdinalIgnoreCase) && path.IndexOf('.') < 0) return new PBAny(new PBString(path));
                string full = path == "" ? n : path + "." + n;
                if (string.Equals(n, "datawindow", StringComparison.OrdinalIgnoreCase) || string.Equals(n, "data", StringComparison.OrdinalIgnoreCase))
                    return new PBAny(new PBDWObject(ds, full));
                return new PBAny(ds.Describe(full));
            }
            set { ds.Modify((path == "" ? (string)name : path + "." + (string)name) + "='" + PBSystemFunctions.ToText(value) + "'"); }
        }
    }

    /// <summary>Reads a DataWindow definition from dba.system_reportdefs (reportdef .. reportdef15 joined).</summary>
    public static class ReportDefinitions
    {
        public static string Load(PBTransaction tr, string name)
        {
            if (tr == null || !tr.IsConnected) return null;
            var cols = string.Join(",", new[] { "reportdef" }.Concat(Enumerable.Range(2, 14).Select(i => "reportdef" + i)));
            string result = null;
            tr.Run("select " + cols + " from dba.system_reportdefs where reportid = ?", new object[] { name }, true, r =>
            {
                if (!r.Read()) return;
                var sb = new StringBuilder();
                for (int i = 0; i < r.FieldCount; i++) if (!r.IsDBNull(i)) sb.Append(r.GetValue(i));
                result = sb.ToString();
            });
            return string.IsNullOrEmpty(result) ? null : result;
        }
    }
}

namespace Sybase.PowerBuilder.Win
{
    /// <summary>A DataWindow control: no window here, the data work is the DataStore's.</summary>
    public class PBDataWindow : WinWebDataWindowCommon.PBDataStore, WinWebDataWindowCommon.IPBDataWindowControl { }
}
