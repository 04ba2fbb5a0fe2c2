// Stands in for DataWindow .NET (Sybase.DataWindow): the definition of a DataWindow object (its parsed source),
// with the Describe and Modify property language over it.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace Sybase.DataWindow
{
    /// <summary>A result-set column: one column=(...) entry of the table(...) node.</summary>
    internal sealed class DwColumn
    {
        public List<DwItem> Items;
        public DwColumn(List<DwItem> items) { Items = items; }

        public string Get(string key) =>
            Items.FirstOrDefault(i => string.Equals(i.Key, key, StringComparison.OrdinalIgnoreCase))?.Value?.Text;

        public void Set(string key, string value, bool quoted = false)
        {
            var item = Items.FirstOrDefault(i => string.Equals(i.Key, key, StringComparison.OrdinalIgnoreCase));
            var v = quoted ? DwValue.Str(value) : DwValue.Raw(value);
            if (item == null) Items.Add(new DwItem { Key = key, Value = v });
            else item.Value = v;
        }

        public string Name => Get("name");
        public string Type => (Get("type") ?? "char(255)").ToLowerInvariant();
        public string DbName => Get("dbname") ?? Name;
        public bool Key => IsYes(Get("key"));
        public bool Update => IsYes(Get("update"));
        public bool Identity => IsYes(Get("identity"));

        /// <summary>The column part of dbname (table.column).</summary>
        public string DbColumn
        {
            get
            {
                string db = DbName;
                int dot = db.LastIndexOf('.');
                return dot < 0 ? db : db.Substring(dot + 1);
            }
        }

        public static bool IsYes(string value) => value != null && (value.Equals("yes", StringComparison.OrdinalIgnoreCase) || value == "1" || value.Equals("true", StringComparison.OrdinalIgnoreCase));

        /// <summary>The .NET type values of this column are kept as.</summary>
        public Type ValueType
        {
            get
            {
                string t = Type;
                if (t.StartsWith("char") || t.StartsWith("varchar") || t.StartsWith("string")) return typeof(string);
                if (t == "real" || t == "number" || t == "double") return typeof(double);
                if (t.StartsWith("decimal") || t == "long" || t == "int" || t == "ulong" || t == "integer") return typeof(decimal);
                if (t == "date" || t == "datetime" || t == "timestamp" || t == "time") return typeof(DateTime);
                if (t == "blob") return typeof(byte[]);
                return typeof(string);
            }
        }
    }

    internal sealed class DwDefinition
    {
        public List<DwNode> Nodes;

        public DwDefinition(string syntax)
        {
            Nodes = DwSyntaxParser.Parse(syntax);
            if (Table == null) throw new FormatException("The DataWindow syntax has no table(...) section.");
        }

        public DwNode Table => Nodes.FirstOrDefault(n => n.Statement == null && n.Kind.Equals("table", StringComparison.OrdinalIgnoreCase));
        public DwNode DataWindowNode => Node("datawindow");
        public DwNode Node(string kind) => Nodes.FirstOrDefault(n => n.Statement == null && n.Kind.Equals(kind, StringComparison.OrdinalIgnoreCase));

        private List<DwColumn> _columns;

        /// <summary>The result-set columns (kept until a column is destroyed).</summary>
        public List<DwColumn> Columns =>
            _columns ?? (_columns = Table.Items.Where(i => string.Equals(i.Key, "column", StringComparison.OrdinalIgnoreCase) && i.Value.List != null)
                .Select(i => new DwColumn(i.Value.List)).ToList());

        public string Syntax => DwSyntaxParser.Write(Nodes);

        public int ColumnIndex(string name)
        {
            if (name == null) return -1;
            name = name.Trim();
            if (name.StartsWith("#") && int.TryParse(name.Substring(1), out int n)) return n - 1;
            var columns = Columns;
            for (int i = 0; i < columns.Count; i++)
                if (string.Equals(columns[i].Name, name, StringComparison.OrdinalIgnoreCase)) return i;
            // a visual column may carry another name than its result-set column
            var node = VisualObject(name);
            if (node != null && node.Kind.Equals("column", StringComparison.OrdinalIgnoreCase) && int.TryParse(node.Get("id"), out int id))
                return id - 1;
            return -1;
        }

        /// <summary>The retrieve as stored (SQL or PBSELECT).</summary>
        public string Retrieve
        {
            get => Table.Get("retrieve") ?? "";
            set => Table.Set("retrieve", DwValue.Str(value));
        }

        public string SqlSelect => PbSelect.ToSql(Retrieve);

        /// <summary>Declared retrieval arguments (name, type).</summary>
        public List<KeyValuePair<string, string>> Arguments
        {
            get
            {
                var result = new List<KeyValuePair<string, string>>();
                var list = Table.Find("arguments")?.Value?.List;
                if (list == null) return result;
                foreach (var arg in list)
                {
                    var parts = arg.Value?.List;
                    if (parts == null || parts.Count == 0) continue;
                    result.Add(new KeyValuePair<string, string>(parts[0].Value.Text, parts.Count > 1 ? parts[1].Value.Text.ToLowerInvariant() : "string"));
                }
                return result;
            }
        }

        public string UpdateTable
        {
            get { string t = Table.Get("update"); return string.IsNullOrEmpty(t) ? null : t; }
        }

        public int UpdateWhere => int.TryParse(Table.Get("updatewhere"), out int w) ? w : 0;
        public bool UpdateKeyInPlace => DwColumn.IsYes(Table.Get("updatekeyinplace"));

        public IEnumerable<DwNode> VisualObjects =>
            Nodes.Where(n => n.Statement == null && n.Name != null && !IsSection(n.Kind));

        private static bool IsSection(string kind)
        {
            switch (kind.ToLowerInvariant())
            {
                case "datawindow": case "header": case "summary": case "footer": case "detail": case "table":
                case "group": case "sparse": case "data": case "htmltable": case "htmlgen": case "xhtmlgen": case "cssgen":
                case "xmlgen": case "xsltgen": case "export.xml": case "import.xml": case "export.pdf": case "jsgen": case "tree":
                    return true;
            }
            return false;
        }

        public DwNode VisualObject(string name) =>
            VisualObjects.FirstOrDefault(n => string.Equals(n.Name, name, StringComparison.OrdinalIgnoreCase));

        /// <summary>The visual column(...) node of a result column, if any.</summary>
        public DwNode ColumnNode(int index)
        {
            string id = (index + 1).ToString(CultureInfo.InvariantCulture);
            return Nodes.FirstOrDefault(n => n.Statement == null && n.Kind.Equals("column", StringComparison.OrdinalIgnoreCase) && n.Get("id") == id);
        }

        // ---------------------------------------------------------------- Describe

        private static readonly string[] TableColumnProperties = { "dbname", "key", "update", "updatewhereclause", "identity", "initial", "values", "validation", "validationmsg", "criteria.required", "criteria.dialog", "criteria.override_edit" };

        /// <summary>One property path; null means the object is unknown ("!").</summary>
        public string DescribeOne(string path)
        {
            string lower = path.ToLowerInvariant();
            if (lower.StartsWith("datawindow."))
            {
                string rest = lower.Substring("datawindow.".Length);
                switch (rest)
                {
                    case "syntax": return Syntax;
                    case "objects": return string.Join("\t", VisualObjects.Select(n => n.Name));
                    case "table.select": case "table.sqlselect": return SqlSelect;
                    case "table.arguments":
                        var args = Arguments;
                        return args.Count == 0 ? "?" : string.Join("\n", args.Select(a => a.Key + "\t" + a.Value));
                    case "table.updatetable": return UpdateTable ?? "?";
                    case "table.updatewhere": return UpdateWhere.ToString(CultureInfo.InvariantCulture);
                    case "table.updatekeyinplace": return UpdateKeyInPlace ? "yes" : "no";
                    case "table.filter": return Table.Get("filter") ?? "?";
                    case "table.sort": return Table.Get("sort") ?? "?";
                    case "table.procedure": return Table.Get("procedure") ?? "?";
                    case "column.count": return Columns.Count.ToString(CultureInfo.InvariantCulture);
                    case "querymode": return DataWindowNode?.Get("querymode") ?? "no";
                    case "processing": return DataWindowNode?.Get("processing") ?? "0";
                }
                if (rest.StartsWith("table."))
                    return Table.Get(rest.Substring(6)) ?? "?";
                int dot = rest.IndexOf('.');
                if (dot > 0)
                {
                    var band = Node(rest.Substring(0, dot));
                    if (band != null) return band.Get(rest.Substring(dot + 1)) ?? "?";
                }
                return DataWindowNode?.Get(rest) ?? "?";
            }

            int split = path.IndexOf('.');
            if (split <= 0) return null;
            string objectName = path.Substring(0, split);
            string prop = lower.Substring(split + 1);
            if (objectName.StartsWith("#") && int.TryParse(objectName.Substring(1), out int number))
            {
                var cols = Columns;
                if (number < 1 || number > cols.Count) return null;
                objectName = cols[number - 1].Name;
            }
            var node = VisualObject(objectName);
            int columnIndex = ColumnIndex(objectName);
            DwColumn column = columnIndex >= 0 && columnIndex < Columns.Count ? Columns[columnIndex] : null;
            if (node == null && column == null) return null;
            if (node == null && column != null) node = ColumnNode(columnIndex);

            switch (prop)
            {
                case "type": return node?.Kind.ToLowerInvariant() ?? "column";
                case "name": return node?.Name ?? column.Name;
                case "coltype": return column?.Type ?? (node != null && node.Kind.Equals("compute", StringComparison.OrdinalIgnoreCase) ? ComputeType(node) : "!");
                case "id": return column != null ? (columnIndex + 1).ToString(CultureInfo.InvariantCulture) : "?";
                case "dbname": return column?.DbName ?? "?";
                case "key": case "update": case "updatewhereclause": case "identity":
                    return column == null ? "?" : (DwColumn.IsYes(column.Get(prop)) ? "yes" : "no");
                case "edit.style": return node == null ? "?" : EditStyle(node);
                case "visible": return node?.Get("visible") ?? (node == null ? "0" : "1");
                case "expression": return node?.Get("expression") ?? "?";
            }
            if (column != null && TableColumnProperties.Contains(prop))
                return column.Get(prop) ?? "?";
            // An unknown property of a known object gives "?" in this stub, unlike the
            // DataWindow's Describe, which gives "!" for a property that is not valid and keeps
            // "?" for a valid property with no value.
            return node?.Get(prop) ?? "?";
        }

        private static string ComputeType(DwNode node)
        {
            string expr = (node.Get("expression") ?? "").Trim().ToLowerInvariant();
            if (expr.StartsWith("date(") || expr.StartsWith("today(")) return "date";
            if (expr.StartsWith("sum(") || expr.StartsWith("count(") || expr.StartsWith("avg(") || expr.StartsWith("getrow(") || expr.StartsWith("rowcount(")) return "number";
            return "char(255)";
        }

        private static string EditStyle(DwNode node)
        {
            foreach (var style in new[] { "dddw", "ddlb", "checkbox", "radiobuttons", "editmask", "edit" })
                if (node.Items.Any(i => i.Key != null && i.Key.StartsWith(style + ".", StringComparison.OrdinalIgnoreCase)))
                    return style;
            return node.Kind.Equals("column", StringComparison.OrdinalIgnoreCase) ? "edit" : "?";
        }

        // ---------------------------------------------------------------- Modify

        /// <summary>Sets one property; returns an error text or "".</summary>
        public string ModifyOne(string path, DwValue value)
        {
            string lower = path.ToLowerInvariant();
            string text = value.Text ?? "";
            if (lower.StartsWith("datawindow."))
            {
                string rest = lower.Substring("datawindow.".Length);
                switch (rest)
                {
                    case "table.select": case "table.sqlselect": Retrieve = text; return "";
                    case "table.updatetable":
                        if (text == "?" || text == "") Table.Items.RemoveAll(i => string.Equals(i.Key, "update", StringComparison.OrdinalIgnoreCase));
                        else Table.Set("update", DwValue.Raw(text));
                        return "";
                }
                if (rest.StartsWith("table."))
                {
                    // Any table property name is stored without a check and reports success,
                    // unlike the DataWindow's Modify, which returns an error text for a property
                    // it does not know.
                    Table.Set(rest.Substring(6), value);
                    return "";
                }
                int dot = rest.IndexOf('.');
                if (dot > 0)
                {
                    var band = Node(rest.Substring(0, dot));
                    if (band != null) { band.Set(rest.Substring(dot + 1), value); return ""; }
                }
                var dw = DataWindowNode;
                if (dw == null) { dw = new DwNode { Kind = "datawindow" }; Nodes.Insert(0, dw); }
                // A property the stub does not know is still written onto the datawindow node and
                // gives "", where the DataWindow's Modify answers an unknown property with an
                // error text.
                dw.Set(rest, value);
                return "";
            }

            int split = path.IndexOf('.');
            if (split <= 0) return "Unknown property: " + path;
            string objectName = path.Substring(0, split);
            string prop = lower.Substring(split + 1);
            var node = VisualObject(objectName);
            int columnIndex = ColumnIndex(objectName);
            DwColumn column = columnIndex >= 0 && columnIndex < Columns.Count ? Columns[columnIndex] : null;
            if (node == null && column == null) return "Unknown object: " + objectName;
            if (column != null && (TableColumnProperties.Contains(prop) || prop == "coltype"))
            {
                column.Set(prop == "coltype" ? "type" : prop, text, value.Quoted);
                return "";
            }
            if (node == null)
            {
                node = ColumnNode(columnIndex);
                if (node == null)
                {
                    node = new DwNode { Kind = "column" };
                    node.Set("band", DwValue.Raw("detail"));
                    node.Set("id", DwValue.Raw((columnIndex + 1).ToString(CultureInfo.InvariantCulture)));
                    node.Set("name", DwValue.Raw(column.Name));
                    Nodes.Add(node);
                }
            }
            if (prop == "name") { node.Set("name", DwValue.Raw(text)); return ""; }
            // Any property name is set on the visual node with no check against the object's kind,
            // whereas the DataWindow's Modify rejects a property that the object does not have.
            node.Set(prop, value);
            return "";
        }

        /// <summary>create kind(...): adds a visual object (replacing one of the same name).</summary>
        public string Create(string nodeSyntax)
        {
            var created = DwSyntaxParser.Parse(nodeSyntax);
            foreach (var node in created)
            {
                if (node.Name != null) Nodes.RemoveAll(n => n.Statement == null && string.Equals(n.Name, node.Name, StringComparison.OrdinalIgnoreCase) && n.Kind == node.Kind);
                Nodes.Add(node);
            }
            return "";
        }

        public string Destroy(string name, bool column)
        {
            int removed = Nodes.RemoveAll(n => n.Statement == null && !IsSection(n.Kind) && string.Equals(n.Name, name, StringComparison.OrdinalIgnoreCase));
            if (column)
            {
                int index = ColumnIndex(name);
                if (index >= 0)
                {
                    var item = Table.Items.Where(i => string.Equals(i.Key, "column", StringComparison.OrdinalIgnoreCase)).ElementAt(index);
                    Table.Items.Remove(item);
                    _columns = null;
                    removed++;
                }
            }
            return removed > 0 ? "" : "Unknown object: " + name;
        }
    }
}
