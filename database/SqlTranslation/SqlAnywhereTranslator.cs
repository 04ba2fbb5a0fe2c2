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
            // sortkey(name, collation) orders by the name without case, byte by byte.
            s = Regex.Replace(s, @"(?<![\w.])sortkey\s*\(([^()]*?),\s*\d+\s*\)", "upper($1) collate \"C\"", Opt);
            s = RewriteIfNull(s);
            s = RewriteTrimOfNumber(s);
            s = RewriteMd5Hex(s);
            s = RewriteIfExpression(s);
            s = RewriteAliasReferences(s);
            s = RewriteUpdate(s, literals);
            s = RewriteTop(s);
            // SQL Anywhere's LIKE reads [_], [%] and [[] as that character; PostgreSQL's escapes it with a backslash.
            s = Regex.Replace(s, @"\blike\s+\?", @"like regexp_replace(?, '\[([_%[])\]', '\\\1', 'g')", Opt);
            s = Regex.Replace(s, @"\blike\s+" + Mark + @"(\d+)" + Mark, m =>
            {
                int n = int.Parse(m.Groups[1].Value);
                literals[n] = Regex.Replace(literals[n], @"\[([_%[])\]", @"\$1");
                return m.Value;
            }, Opt);
            // A compound statement sent as one batch (BEGIN ... END) runs as its statements, one by one.
            var compound = Regex.Match(s, @"^\s*begin\s+(.*?);?\s*end\s*;?\s*$", Opt | RegexOptions.Singleline);
            if (compound.Success)
            {
                var statements = new List<string>();
                foreach (string statement in compound.Groups[1].Value.Split(';'))
                    if (statement.Trim().Length > 0) statements.Add(RewriteOnExisting(statement.Trim(), literals));
                s = string.Join("; ", statements);
            }
            else
            {
                s = RewriteOnExisting(s, literals);
            }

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
                    if (c == '"') lit = lit.ToLowerInvariant(); // SQL Anywhere names are case-insensitive, quoted or not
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

        // trim(cast(x as decimal(p, s))): SQL Anywhere trims the number's text; PostgreSQL trims only text.
        private static string RewriteTrimOfNumber(string s)
        {
            var re = new Regex(@"(?<![\w.])trim\s*\(", Opt);
            var number = new Regex(@"^\s*cast\s*\(.*\bas\s+(decimal|numeric)\b[^()]*(\([^()]*\))?\s*\)\s*$", Opt | RegexOptions.Singleline);
            for (Match m = re.Match(s); m.Success; m = re.Match(s, m.Index + m.Length))
            {
                var args = new List<string>();
                int close = Arguments(s, m.Index + m.Length - 1, args);
                if (close < 0 || args.Count != 1 || !number.IsMatch(args[0])) continue;
                s = s.Substring(0, m.Index + m.Length) + "(" + args[0] + ")::varchar" + s.Substring(close);
            }
            return s;
        }

        // convert(varchar(32), hashbytes('MD5', x), 2): the MD5 of x as 32 hex digits (SQL Server syntax sent to Access).
        private static string RewriteMd5Hex(string s)
        {
            var re = new Regex(@"(?<![\w.])convert\s*\(\s*varchar\s*\(\s*32\s*\)\s*,\s*hashbytes\s*\(", Opt);
            for (Match m = re.Match(s); m.Success; m = re.Match(s, m.Index + 1))
            {
                var convertArgs = new List<string>();
                int close = Arguments(s, s.IndexOf('(', m.Index), convertArgs);
                var hashArgs = new List<string>();
                if (close < 0 || convertArgs.Count != 3 || convertArgs[2].Trim() != "2"
                    || Arguments(s, m.Index + m.Length - 1, hashArgs) < 0 || hashArgs.Count != 2) continue;
                s = s.Substring(0, m.Index) + "md5(cast(" + hashArgs[1] + " as varchar))" + s.Substring(close + 1);
            }
            return s;
        }

        // The expression if c then a [else b] endif gives case when c then a [else b] end (innermost first).
        private static string RewriteIfExpression(string s)
        {
            var endif = new Regex(@"\bendif\b", Opt);
            Match e;
            while ((e = endif.Match(s)).Success)
            {
                var ifs = Regex.Matches(s.Substring(0, e.Index), @"\bif\b", Opt);
                if (ifs.Count == 0) break;
                var f = ifs[ifs.Count - 1];
                s = s.Substring(0, f.Index) + "case when" + s.Substring(f.Index + f.Length, e.Index - f.Index - f.Length) + "end" + s.Substring(e.Index + e.Length);
            }
            return s;
        }

        // select e1 as a, f(a) as b from t: SQL Anywhere lets a select item use an earlier item's alias. Gives
        // select a, b from t, lateral (select e1 as a) x1, lateral (select f(a) as b) x2 (the ? keep their order
        // as long as the from list has none).
        private static string RewriteAliasReferences(string s)
        {
            var m = Regex.Match(s, @"^\s*select\s+", Opt);
            if (!m.Success) return s;
            int depth = 0, from = -1, start = m.Length;
            var items = new List<string>();
            for (int i = start; i < s.Length && from < 0; i++)
            {
                if (s[i] == '(') depth++;
                else if (s[i] == ')') depth--;
                else if (depth == 0 && s[i] == ',') { items.Add(s.Substring(start, i - start)); start = i + 1; }
                else if (depth == 0 && Regex.IsMatch(s.Substring(i), @"^\bfrom\b", Opt) && (i == 0 || !char.IsLetterOrDigit(s[i - 1]) && s[i - 1] != '_'))
                { items.Add(s.Substring(start, i - start)); from = i; }
            }
            if (from < 0) return s;
            var aliases = new List<string>();
            var exprs = new List<string>();
            bool refers = false, plain = false;
            foreach (string item in items)
            {
                var a = Regex.Match(item, @"^(.*?)\s*\bas\s+(\w+)\s*$", Opt | RegexOptions.Singleline);
                if (!a.Success) { plain = true; continue; }
                foreach (string earlier in aliases)
                    if (Regex.IsMatch(a.Groups[1].Value, @"(?<![\w." + Mark + @"])" + Regex.Escape(earlier) + @"(?![\w(])", Opt)) refers = true;
                aliases.Add(a.Groups[2].Value);
                exprs.Add(a.Groups[1].Value.Trim());
            }
            if (!refers || plain) return RewriteWhereAliases(s, from, aliases, exprs);
            var end = Regex.Match(s.Substring(from + 4), @"\b(where|group|order|having|limit|union)\b", Opt);
            int stop = end.Success ? from + 4 + end.Index : s.Length;
            string fromList = s.Substring(from + 4, stop - from - 4).TrimEnd();
            if (fromList.Contains("?")) return s;
            var laterals = new StringBuilder();
            for (int i = 0; i < exprs.Count; i++)
                laterals.Append(", lateral (select ").Append(exprs[i]).Append(" as ").Append(aliases[i]).Append(") x").Append(i + 1);
            return s.Substring(0, m.Length) + string.Join(", ", aliases) + " from" + fromList + laterals + " " + s.Substring(stop);
        }

        // A select-list alias named in WHERE (SQL Anywhere resolves it there, PostgreSQL does not) becomes its expression.
        private static string RewriteWhereAliases(string s, int from, List<string> aliases, List<string> exprs)
        {
            var where = Regex.Match(s.Substring(from), @"\bwhere\b", Opt);
            if (!where.Success) return s;
            int start = from + where.Index + where.Length;
            var end = Regex.Match(s.Substring(start), @"\b(group|order|having|limit|union)\b", Opt);
            int stop = end.Success ? start + end.Index : s.Length;
            string clause = s.Substring(start, stop - start);
            for (int i = 0; i < aliases.Count; i++)
            {
                if (Regex.IsMatch(exprs[i], @"(^|\.)" + Regex.Escape(aliases[i]) + "$", Opt)) continue;
                clause = Regex.Replace(clause, @"(?<![\w." + Mark + @"])" + Regex.Escape(aliases[i]) + @"(?![\w(.])", "(" + exprs[i] + ")", Opt);
            }
            return s.Substring(0, start) + clause + s.Substring(stop);
        }

        // update t set t.c = v ... from t, u where ...: PostgreSQL takes no table name before a SET column, and the
        // updated table is not named again in FROM (update t set c = v from u where ...).
        private static string RewriteUpdate(string s, List<string> literals)
        {
            var m = Regex.Match(s, @"^(\s*update\s+)([\w." + Mark + @"]+)(\s+set\s+)", Opt);
            if (!m.Success) return s;
            string table = m.Groups[2].Value, bare = Bare(table, literals);
            int start = m.Index + m.Length, depth = 0, end = s.Length;
            var parts = new List<string>();
            int from = -1, part = start;
            for (int i = start; i < s.Length; i++)
            {
                if (s[i] == '(') depth++;
                else if (s[i] == ')') depth--;
                else if (depth == 0 && s[i] == ',') { parts.Add(s.Substring(part, i - part)); part = i + 1; }
                else if (depth == 0 && (i == 0 || !char.IsLetterOrDigit(s[i - 1]) && s[i - 1] != '_'))
                {
                    var k = Regex.Match(s.Substring(i), @"^(from|where)\b", Opt);
                    if (k.Success) { end = i; if (k.Value.ToLowerInvariant() == "from") from = i; break; }
                }
            }
            parts.Add(s.Substring(part, end - part));
            for (int p = 0; p < parts.Count; p++)
                parts[p] = Regex.Replace(parts[p], @"^(\s*)(?:[\w" + Mark + @"]+\.)+([\w" + Mark + @"]+\s*=)", "$1$2", Opt);
            string rest = s.Substring(end);
            if (from >= 0)
            {
                var f = Regex.Match(rest, @"^from\s+(.*?)(?=\bwhere\b|$)", Opt | RegexOptions.Singleline);
                var tables = new List<string>();
                foreach (string t in f.Groups[1].Value.Split(','))
                    if (Bare(t.Trim(), literals) != bare) tables.Add(t.Trim());
                rest = (tables.Count > 0 ? "from " + string.Join(", ", tables) + " " : "") + rest.Substring(f.Length);
            }
            return s.Substring(0, start) + string.Join(",", parts) + " " + rest;
        }

        private static string Bare(string name, List<string> literals)
        {
            string n = Unmask(name, literals).Trim().Trim('"');
            n = n.Substring(n.LastIndexOf('.') + 1).Trim('"');
            return n.ToLowerInvariant();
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
            var m = Regex.Match(s, @"^(\s*insert\s+into\s+)([\w.""" + Mark + @"]+)\s*(\(([^)]*)\))?\s*on\s+existing\s+(update|skip|error)\s+(with\s+auto\s+name\s+)?", Opt);
            if (!m.Success) return s;
            string table = m.Groups[2].Value;
            string rest = s.Substring(m.Index + m.Length);
            string columns = m.Groups[3].Success ? " " + m.Groups[3].Value : "";
            if (m.Groups[6].Success)
            {
                // WITH AUTO NAME: the select's item names are the table's columns ("x AS y" names y).
                var items = Regex.Match(rest, @"^\s*select\s+(.*?)\s+from\s", Opt | RegexOptions.Singleline);
                if (items.Success)
                {
                    var names = new List<string>();
                    foreach (string item in items.Groups[1].Value.Split(','))
                        names.Add(Regex.Match(item.Trim(), @"[\w" + Mark + @"]+$").Value);
                    columns = " (" + string.Join(", ", names) + ")";
                }
            }
            string head = m.Groups[1].Value + table + columns + " ";
            string mode = m.Groups[5].Value.ToLowerInvariant();
            if (mode == "error") return head + rest;
            string bare = Unmask(table, literals);
            bare = bare.Substring(bare.LastIndexOf('.') + 1);
            string conflict = " on conflict on constraint " + bare.Trim('"') + "_pkey do ";
            if (mode == "skip" || columns.Length == 0) return head + rest.TrimEnd().TrimEnd(';') + conflict + "nothing";
            var sets = new List<string>();
            foreach (string col in columns.Trim().Trim('(', ')').Split(','))
                sets.Add(col.Trim() + " = excluded." + col.Trim());
            return head + rest.TrimEnd().TrimEnd(';') + conflict + "update set " + string.Join(", ", sets);
        }
    }
}
