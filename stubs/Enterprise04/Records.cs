// Stand-in for Exchequer's COM toolkit (Enterprise04): the record engine. Each Exchequer file (customers, stock,
// transactions ...) is a JSON array in the toolkit's data directory (<kind>.json). A record object is at once a cursor
// over its file, ordered by the key of its Index (GetFirst/GetNext/GetEqual ..., 0 = found, 4 = not found,
// 9 = end of file) and the current record's fields; Add/Update give an editable copy whose Save writes the file.
// The toolkit's interfaces are classes here: the numbered versions (IAccount3, IAccount10 ...) derive from the first,
// so a record reached through any version is one object.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace Enterprise04
{
    public abstract class Record
    {
        internal static readonly JsonSerializerSettings CopySettings = new JsonSerializerSettings
        {
            ObjectCreationHandling = ObjectCreationHandling.Replace,
            NullValueHandling = NullValueHandling.Ignore,
        };

        [JsonIgnore] internal IList rows;
        [JsonIgnore] internal Record current;
        [JsonIgnore] internal Record original;
        [JsonIgnore] internal Toolkit toolkit;
        [JsonIgnore] internal Action persist;
        [JsonIgnore] internal Action refresh;
        [JsonIgnore] internal int mode; // 0 browse, 1 add, 2 update
        [JsonIgnore] readonly Dictionary<int, Record> saved = new Dictionary<int, Record>();
        [JsonIgnore] readonly Dictionary<string, object> children = new Dictionary<string, object>();

        /// <summary>A sub-object of the current record (its discounts, history ...): the same object until the cursor moves.</summary>
        internal T Child<T>(string name, Func<T> create)
        {
            object c;
            if (!children.TryGetValue(name, out c)) { c = create(); children[name] = c; }
            return (T)c;
        }

        [JsonIgnore] public int Index { get; set; }
        [JsonIgnore] public int Position { get; set; }

        /// <summary>The key of this record under the given index (0 = the code).</summary>
        protected internal virtual string KeyOf(int index) { return ""; }

        /// <summary>A record's numbered text lines (description, address) from 1: always all of them, blank when unset.</summary>
        internal static string[] Lines(string[] given, int count)
        {
            var lines = Enumerable.Repeat("", count).ToArray();
            if (given != null) for (int i = 0; i < Math.Min(count, given.Length); i++) lines[i] = given[i] ?? "";
            return lines;
        }

        internal static int CompareKeys(string a, string b)
        {
            return string.Compare((a ?? "").TrimEnd(), (b ?? "").TrimEnd(), StringComparison.OrdinalIgnoreCase);
        }

        List<Record> Ordered()
        {
            if (refresh != null) refresh();
            var list = rows == null ? new List<Record>() : rows.Cast<Record>().ToList();
            int index = Index;
            return list.Select((r, i) => new { r, i }).OrderBy(x => x.r.KeyOf(index), Comparer<string>.Create(CompareKeys))
                .ThenBy(x => x.i).Select(x => x.r).ToList();
        }

        internal int Fail(int status, string message)
        {
            if (toolkit != null) toolkit.LastErrorString = message;
            return status;
        }

        int Show(Record r, int notFound)
        {
            // Lower case: several of 011's items look for "end of file reached" without lower-casing the text first.
            if (r == null) return Fail(notFound, notFound == 9 ? "end of file reached" : "Key value not found");
            current = r;
            CopyFrom(r);
            return 0;
        }

        internal void CopyFrom(Record r)
        {
            children.Clear();
            JsonConvert.PopulateObject(JsonConvert.SerializeObject(r), this, CopySettings);
        }

        internal T Clone<T>() where T : Record
        {
            var copy = (T)JsonConvert.DeserializeObject(JsonConvert.SerializeObject(this), GetType());
            return copy;
        }

        public int GetFirst() { return Show(Ordered().FirstOrDefault(), 9); }
        public int GetLast() { return Show(Ordered().LastOrDefault(), 9); }

        public int GetNext() { return Step(1); }
        public int GetPrevious() { return Step(-1); }

        int Step(int by)
        {
            var list = Ordered();
            int i = current == null ? -1 : list.IndexOf(current);
            if (i < 0) return Fail(8, "Invalid positioning");
            i += by;
            return Show(i >= 0 && i < list.Count ? list[i] : null, 9);
        }

        public int GetEqual(string key) { return Show(Ordered().FirstOrDefault(r => CompareKeys(r.KeyOf(Index), key) == 0), 4); }
        public int GetGreaterThan(string key) { return Show(Ordered().FirstOrDefault(r => CompareKeys(r.KeyOf(Index), key) > 0), 9); }
        public int GetGreaterThanOrEqual(string key) { return Show(Ordered().FirstOrDefault(r => CompareKeys(r.KeyOf(Index), key) >= 0), 9); }
        public int GetLessThan(string key) { return Show(Ordered().LastOrDefault(r => CompareKeys(r.KeyOf(Index), key) < 0), 9); }
        public int GetLessThanOrEqual(string key) { return Show(Ordered().LastOrDefault(r => CompareKeys(r.KeyOf(Index), key) <= 0), 9); }

        public int SavePosition()
        {
            Position = saved.Count + 1;
            saved[Position] = current;
            return 0;
        }

        public int RestorePosition()
        {
            Record r;
            if (!saved.TryGetValue(Position, out r) || r == null) return Fail(8, "Invalid positioning");
            return Show(r, 9);
        }

        /// <summary>Exchequer pads codes in its indexes; the stand-in compares them trimmed.</summary>
        public string BuildCodeIndex(string code) { return code ?? ""; }
        public string BuildOurCodeIndex(string code) { return code ?? ""; }
        public string BuildOurRefIndex(string ourRef) { return ourRef ?? ""; }
        public string BuildAccountIndex(string code) { return code ?? ""; }
        public string BuildRunNoIndex(int runNo) { return runNo.ToString("D10"); }

        /// <summary>A new record of this kind to fill in and Save.</summary>
        internal T NewRecord<T>() where T : Record, new()
        {
            var r = new T();
            Bind(r);
            r.mode = 1;
            return r;
        }

        /// <summary>An editable copy of the current record, or Nothing when none is current.</summary>
        internal T EditCurrent<T>() where T : Record
        {
            if (current == null) { Fail(8, "Invalid positioning"); return null; }
            var r = current.Clone<T>();
            Bind(r);
            r.mode = 2;
            r.original = current;
            return r;
        }

        internal void Bind(Record r)
        {
            r.rows = rows; r.toolkit = toolkit; r.persist = persist; r.refresh = refresh; r.Index = Index;
        }

        protected virtual int Validate() { return 0; }

        public int Save(bool lockRecord = false)
        {
            if (mode == 0) return Fail(8, "Record not in add or update mode");
            int status = Validate();
            if (status != 0) return status;
            var copy = Clone<Record>();
            if (mode == 1)
            {
                string key = KeyOf(0);
                if (key != "" && rows.Cast<Record>().Any(r => CompareKeys(r.KeyOf(0), key) == 0))
                    return Fail(5, "Duplicate record: " + key.Trim());
                rows.Add(copy);
            }
            else
            {
                int i = rows.IndexOf(original);
                if (i < 0) return Fail(84, "Record no longer exists");
                rows[i] = copy;
                original = copy;
            }
            mode = 0;
            current = copy;
            if (persist != null) persist();
            return 0;
        }

        /// <summary>Fills an added record's blank fields from its defaults (the account's, the stock item's ...).</summary>
        public int ImportDefaults() { ApplyDefaults(); return 0; }
        protected virtual void ApplyDefaults() { }
    }

    /// <summary>A cursor over a record's own list (an account's discounts, a stock item's quantity breaks ...).</summary>
    public abstract class ChildRecord : Record
    {
        internal static T Over<T>(IList list, Record owner) where T : ChildRecord, new()
        {
            var c = new T();
            c.rows = list; c.toolkit = owner.toolkit;
            c.persist = owner.mode == 0 ? owner.persist : null;
            c.current = null;
            return c;
        }

        public int Count { get { return rows == null ? 0 : rows.Count; } }
    }

    /// <summary>
    /// One Exchequer file kept as <c>&lt;data directory&gt;/&lt;name&gt;.json</c>, read again when another toolkit (another
    /// process or connection on the same company) has written it since. Its text is compared, not its time: two writes
    /// within one tick of the file system's clock share a time.
    /// </summary>
    internal class DataFile<T> where T : Record
    {
        readonly string path;
        public readonly List<T> Rows = new List<T>();
        string loaded;

        public DataFile(string directory, string name)
        {
            path = Path.Combine(directory, name + ".json");
            Refresh();
        }

        public void Refresh()
        {
            string text = File.Exists(path) ? File.ReadAllText(path) : null;
            if (text == loaded) return;
            Rows.Clear();
            if (text != null) Rows.AddRange(JsonConvert.DeserializeObject<List<T>>(text) ?? new List<T>());
            loaded = text;
        }

        public void Write()
        {
            loaded = JsonConvert.SerializeObject(Rows, Formatting.Indented, new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });
            File.WriteAllText(path, loaded);
        }
    }
}
