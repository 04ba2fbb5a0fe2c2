// Stands in for DataWindow .NET (Sybase.DataWindow): DataWindowChild, DataWindowFullState, graphic objects,
// ObjectAtPointer and the Utility helpers (unit conversion, library entries).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Sybase.DataWindow
{
    /// <summary>The DataWindow of a drop-down (dddw) column or a nested report. Its definition comes from the
    /// library list, or else from the dba.system_reportdefs rows reached through its own transaction.</summary>
    public class DataWindowChild : DataStore
    {
        private readonly string _childObject;

        internal DataWindowChild(string dataObject, string libraryList)
        {
            _childObject = dataObject;
            LibraryList = libraryList;
            SetDataWindowObjectName(dataObject);
            string syntax = FindInLibraries(libraryList, dataObject);
            if (syntax != null) Create(syntax);
        }

        internal override void EnsureCreated()
        {
            if (Definition != null) return;
            // Only this stub reads dba.system_reportdefs. When the library list lacks the object
            // and the child's own transaction is connected, the non-null reportdef columns of the
            // first matching row are joined in column order to form the syntax. Otherwise a
            // DataWindowLoadFailedException is thrown.
            var transaction = CurrentTransaction;
            if (transaction != null && transaction.IsConnected)
            {
                using (var command = transaction.CreateCommand(
                    "select reportdef, reportdef2, reportdef3, reportdef4, reportdef5, reportdef6, reportdef7, reportdef8, " +
                    "reportdef9, reportdef10, reportdef11, reportdef12, reportdef13, reportdef14, reportdef15 " +
                    "from dba.system_reportdefs where reportid = ?", false))
                {
                    command.Parameters.Add(NewParameter(_childObject));
                    using (var reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            var sb = new StringBuilder();
                            for (int i = 0; i < reader.FieldCount; i++)
                                if (!reader.IsDBNull(i)) sb.Append(reader.GetValue(i));
                            Create(sb.ToString());
                            SetDataWindowObjectName(_childObject);
                            return;
                        }
                    }
                }
            }
            throw new DataWindowLoadFailedException(_childObject);
        }
    }

    /// <summary>The whole state of a DataWindow (definition, buffers, status) as bytes.</summary>
    public class DataWindowFullState
    {
        private readonly byte[] _bytes;
        internal DataWindowFullState(byte[] bytes) { _bytes = bytes; }
        public byte[] ToByteArray() => (byte[])_bytes.Clone();
        public static DataWindowFullState FromByteArray(byte[] bytes)
        {
            if (bytes == null) throw new ArgumentNullException(nameof(bytes));
            return new DataWindowFullState((byte[])bytes.Clone());
        }
        internal byte[] Bytes => _bytes;
    }

    internal static class DwFullStateWriter
    {
        /// <summary>
        /// Full states here use the stub's own layout, which begins with this marker. They are not
        /// in the real library's full-state format, so bytes from one cannot be read by the other.
        /// </summary>
        private const string Magic = "DWFS1";

        public static DataWindowFullState Write(DataStore store)
        {
            using (var ms = new MemoryStream())
            using (var w = new BinaryWriter(ms, Encoding.UTF8))
            {
                w.Write(Magic);
                w.Write(store.DataWindowObject ?? "");
                w.Write(store.Definition.Syntax);
                w.Write(store.Data.CurrentRow);
                foreach (var buffer in new[] { store.Data.Primary, store.Data.Filter, store.Data.Delete })
                {
                    w.Write(buffer.Count);
                    foreach (var row in buffer)
                    {
                        w.Write(row.IsNew); w.Write(row.RowModified); w.Write(row.Values.Length);
                        for (int c = 0; c < row.Values.Length; c++)
                        {
                            WriteValue(w, row.Values[c]); WriteValue(w, row.Original[c]); w.Write(row.Modified[c]);
                        }
                    }
                }
                // The drop-down DataWindows go with their parent's state (definition and rows).
                var children = store.Children.Where(c => c.Value.Definition != null).ToList();
                w.Write(children.Count);
                foreach (var child in children)
                {
                    w.Write(child.Key);
                    byte[] bytes = Write(child.Value).Bytes;
                    w.Write(bytes.Length); w.Write(bytes);
                }
                w.Flush();
                return new DataWindowFullState(ms.ToArray());
            }
        }

        public static void Read(DataStore store, DataWindowFullState state)
        {
            if (state == null) throw new ArgumentNullException(nameof(state));
            using (var r = new BinaryReader(new MemoryStream(state.Bytes), Encoding.UTF8))
            {
                if (r.ReadString() != Magic) throw new MethodFailureException("SetFullState: not a DataWindow full state.", -1);
                string name = r.ReadString();
                var definition = new DwDefinition(r.ReadString());
                var data = new DwData { CurrentRow = r.ReadInt32() };
                foreach (var buffer in new[] { data.Primary, data.Filter, data.Delete })
                {
                    int count = r.ReadInt32();
                    for (int i = 0; i < count; i++)
                    {
                        bool isNew = r.ReadBoolean(), modified = r.ReadBoolean();
                        var row = new DwRow(r.ReadInt32()) { IsNew = isNew, RowModified = modified };
                        for (int c = 0; c < row.Values.Length; c++)
                        {
                            row.Values[c] = ReadValue(r); row.Original[c] = ReadValue(r); row.Modified[c] = r.ReadBoolean();
                        }
                        buffer.Add(row);
                    }
                }
                store.SetDataWindowObjectName(name);
                store.SetDefinition(definition);
                store.Data = data;
                if (r.BaseStream.Position >= r.BaseStream.Length) return;
                int childCount = r.ReadInt32();
                for (int i = 0; i < childCount; i++)
                {
                    string column = r.ReadString();
                    var childState = new DataWindowFullState(r.ReadBytes(r.ReadInt32()));
                    Read(store.GetChild(column), childState);
                }
            }
        }

        private static void WriteValue(BinaryWriter w, object v)
        {
            switch (v)
            {
                case null: w.Write((byte)0); break;
                case string s: w.Write((byte)1); w.Write(s); break;
                case decimal d: w.Write((byte)2); w.Write(d); break;
                case double d: w.Write((byte)3); w.Write(d); break;
                case DateTime d: w.Write((byte)4); w.Write(d.ToBinary()); break;
                case byte[] b: w.Write((byte)5); w.Write(b.Length); w.Write(b); break;
                default: w.Write((byte)1); w.Write(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture)); break;
            }
        }

        private static object ReadValue(BinaryReader r)
        {
            switch (r.ReadByte())
            {
                case 1: return r.ReadString();
                case 2: return r.ReadDecimal();
                case 3: return r.ReadDouble();
                case 4: return DateTime.FromBinary(r.ReadInt64());
                case 5: return r.ReadBytes(r.ReadInt32());
                default: return null;
            }
        }
    }

    /// <summary>An object of the DataWindow (column, text, compute ...).</summary>
    public class GraphicObject
    {
        internal GraphicObject(string name, string type) { Name = name; Type = type; }
        public string Name { get; }
        public string Type { get; }
    }

    public class GraphicObjectColumn : GraphicObject
    {
        private readonly string _colType;
        internal GraphicObjectColumn(DataStore owner, string name, string colType) : base(name, "column") { _colType = colType; }

        /// <summary>The column's type, named as the DataStore wrapper reads ColType.</summary>
        public DataType DataType
        {
            get
            {
                switch (_colType)
                {
                    case "date": return DataType.DateOnly;
                    case "datetime": return DataType.Timestamp;
                    case "int": case "long": return DataType.LInt;
                    case "number": return DataType.Double;
                    case "real": return DataType.UInt;
                    case "time": return DataType.Time;
                    case "timestamp": return DataType.DateTime;
                    case "ulong": return DataType.ULong;
                }
                return _colType.StartsWith("decimal") ? DataType.Double : DataType.String;
            }
        }
    }

    /// <summary>What lies under the mouse pointer of a DataWindowControl.</summary>
    public class ObjectAtPointer
    {
        internal ObjectAtPointer(GraphicObject gob, int rowNumber, BandType band)
        {
            Gob = gob; RowNumber = rowNumber; Band = new DataWindowBand(band);
        }
        public GraphicObject Gob { get; }
        public int RowNumber { get; }
        public DataWindowBand Band { get; }
    }

    /// <summary>A band of the DataWindow (header, detail ...).</summary>
    public class DataWindowBand
    {
        internal DataWindowBand(BandType type) { Type = type; }
        public BandType Type { get; }
    }

    /// <summary>One DataWindow object held by a library.</summary>
    public class DataWindowObjectEntry
    {
        internal DataWindowObjectEntry(string name) { Name = name; }
        public string Name { get; }
    }

    public static class Utility
    {
        // PowerBuilder units: 1/32 of the system font's average character width (7 pixels at 96 dpi) across,
        // 1/64 of its height (16 pixels) down.
        public static int PixelsToUnits(int pixels, Axis axis) =>
            axis == Axis.X_Axis ? (int)Math.Round(pixels * 32.0 / 7.0) : pixels * 4;

        /// <summary>
        /// Both conversions use these fixed 96 dpi ratios, unlike the real Utility, which follows
        /// the display's actual system font and resolution. For example, 100 pixels across gives
        /// round(457.14) = 457 units, and 457 units back give round(99.97) = 100 pixels.
        /// </summary>
        public static int UnitsToPixels(int units, Axis axis) =>
            axis == Axis.X_Axis ? (int)Math.Round(units * 7.0 / 32.0) : (int)Math.Round(units / 4.0);

        /// <summary>The DataWindow sources (name.srd) of a library folder.</summary>
        public static DataWindowObjectEntry[] GetDataWindowObjectEntries(string library)
        {
            // This stub lists the .srd files of a folder, either the given path or that path
            // without its extension, rather than the entries of a library file as DataWindow .NET
            // does. A path naming neither folder gives an empty array.
            string entry = (library ?? "").Trim();
            if (Path.DirectorySeparatorChar == '/') entry = entry.Replace('\\', '/');
            foreach (string folder in new[] { entry, Path.ChangeExtension(entry, null) })
                if (!string.IsNullOrEmpty(folder) && Directory.Exists(folder))
                    return Directory.EnumerateFiles(folder, "*.srd")
                        .Select(f => new DataWindowObjectEntry(Path.GetFileNameWithoutExtension(f))).ToArray();
            return new DataWindowObjectEntry[0];
        }
    }
}
