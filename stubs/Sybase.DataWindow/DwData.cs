// Stands in for DataWindow .NET (Sybase.DataWindow): the row buffers (primary, filter, delete) with item and row status.
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.Globalization;

namespace Sybase.DataWindow
{
    internal sealed class DwRow
    {
        public object[] Values;
        public object[] Original;
        public bool[] Modified;
        public bool IsNew;
        public bool RowModified;

        public DwRow(int columns)
        {
            Values = new object[columns];
            Original = new object[columns];
            Modified = new bool[columns];
        }

        public RowStatus Status =>
            IsNew ? (RowModified ? RowStatus.NewModified : RowStatus.New)
                  : (RowModified ? RowStatus.DataModified : RowStatus.NotModified);

        public DwRow Copy()
        {
            var row = new DwRow(Values.Length) { IsNew = IsNew, RowModified = RowModified };
            Array.Copy(Values, row.Values, Values.Length);
            Array.Copy(Original, row.Original, Original.Length);
            Array.Copy(Modified, row.Modified, Modified.Length);
            return row;
        }

        public void AcceptChanges()
        {
            Array.Copy(Values, Original, Values.Length);
            for (int i = 0; i < Modified.Length; i++) Modified[i] = false;
            IsNew = false;
            RowModified = false;
        }

        /// <summary>Status change by the rules of SetItemStatus on a whole row.</summary>
        public void SetStatus(RowStatus status)
        {
            switch (status)
            {
                case RowStatus.NotModified:
                    if (IsNew) { if (RowModified) { RowModified = false; ClearItems(); } }
                    else { RowModified = false; ClearItems(); Array.Copy(Values, Original, Values.Length); }
                    break;
                case RowStatus.DataModified:
                    RowModified = true;
                    break;
                case RowStatus.New:
                    if (IsNew) { RowModified = false; ClearItems(); }
                    else if (RowModified) IsNew = true;
                    else IsNew = true;
                    break;
                case RowStatus.NewModified:
                    IsNew = true;
                    RowModified = true;
                    break;
            }
        }

        private void ClearItems()
        {
            for (int i = 0; i < Modified.Length; i++) Modified[i] = false;
        }
    }

    /// <summary>The three buffers; shared between DataStores by ShareData.</summary>
    internal sealed class DwData
    {
        public List<DwRow> Primary = new List<DwRow>();
        public List<DwRow> Filter = new List<DwRow>();
        public List<DwRow> Delete = new List<DwRow>();
        public int CurrentRow;
        /// <summary>Raised by every change of rows or values, so a view knows when to repaint.</summary>
        public int Version;
        /// <summary>How often the rows were cleared (a retrieve, a reset).</summary>
        public int Clears;
        /// <summary>Query mode: the rows kept aside while the primary buffer holds the criteria rows (null: not in query mode).</summary>
        public List<DwRow> QueryStash;
        /// <summary>The criteria entered in query mode: per row, the column names and the texts typed; the next retrieves use them.</summary>
        public List<List<KeyValuePair<string, string>>> Criteria;

        public List<DwRow> Buffer(DataBuffer buffer)
        {
            switch (buffer)
            {
                case DataBuffer.Filter: return Filter;
                case DataBuffer.Delete: return Delete;
                default: return Primary;
            }
        }

        public void Clear()
        {
            Primary.Clear(); Filter.Clear(); Delete.Clear();
            CurrentRow = 0;
            Version++;
            Clears++;
        }
    }

    internal static class DwValues
    {
        /// <summary>Brings a value into the form a column keeps (string, decimal, double, DateTime, byte[]).</summary>
        public static object Convert(object value, Type type)
        {
            if (value == null || value is DBNull) return null;
            if (value is INullable n && n.IsNull) return null;
            if (value is SqlDateTime sdt) value = sdt.Value;
            if (type == typeof(string))
            {
                if (value is string s) return s;
                if (value is DateTime d) return DwExpression.ToText(d);
                if (value is byte[] b) return System.Text.Encoding.UTF8.GetString(b);
                return System.Convert.ToString(value, CultureInfo.InvariantCulture);
            }
            if (type == typeof(decimal))
            {
                if (value is string s) { if (s.Trim() == "") return null; return decimal.Parse(s.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture); }
                if (value is bool b) return b ? 1m : 0m;
                return System.Convert.ToDecimal(value, CultureInfo.InvariantCulture);
            }
            if (type == typeof(double))
            {
                if (value is string s) { if (s.Trim() == "") return null; return double.Parse(s.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture); }
                if (value is bool b) return b ? 1d : 0d;
                return System.Convert.ToDouble(value, CultureInfo.InvariantCulture);
            }
            if (type == typeof(DateTime))
            {
                if (value is DateTime d) return d;
                if (value is TimeSpan ts) return new DateTime(1900, 1, 1).Add(ts);
                if (value is DateTimeOffset dto) return dto.DateTime;
                if (value is string s)
                {
                    if (s.Trim() == "") return null;
                    DateTime? parsed = DwExpression.ParseDate(s);
                    if (parsed == null) throw new FormatException("'" + s + "' is not a date.");
                    return parsed.Value;
                }
                return System.Convert.ToDateTime(value, CultureInfo.InvariantCulture);
            }
            if (type == typeof(byte[]))
            {
                if (value is byte[]) return value;
                if (value is string s) return System.Text.Encoding.UTF8.GetBytes(s);
            }
            return value;
        }
    }
}
