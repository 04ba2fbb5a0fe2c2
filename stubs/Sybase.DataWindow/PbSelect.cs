// Stands in for DataWindow .NET (Sybase.DataWindow): turns the painter's PBSELECT(...) form of a retrieve into SQL.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Sybase.DataWindow
{
    internal static class PbSelect
    {
        public static bool IsPbSelect(string retrieve) =>
            retrieve != null && retrieve.TrimStart().StartsWith("PBSELECT", StringComparison.OrdinalIgnoreCase);

        public static string ToSql(string retrieve)
        {
            if (!IsPbSelect(retrieve)) return retrieve;
            var nodes = DwSyntaxParser.Parse(retrieve);
            // ORDER(...) or ARG(...) written after PBSELECT's closing bracket count as its own entries.
            var items = nodes.Count > 0 ? new List<DwItem>(nodes[0].Items) : new List<DwItem>();
            foreach (var node in nodes.Skip(1))
                items.Add(new DwItem { Key = node.Kind, IsNode = true, Value = new DwValue { List = node.Items } });
            var tables = new List<string>();
            var columns = new List<string>();
            var joins = new List<List<DwItem>>();
            var where = new StringBuilder();
            var having = new StringBuilder();
            var order = new List<string>();
            var group = new List<string>();
            bool distinct = false;
            foreach (var item in items)
            {
                string key = (item.Key ?? item.Value?.Text ?? "").ToUpperInvariant();
                var list = item.Value?.List ?? new List<DwItem>();
                string Get(string k) => list.FirstOrDefault(i => string.Equals(i.Key, k, StringComparison.OrdinalIgnoreCase))?.Value?.Text;
                switch (key)
                {
                    case "DISTINCT": distinct = true; break;
                    case "TABLE":
                        string alias = Get("ALIAS");
                        tables.Add(Get("NAME") + (string.IsNullOrEmpty(alias) ? "" : " " + alias));
                        break;
                    case "COLUMN":
                    case "COMPUTE":
                        columns.Add(Get("NAME"));
                        break;
                    case "JOIN": joins.Add(list); break;
                    case "WHERE": AppendCondition(where, Get); break;
                    case "HAVING": AppendCondition(having, Get); break;
                    case "ORDER":
                        string asc = Get("ASC");
                        order.Add(Get("NAME") + (asc != null && asc.Equals("no", StringComparison.OrdinalIgnoreCase) ? " DESC" : " ASC"));
                        break;
                    case "GROUP": group.Add(Get("NAME")); break;
                }
            }

            var sql = new StringBuilder("SELECT ");
            if (distinct) sql.Append("DISTINCT ");
            sql.Append(columns.Count > 0 ? string.Join(", ", columns) : "*");
            sql.Append(" FROM ").Append(FromClause(tables, joins, out string innerJoins));
            string whereText = where.ToString().Trim();
            if (innerJoins.Length > 0)
                whereText = whereText.Length > 0 ? innerJoins + " AND (" + whereText + ")" : innerJoins;
            if (whereText.Length > 0) sql.Append(" WHERE ").Append(whereText);
            if (group.Count > 0) sql.Append(" GROUP BY ").Append(string.Join(", ", group));
            if (having.Length > 0) sql.Append(" HAVING ").Append(having.ToString().Trim());
            if (order.Count > 0) sql.Append(" ORDER BY ").Append(string.Join(", ", order));
            return sql.ToString();
        }

        private static void AppendCondition(StringBuilder sb, Func<string, string> get)
        {
            sb.Append(get("EXP1")).Append(' ').Append(get("OP")).Append(' ').Append(get("EXP2"));
            string logic = get("LOGIC");
            if (!string.IsNullOrEmpty(logic)) sb.Append(' ').Append(logic).Append(' ');
        }

        private static string TableOf(string column)
        {
            int dot = column.LastIndexOf('.');
            return dot < 0 ? "" : column.Substring(0, dot);
        }

        private static bool Names(string tableEntry, string name)
        {
            var parts = tableEntry.Split(' ');
            string table = parts[0], alias = parts.Length > 1 ? parts[1] : null;
            return string.Equals(table, name, StringComparison.OrdinalIgnoreCase)
                || string.Equals(alias, name, StringComparison.OrdinalIgnoreCase)
                || table.EndsWith("." + name, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>Inner joins go to the WHERE clause; outer joins are written as LEFT/RIGHT OUTER JOIN ... ON.</summary>
        private static string FromClause(List<string> tables, List<List<DwItem>> joins, out string innerJoins)
        {
            var inner = new List<string>();
            var outer = new List<(string left, string right, string op, bool leftOuter)>();
            foreach (var join in joins)
            {
                string Get(string k) => join.FirstOrDefault(i => string.Equals(i.Key, k, StringComparison.OrdinalIgnoreCase))?.Value?.Text;
                string left = Get("LEFT"), right = Get("RIGHT"), op = Get("OP") ?? "=";
                string outer1 = Get("OUTER1"), outer2 = Get("OUTER2");
                if (!string.IsNullOrEmpty(outer1) || !string.IsNullOrEmpty(outer2))
                    outer.Add((left, right, op, !string.IsNullOrEmpty(outer1) && string.Equals(outer1, left, StringComparison.OrdinalIgnoreCase)));
                else inner.Add(left + " " + op + " " + right);
            }
            innerJoins = string.Join(" AND ", inner);
            if (outer.Count == 0) return string.Join(", ", tables);

            var sb = new StringBuilder();
            var placed = new List<string>();
            foreach (var table in tables)
            {
                if (placed.Count == 0) { sb.Append(table); placed.Add(table); continue; }
                var conditions = outer.Where(o =>
                    (Names(table, TableOf(o.right)) && placed.Any(p => Names(p, TableOf(o.left)))) ||
                    (Names(table, TableOf(o.left)) && placed.Any(p => Names(p, TableOf(o.right))))).ToList();
                if (conditions.Count == 0) { sb.Append(", ").Append(table); placed.Add(table); continue; }
                var first = conditions[0];
                bool newIsRight = Names(table, TableOf(first.right));
                // leftOuter: all rows of the LEFT column's table are kept.
                string kind = first.leftOuter == newIsRight ? "LEFT OUTER JOIN" : "RIGHT OUTER JOIN";
                sb.Append(' ').Append(kind).Append(' ').Append(table).Append(" ON ")
                  .Append(string.Join(" AND ", conditions.Select(c => c.left + " " + c.op + " " + c.right)));
                placed.Add(table);
            }
            return sb.ToString();
        }
    }
}
