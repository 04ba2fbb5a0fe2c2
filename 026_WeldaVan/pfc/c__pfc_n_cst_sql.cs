// PFC service pfc_n_cst_sql (compfc.pbl, not part of this source): the members 026 calls, written from its callers.
using Sybase.PowerBuilder;

[PBGroup("pfc_n_cst_sql", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__pfc_n_cst_sql : PBNonVisualObject
{
    /// <summary>
    /// The order matters: positions in at[] follow it, and at[0] (SELECT) decides the verb.
    /// </summary>
    static readonly string[] Clauses = { "SELECT", "FROM", "WHERE", "GROUP BY", "HAVING", "ORDER BY" };

    /// <summary>Splits a SELECT (UNIONs give one element each) into its clauses; returns the number of elements.</summary>
    public virtual PBInt of_parse_2_2113381388(PBString as_sql, ref PBArray astr_sql)
    {
        astr_sql.AssignFrom(new PBUnboundedArray(typeof(c__n_cst_sqlattrib)));
        if ((bool)PBSystemFunctions.IsNull(as_sql)) return new PBInt(-1);
        // Each UNION branch becomes one element; SplitTop removes the ALL of UNION ALL.
        foreach (var part in SplitTop((string)as_sql, "UNION"))
        {
            var attrib = (c__n_cst_sqlattrib)CreateInstance(typeof(c__n_cst_sqlattrib));
            var found = new System.Collections.Generic.Dictionary<string, string>();
            int[] at = new int[Clauses.Length];
            // Only the first top-level occurrence of each keyword is used; text inside quotes or
            // parentheses is skipped.
            for (int c = 0; c < Clauses.Length; c++) at[c] = FindTop(part, Clauses[c]);
            for (int c = 0; c < Clauses.Length; c++)
            {
                if (at[c] < 0) continue;
                int start = at[c] + Clauses[c].Length, end = part.Length;
                // A clause ends where the nearest later keyword starts. For example, "SELECT a
                // FROM t WHERE x=1 ORDER BY a" gives columns "a", tables "t", where "x=1" and
                // order "a".
                for (int k = 0; k < Clauses.Length; k++) if (at[k] > at[c] && at[k] < end) end = at[k];
                found[Clauses[c]] = part.Substring(start, end - start).Trim();
            }
            string v;
            // Without a top-level SELECT, the verb is the first word upper-cased, so "update t set
            // x=1" gives "UPDATE".
            attrib.s_verb = new PBString(at[0] >= 0 ? "SELECT" : part.Trim().Split(' ')[0].ToUpperInvariant());
            attrib.s_columns = new PBString(found.TryGetValue("SELECT", out v) ? v : "");
            attrib.s_tables = new PBString(found.TryGetValue("FROM", out v) ? v : "");
            attrib.s_where = new PBString(found.TryGetValue("WHERE", out v) ? v : "");
            attrib.s_group = new PBString(found.TryGetValue("GROUP BY", out v) ? v : "");
            attrib.s_having = new PBString(found.TryGetValue("HAVING", out v) ? v : "");
            attrib.s_order = new PBString(found.TryGetValue("ORDER BY", out v) ? v : "");
            astr_sql.Add(attrib);
        }
        return new PBInt((short)astr_sql.Count);
    }

    /// <summary>Builds the statement back from its clauses (elements joined by UNION).</summary>
    public virtual PBString of_assemble_1_2113381388(PBArray astr_sql)
    {
        // Each element is rebuilt starting with "SELECT", whatever its s_verb is, and empty or
        // blank clauses are left out; the elements are joined with " UNION ".
        var parts = new System.Collections.Generic.List<string>();
        foreach (var o in astr_sql)
        {
            var a = (c__n_cst_sqlattrib)o;
            var sb = new System.Text.StringBuilder();
            sb.Append("SELECT ").Append((string)a.s_columns);
            if (((string)a.s_tables ?? "").Trim() != "") sb.Append(" FROM ").Append((string)a.s_tables);
            if (((string)a.s_where ?? "").Trim() != "") sb.Append(" WHERE ").Append((string)a.s_where);
            if (((string)a.s_group ?? "").Trim() != "") sb.Append(" GROUP BY ").Append((string)a.s_group);
            if (((string)a.s_having ?? "").Trim() != "") sb.Append(" HAVING ").Append((string)a.s_having);
            if (((string)a.s_order ?? "").Trim() != "") sb.Append(" ORDER BY ").Append((string)a.s_order);
            parts.Add(sb.ToString());
        }
        return new PBString(string.Join(" UNION ", parts));
    }

    // Keyword positions outside quotes and parentheses.
    static int FindTop(string sql, string keyword)
    {
        // quote holds the open quote character; depth counts open parentheses. A doubled quote
        // closes and reopens, so the state stays consistent.
        int depth = 0; char quote = '\0';
        var words = keyword.Split(' ');
        for (int i = 0; i < sql.Length; i++)
        {
            char ch = sql[i];
            if (quote != '\0') { if (ch == quote) quote = '\0'; continue; }
            if (ch == '\'' || ch == '"') { quote = ch; continue; }
            if (ch == '(') { depth++; continue; }
            if (ch == ')') { depth--; continue; }
            // A match must start on a word boundary, so the FROM inside "xfrom" is not found.
            if (depth != 0 || (i > 0 && (char.IsLetterOrDigit(sql[i - 1]) || sql[i - 1] == '_'))) continue;
            int j = i; bool ok = true;
            foreach (var w in words)
            {
                while (j < sql.Length && char.IsWhiteSpace(sql[j]) && w != words[0]) j++;
                if (j + w.Length > sql.Length || string.Compare(sql, j, w, 0, w.Length, System.StringComparison.OrdinalIgnoreCase) != 0) { ok = false; break; }
                j += w.Length;
            }
            // A match must also end on a word boundary, so "FROMAGE" does not match FROM; the
            // start index is returned.
            if (ok && (j >= sql.Length || !(char.IsLetterOrDigit(sql[j]) || sql[j] == '_'))) return i;
        }
        return -1;
    }

    static System.Collections.Generic.List<string> SplitTop(string sql, string keyword)
    {
        var r = new System.Collections.Generic.List<string>();
        int at;
        // For "SELECT a FROM t UNION ALL SELECT b FROM u", the pieces are "SELECT a FROM t " and
        // "SELECT b FROM u"; ALL is removed only when a space follows it.
        while ((at = FindTop(sql, keyword)) >= 0) { r.Add(sql.Substring(0, at)); sql = sql.Substring(at + keyword.Length); if (sql.TrimStart().StartsWith("ALL ", System.StringComparison.OrdinalIgnoreCase)) sql = sql.TrimStart().Substring(4); }
        // The remainder is always added, so SQL with no top-level UNION gives a one-element list.
        r.Add(sql);
        return r;
    }
}

[PBGroup("n_cst_sql", PBGroupType.NonVisual, "", "compfc.pbl", null, "dotnetxmlapi")]
internal partial class c__n_cst_sql : c__pfc_n_cst_sql
{
}
