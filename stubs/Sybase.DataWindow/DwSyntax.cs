// Stands in for DataWindow .NET (Sybase.DataWindow): reader and writer of DataWindow source syntax
// (release; datawindow(...) table(column=(...) retrieve="..." update="..." arguments=(...)) text(...) column(...) ...).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace Sybase.DataWindow
{
    /// <summary>One value of the syntax: a plain token, a quoted string or a bracketed list.</summary>
    internal sealed class DwValue
    {
        public string Text;        // token or decoded string; null for a list
        public bool Quoted;
        public List<DwItem> List;  // bracketed list, else null

        public static DwValue Str(string text) => new DwValue { Text = text, Quoted = true };
        public static DwValue Raw(string text) => new DwValue { Text = text };
        public override string ToString() => Text ?? "";
    }

    /// <summary>key=value, a positional value (Key null), or inside PBSELECT a NAME(list) node.</summary>
    internal sealed class DwItem
    {
        public string Key;
        public DwValue Value;
        public bool IsNode;  // NAME( ... ) without '='
    }

    /// <summary>A top-level entry: release, datawindow, header, table, text, column, compute, group ...</summary>
    internal sealed class DwNode
    {
        public string Kind;
        public List<DwItem> Items = new List<DwItem>();
        public string Statement; // for "release 12;" style entries

        public DwItem Find(string key)
        {
            foreach (var item in Items)
                if (item.Key != null && string.Equals(item.Key, key, StringComparison.OrdinalIgnoreCase)) return item;
            return null;
        }

        public string Get(string key) => Find(key)?.Value?.Text;

        public void Set(string key, DwValue value)
        {
            var item = Find(key);
            if (item == null) Items.Add(new DwItem { Key = key, Value = value });
            else item.Value = value;
        }

        public string Name => Get("name");
    }

    internal static class DwSyntaxParser
    {
        private sealed class Tokens
        {
            private readonly string _s;
            public int Pos;
            public Tokens(string s) { _s = s ?? ""; }

            public void SkipSpace()
            {
                while (Pos < _s.Length)
                {
                    if (char.IsWhiteSpace(_s[Pos])) { Pos++; continue; }
                    if (_s[Pos] == '/' && Pos + 1 < _s.Length && _s[Pos + 1] == '*')
                    {
                        int end = _s.IndexOf("*/", Pos + 2, StringComparison.Ordinal);
                        Pos = end < 0 ? _s.Length : end + 2;
                        continue;
                    }
                    if (_s[Pos] == '$' && string.CompareOrdinal(_s, Pos, "$PBExport", 0, 9) == 0) // $PBExportHeader$ / $PBExportComments$ lines
                    {
                        int end = _s.IndexOf('\n', Pos);
                        Pos = end < 0 ? _s.Length : end + 1;
                        continue;
                    }
                    break;
                }
            }

            public bool AtEnd { get { SkipSpace(); return Pos >= _s.Length; } }
            public char Peek { get { SkipSpace(); return Pos < _s.Length ? _s[Pos] : '\0'; } }
            public char PeekRaw => Pos < _s.Length ? _s[Pos] : '\0';

            public static bool IsWordChar(char c) => !(char.IsWhiteSpace(c) || c == '(' || c == ')' || c == '=' || c == ',' || c == ';' || c == '"' || c == '\'' || c == '\0');

            public string Word()
            {
                SkipSpace();
                int start = Pos;
                while (Pos < _s.Length && IsWordChar(_s[Pos])) Pos++;
                return _s.Substring(start, Pos - start);
            }

            public string Quoted()
            {
                SkipSpace();
                char quote = _s[Pos++];
                var sb = new StringBuilder();
                while (Pos < _s.Length && _s[Pos] != quote)
                {
                    char c = _s[Pos++];
                    if (c == '~' && Pos < _s.Length)
                    {
                        char n = _s[Pos++];
                        switch (n)
                        {
                            case 't': sb.Append('\t'); break;
                            case 'r': sb.Append('\r'); break;
                            case 'n': sb.Append('\n'); break;
                            // Any other character after a tilde is kept as that plain character,
                            // so codes such as ~b, ~v, ~f or a decimal code like ~009 are not
                            // turned into control characters here, whereas PowerBuilder strings
                            // read them as control characters.
                            default: sb.Append(n); break;
                        }
                    }
                    else sb.Append(c);
                }
                Pos++; // closing quote
                return sb.ToString();
            }

            /// <summary>Text up to the bracket that closes the one at Pos (inclusive), quotes respected.</summary>
            public string Balanced()
            {
                int start = Pos, depth = 0;
                while (Pos < _s.Length)
                {
                    char c = _s[Pos];
                    if (c == '"' || c == '\'') { Quoted(); continue; }
                    Pos++;
                    if (c == '(') depth++;
                    else if (c == ')' && --depth == 0) break;
                }
                return _s.Substring(start, Pos - start);
            }

            public void Expect(char c)
            {
                SkipSpace();
                if (Pos >= _s.Length || _s[Pos] != c)
                    throw new FormatException("Expected '" + c + "' at position " + Pos + " of the DataWindow syntax.");
                Pos++;
            }
        }

        public static List<DwNode> Parse(string syntax)
        {
            var nodes = new List<DwNode>();
            var t = new Tokens(syntax);
            while (!t.AtEnd)
            {
                char c = t.Peek;
                if (c == ';' || c == ')' || c == ',') { t.Pos++; continue; }
                string kind = t.Word();
                if (kind.Length == 0) throw new FormatException("Unexpected '" + t.Peek + "' at position " + t.Pos + " of the DataWindow syntax.");
                if (t.Peek == '(')
                {
                    t.Pos++;
                    nodes.Add(new DwNode { Kind = kind, Items = ParseList(t) });
                }
                else
                {
                    // release 12; and similar statements
                    var sb = new StringBuilder();
                    while (!t.AtEnd && t.Peek != ';' && t.Peek != '(')
                    {
                        if (sb.Length > 0) sb.Append(' ');
                        sb.Append(t.Peek == '"' || t.Peek == '\'' ? t.Quoted() : t.Word());
                    }
                    if (!t.AtEnd && t.Peek == ';') t.Pos++;
                    nodes.Add(new DwNode { Kind = kind, Statement = sb.ToString() });
                }
            }
            return nodes;
        }

        /// <summary>Parses items up to and including the closing bracket.</summary>
        private static List<DwItem> ParseList(Tokens t)
        {
            var items = new List<DwItem>();
            while (true)
            {
                if (t.AtEnd) return items;
                char c = t.Peek;
                if (c == ')') { t.Pos++; return items; }
                if (c == ',' || c == ';') { t.Pos++; continue; }
                DwValue value;
                if (c == '(')
                {
                    t.Pos++;
                    items.Add(new DwItem { Value = new DwValue { List = ParseList(t) } });
                    continue;
                }
                if (c == '"' || c == '\'') value = DwValue.Str(t.Quoted());
                else
                {
                    string word = t.Word();
                    if (word.Length == 0) { t.Pos++; continue; }
                    if (t.Peek == '(')
                    {
                        t.Pos++;
                        items.Add(new DwItem { Key = word, IsNode = true, Value = new DwValue { List = ParseList(t) } });
                        continue;
                    }
                    value = DwValue.Raw(word);
                }
                if (t.Peek == '=')
                {
                    t.Pos++;
                    items.Add(new DwItem { Key = value.Text, Value = ParseValue(t) });
                }
                else items.Add(new DwItem { Value = value });
            }
        }

        private static DwValue ParseValue(Tokens t)
        {
            char c = t.Peek;
            if (c == '(') { t.Pos++; return new DwValue { List = ParseList(t) }; }
            if (c == '"' || c == '\'') return DwValue.Str(t.Quoted());
            string word = t.Word();
            if (t.PeekRaw == '(') word += t.Balanced(); // type=char(10), decimal(2)
            return DwValue.Raw(word);
        }

        /// <summary>Parses a bare value list such as the one after create/Modify (used by Modify).</summary>
        public static DwValue ParseSingleValue(string text)
        {
            var t = new Tokens(text);
            if (t.AtEnd) return DwValue.Raw("");
            return ParseValue(t);
        }

        /// <summary>A Modify statement list: path=value, create kind(...), destroy [column] name.</summary>
        public static List<(string action, string path, DwValue value)> ParseModify(string text)
        {
            var result = new List<(string, string, DwValue)>();
            var t = new Tokens(text);
            while (!t.AtEnd)
            {
                char c = t.Peek;
                if (c == ',' || c == ';' || c == ')') { t.Pos++; continue; }
                if (c == '"' || c == '\'') throw new FormatException("Unexpected string at position " + t.Pos + " of the Modify text.");
                string word = t.Word();
                if (word.Length == 0) throw new FormatException("Unexpected '" + t.Peek + "' at position " + t.Pos + " of the Modify text.");
                if (word.Equals("create", StringComparison.OrdinalIgnoreCase) && t.Peek != '=')
                {
                    string kind = t.Word();
                    t.SkipSpace();
                    result.Add(("create", kind, DwValue.Raw(kind + t.Balanced())));
                }
                else if (word.Equals("destroy", StringComparison.OrdinalIgnoreCase) && t.Peek != '=')
                {
                    string name = t.Word();
                    if (name.Equals("column", StringComparison.OrdinalIgnoreCase)) result.Add(("destroycolumn", t.Word(), null));
                    else result.Add(("destroy", name, null));
                }
                else
                {
                    t.Expect('=');
                    result.Add(("set", word, ParseValue(t)));
                }
            }
            return result;
        }

        /// <summary>Splits a Describe argument into its property paths (blanks outside quotes and brackets).</summary>
        public static List<string> SplitDescribe(string text)
        {
            var parts = new List<string>();
            var sb = new StringBuilder();
            int depth = 0;
            char quote = '\0';
            for (int i = 0; i < (text ?? "").Length; i++)
            {
                char c = text[i];
                if (quote != '\0')
                {
                    if (c == '~' && i + 1 < text.Length) { sb.Append(c).Append(text[++i]); continue; }
                    if (c == quote) quote = '\0';
                }
                else if (c == '\'' || c == '"') quote = c;
                else if (c == '(') depth++;
                else if (c == ')') depth--;
                else if (char.IsWhiteSpace(c) && depth == 0)
                {
                    if (sb.Length > 0) { parts.Add(sb.ToString()); sb.Clear(); }
                    continue;
                }
                sb.Append(c);
            }
            if (sb.Length > 0) parts.Add(sb.ToString());
            return parts;
        }

        // ---------------------------------------------------------------- writing

        public static string Quote(string text)
        {
            var sb = new StringBuilder("\"");
            foreach (char c in text ?? "")
            {
                switch (c)
                {
                    case '"': sb.Append("~\""); break;
                    case '~': sb.Append("~~"); break;
                    case '\t': sb.Append("~t"); break;
                    case '\r': sb.Append("~r"); break;
                    case '\n': sb.Append("~n"); break;
                    default: sb.Append(c); break;
                }
            }
            return sb.Append('"').ToString();
        }

        public static string Write(List<DwNode> nodes)
        {
            var sb = new StringBuilder();
            foreach (var node in nodes)
            {
                if (node.Statement != null) sb.Append(node.Kind).Append(' ').Append(node.Statement).Append(";\r\n");
                else
                {
                    sb.Append(node.Kind).Append('(');
                    WriteItems(sb, node.Items);
                    sb.Append(" )\r\n");
                }
            }
            return sb.ToString();
        }

        private static void WriteItems(StringBuilder sb, List<DwItem> items)
        {
            bool first = true;
            bool positional = items.Count > 0 && items.TrueForAll(i => i.Key == null);
            foreach (var item in items)
            {
                if (!first) sb.Append(positional ? ", " : " ");
                first = false;
                if (item.Key != null) sb.Append(item.Key).Append(item.IsNode ? "" : "=");
                WriteValue(sb, item.Value);
            }
        }

        private static void WriteValue(StringBuilder sb, DwValue value)
        {
            if (value.List != null)
            {
                sb.Append('(');
                WriteItems(sb, value.List);
                sb.Append(')');
            }
            else if (value.Quoted) sb.Append(Quote(value.Text));
            else sb.Append(value.Text);
        }

        internal static string Invariant(object value) => Convert.ToString(value, CultureInfo.InvariantCulture);
    }
}
