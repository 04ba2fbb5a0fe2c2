using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace WeldaVan.SqlTranslation
{
    /// <summary>
    /// Rewrites the SQL Anywhere syntax that the suite's given SQL uses into what PostgreSQL takes.
    /// What PostgreSQL can do itself (schema dba, sys.dummy, functions such as today() and
    /// getnextprimary) is created by database/schema.sql; only the syntax is rewritten here.
    /// String literals and quoted names are left as they are (a quoted "DBA" owner becomes "dba").
    /// </summary>
    public static class SqlAnywhereTranslator
    {
        private const char Mark = '\u0001';
        private const RegexOptions Opt = RegexOptions.IgnoreCase | RegexOptions.CultureInvariant;

        public static string Translate(string sql)
        {
            if (string.IsNullOrEmpty(sql)) return sql;
            var literals = new List<string>();
            string s = Mask(sql, literals);

            s = Regex.Replace(s, @"\bcurrent\s+user\b", "current_user", Opt);
            s = Regex.Replace(s, @"\bcurrent\s+(date|time|timestamp)\b", "current_$1", Opt);
            s = Regex.Replace(s, @"^\s*set\s+temporary\s+option\b.*$", "select 1 where false", Opt | RegexOptions.Singleline);
            s = Regex.Replace(s, @"^(\s*)call\s+", "$1select * from ", Opt);
            s = Regex.Replace(s, @"(?<![\w.])(now|today|getdate)\s*\(\s*\*\s*\)", "$1()", Opt);
            s = Regex.Replace(s, @"(?<![\w.])count\s*\(\s*\)", "count(*)", Opt);
            s = Regex.Replace(s, @"(?<![\w.])string\s*\(", "concat(", Opt);
            s = Regex.Replace(s, @"(?<![\w.])isnull\s*\(", "coalesce(", Opt);
            s = RewriteIfNull(s);
            s = RewriteTop(s);
            s = RewriteOnExisting(s, literals);

            return Unmask(s, literals);
        }

        // 'text', "name" and comments are replaced by a mark so that rewrites never touch them.
        private static string Mask(string sql, List<string> literals)
        {
            var sb = new StringBuilder(sql.Length);
            int i = 0;
            while (i < sql.Length)
            {
                char c = sql[i];
                if (c == '\'' || c == '"')
                {
                    int j = i + 1;
                    while (j < sql.Length)
                    {
                        if (sql[j] == c)
                        {
                            if (j + 1 < sql.Length && sql[j + 1] == c) { j += 2; continue; }
                            break;
                        }
                        j++;
                    }
                    string lit = sql.Substring(i, Math.Min(j + 1, sql.Length) - i);
                    if (c == '"' && string.Equals(lit, "\"DBA\"", StringComparison.OrdinalIgnoreCase)) lit = "\"dba\"";
                    sb.Append(Mark).Append(literals.Count).Append(Mark);
                    literals.Add(lit);
                    i = j + 1;
                }
                else
                {
                    sb.Append(c);
                    i++;
                }
            }
            return sb.ToString();
        }

        private static string Unmask(string s, List<string> literals)
        {
            return Regex.Replace(s, Mark + @"(\d+)" + Mark, m => literals[int.Parse(m.Groups[1].Value)]);
        }

        // Splits the arguments of the call whose "(" is at open; returns the index of its ")".
        private static int Arguments(string s, int open, List<string> args)
        {
            int depth = 0, start = open + 1;
            for (int i = open; i < s.Length; i++)
            {
                if (s[i] == '(') depth++;
                else if (s[i] == ')')
                {
                    depth--;
                    if (depth == 0) { args.Add(s.Substring(start, i - start)); return i; }
                }
                else if (s[i] == ',' && depth == 1) { args.Add(s.Substring(start, i - start)); start = i + 1; }
            }
            return -1;
        }

        // ifnull(a, b) gives b when a is null, else a; ifnull(a, b, c) gives b when a is null, else c.
        private static string RewriteIfNull(string s)
        {
            var re = new Regex(@"(?<![\w.])ifnull\s*\(", Opt);
            Match m;
            while ((m = re.Match(s)).Success)
            {
                var args = new List<string>();
                int close = Arguments(s, m.Index + m.Length - 1, args);
                if (close < 0) break;
                string repl = args.Count == 3
                    ? "(case when (" + args[0] + ") is null then (" + args[1] + ") else (" + args[2] + ") end)"
                    : "coalesce(" + string.Join(",", args) + ")";
                s = s.Substring(0, m.Index) + repl + s.Substring(close + 1);
            }
            return s;
        }

        // select [distinct] top n [start at m] ... gives select [distinct] ... limit n [offset m-1],
        // the limit closing the select's own level of parentheses.
        private static string RewriteTop(string s)
        {
            var re = new Regex(@"\bselect(\s+distinct)?\s+top\s*(\(\s*\d+\s*\)|\d+)(\s+start\s+at\s+(\d+))?", Opt);
            Match m;
            while ((m = re.Match(s)).Success)
            {
                string n = m.Groups[2].Value.Trim().Trim('(', ')').Trim();
                string limit = " limit " + n;
                if (m.Groups[4].Success) limit += " offset " + (int.Parse(m.Groups[4].Value) - 1);
                int end = m.Index + m.Length, depth = 0, stop = s.Length;
                for (int i = end; i < s.Length; i++)
                {
                    if (s[i] == '(') depth++;
                    else if (s[i] == ')') { if (depth == 0) { stop = i; break; } depth--; }
                    else if (s[i] == ';' && depth == 0) { stop = i; break; }
                }
                string body = s.Substring(end, stop - end).TrimEnd();
                s = s.Substring(0, m.Index) + "select" + m.Groups[1].Value + " " + body.TrimStart() + limit + s.Substring(stop);
            }
            return s;
        }

        // insert into t (cols) on existing update|skip values (...) gives PostgreSQL's upsert on
        // the table's primary key (PostgreSQL names it <table>_pkey).
        private static string RewriteOnExisting(string s, List<string> literals)
        {
            var m = Regex.Match(s, @"^(\s*insert\s+into\s+)([\w.""" + Mark + @"]+)\s*(\(([^)]*)\))?\s*on\s+existing\s+(update|skip|error)\s+", Opt);
            if (!m.Success) return s;
            string table = m.Groups[2].Value;
            string rest = s.Substring(m.Index + m.Length);
            string head = m.Groups[1].Value + table + (m.Groups[3].Success ? " " + m.Groups[3].Value : "") + " ";
            string mode = m.Groups[5].Value.ToLowerInvariant();
            if (mode == "error") return head + rest;
            string bare = Unmask(table, literals);
            bare = bare.Substring(bare.LastIndexOf('.') + 1);
            string conflict = " on conflict on constraint " + bare.Trim('"') + "_pkey do ";
            if (mode == "skip" || !m.Groups[4].Success) return head + rest.TrimEnd().TrimEnd(';') + conflict + "nothing";
            var sets = new List<string>();
            foreach (string col in m.Groups[4].Value.Split(','))
                sets.Add(col.Trim() + " = excluded." + col.Trim());
            return head + rest.TrimEnd().TrimEnd(';') + conflict + "update set " + string.Join(", ", sets);
        }
    }
}
