// Stands in for DataWindow .NET (Sybase.DataWindow): the DataWindow expression language as far as the suite's
// filters, finds, sorts and Evaluate() use it (comparisons, and/or/not, like, in, arithmetic, common functions).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Sybase.DataWindow
{
    internal interface IDwExpressionContext
    {
        /// <summary>Column or computed field value by name (or #n) at a row of the primary buffer.</summary>
        object GetValue(string name, int row);
        bool HasColumn(string name);
        string LookUpDisplay(string name, int row);
        int RowCount { get; }
        int CurrentRow { get; }
    }

    internal sealed class DwExpression
    {
        private abstract class Node { public abstract object Eval(IDwExpressionContext c, int row); }

        private sealed class Const : Node
        {
            public object Value;
            public override object Eval(IDwExpressionContext c, int row) => Value;
        }

        private sealed class Ident : Node
        {
            public string Name;
            public override object Eval(IDwExpressionContext c, int row) => c.GetValue(Name, row);
        }

        private sealed class Unary : Node
        {
            public string Op; public Node Operand;
            public override object Eval(IDwExpressionContext c, int row)
            {
                object v = Operand.Eval(c, row);
                if (Op == "not") return v == null ? (object)null : !ToBool(v);
                return v == null ? null : (object)(-ToDouble(v));
            }
        }

        private sealed class Binary : Node
        {
            public string Op; public Node Left, Right;
            public override object Eval(IDwExpressionContext c, int row)
            {
                if (Op == "and")
                {
                    object l = Left.Eval(c, row);
                    if (l != null && !ToBool(l)) return false;
                    object r = Right.Eval(c, row);
                    if (r != null && !ToBool(r)) return false;
                    return l == null || r == null ? (object)null : true;
                }
                if (Op == "or")
                {
                    object l = Left.Eval(c, row);
                    if (l != null && ToBool(l)) return true;
                    object r = Right.Eval(c, row);
                    if (r != null && ToBool(r)) return true;
                    return l == null || r == null ? (object)null : false;
                }
                object a = Left.Eval(c, row), b = Right.Eval(c, row);
                switch (Op)
                {
                    case "+":
                        if (a == null || b == null) return null;
                        if (a is string || b is string) return ToText(a) + ToText(b);
                        if (a is DateTime da && !(b is DateTime)) return da.AddDays(ToDouble(b));
                        return ToDouble(a) + ToDouble(b);
                    case "-": return a == null || b == null ? null : (object)(ToDouble(a) - ToDouble(b));
                    case "*": return a == null || b == null ? null : (object)(ToDouble(a) * ToDouble(b));
                    case "/": return a == null || b == null ? null : (object)(ToDouble(a) / ToDouble(b));
                    case "^": return a == null || b == null ? null : (object)Math.Pow(ToDouble(a), ToDouble(b));
                    case "like":
                        if (a == null || b == null) return null;
                        return Regex.IsMatch(ToText(a), "^" + Regex.Escape(ToText(b)).Replace("%", ".*").Replace("_", ".") + "$", RegexOptions.Singleline);
                }
                if (a == null || b == null) return null;
                int cmp = Compare(a, b);
                switch (Op)
                {
                    case "=": return cmp == 0;
                    case "<>": return cmp != 0;
                    case "<": return cmp < 0;
                    case ">": return cmp > 0;
                    case "<=": return cmp <= 0;
                    case ">=": return cmp >= 0;
                }
                throw new InvalidExpressionException("Unknown operator " + Op, Op);
            }
        }

        private sealed class InList : Node
        {
            public Node Value; public List<Node> Items; public bool Negate;
            public override object Eval(IDwExpressionContext c, int row)
            {
                object v = Value.Eval(c, row);
                if (v == null) return null;
                bool found = Items.Any(i => { object x = i.Eval(c, row); return x != null && Compare(v, x) == 0; });
                return Negate ? !found : found;
            }
        }

        private sealed class Between : Node
        {
            public Node Value, Low, High;
            public override object Eval(IDwExpressionContext c, int row)
            {
                object v = Value.Eval(c, row), lo = Low.Eval(c, row), hi = High.Eval(c, row);
                if (v == null || lo == null || hi == null) return null;
                return Compare(v, lo) >= 0 && Compare(v, hi) <= 0;
            }
        }

        private sealed class Call : Node
        {
            public string Name; public List<Node> Args;
            public override object Eval(IDwExpressionContext c, int row) => CallFunction(Name, Args, c, row);
        }

        private readonly Node _root;
        public string Text { get; }

        public DwExpression(string text)
        {
            Text = text ?? "";
            _tokens = Tokenize(Text);
            _pos = 0;
            _root = ParseOr();
            if (_pos < _tokens.Count) throw new InvalidExpressionException("Unexpected '" + _tokens[_pos].Text + "' in expression: " + Text, Text);
        }

        public object Evaluate(IDwExpressionContext context, int row) => _root.Eval(context, row);

        public bool IsTrue(IDwExpressionContext context, int row)
        {
            object v = Evaluate(context, row);
            return v != null && ToBool(v);
        }

        // ---------------------------------------------------------------- values

        internal static bool ToBool(object v)
        {
            if (v is bool b) return b;
            if (v is string s) return s.Equals("true", StringComparison.OrdinalIgnoreCase) || s.Equals("yes", StringComparison.OrdinalIgnoreCase);
            return IsNumber(v) && ToDouble(v) != 0;
        }

        internal static bool IsNumber(object v) => v is double || v is decimal || v is int || v is long || v is float || v is short || v is byte || v is uint || v is ulong;

        internal static double ToDouble(object v)
        {
            if (v == null) return 0;
            if (v is bool b) return b ? 1 : 0;
            if (v is DateTime d) return d.ToOADate();
            if (v is string s)
                return double.TryParse(s.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, out double r) ? r
                    : double.TryParse(s.Trim(), NumberStyles.Any, CultureInfo.CurrentCulture, out r) ? r : 0;
            return Convert.ToDouble(v, CultureInfo.InvariantCulture);
        }

        internal static string ToText(object v)
        {
            if (v == null) return null;
            if (v is DateTime d) return d.TimeOfDay == TimeSpan.Zero ? d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) : d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
            if (v is double dbl) return dbl.ToString("R", CultureInfo.InvariantCulture);
            if (v is bool b) return b ? "true" : "false";
            return Convert.ToString(v, CultureInfo.InvariantCulture);
        }

        internal static int Compare(object a, object b)
        {
            if (IsNumber(a) || IsNumber(b))
            {
                if ((IsNumber(a) || a is string) && (IsNumber(b) || b is string)) return ToDouble(a).CompareTo(ToDouble(b));
            }
            if (a is DateTime || b is DateTime)
            {
                DateTime da = a is DateTime x ? x : ParseDate(ToText(a)) ?? DateTime.MinValue;
                DateTime db = b is DateTime y ? y : ParseDate(ToText(b)) ?? DateTime.MinValue;
                return da.CompareTo(db);
            }
            if (a is bool || b is bool) return ToBool(a).CompareTo(ToBool(b));
            return string.Compare(ToText(a), ToText(b), StringComparison.CurrentCulture);
        }

        internal static DateTime? ParseDate(string s)
        {
            if (s == null) return null;
            string[] formats = { "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.ffffff", "yyyy-MM-dd HH:mm", "yyyy/MM/dd", "HH:mm:ss", "HH:mm" };
            if (DateTime.TryParseExact(s.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime d)) return d;
            if (DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, out d)) return d;
            return null;
        }

        private static object CallFunction(string name, List<Node> args, IDwExpressionContext c, int row)
        {
            object Arg(int i) => i < args.Count ? args[i].Eval(c, row) : null;
            switch (name)
            {
                case "if": return ToBool(Arg(0) ?? false) ? Arg(1) : Arg(2);
                case "isnull": return Arg(0) == null;
                case "lower": return ToText(Arg(0))?.ToLowerInvariant();
                case "upper": return ToText(Arg(0))?.ToUpperInvariant();
                case "trim": return ToText(Arg(0))?.Trim();
                case "ltrim": return ToText(Arg(0))?.TrimStart();
                case "rtrim": return ToText(Arg(0))?.TrimEnd();
                case "len": return ToText(Arg(0))?.Length;
                case "left": { string s = ToText(Arg(0)); int n = (int)ToDouble(Arg(1)); return s?.Substring(0, Math.Max(0, Math.Min(n, s.Length))); }
                case "right": { string s = ToText(Arg(0)); int n = (int)ToDouble(Arg(1)); return s?.Substring(Math.Max(0, s.Length - Math.Max(0, n))); }
                case "mid":
                    {
                        string s = ToText(Arg(0)); if (s == null) return null;
                        int start = Math.Max(1, (int)ToDouble(Arg(1))) - 1;
                        if (start >= s.Length) return "";
                        int len = args.Count > 2 ? (int)ToDouble(Arg(2)) : s.Length - start;
                        return s.Substring(start, Math.Max(0, Math.Min(len, s.Length - start)));
                    }
                case "pos":
                    {
                        string s = ToText(Arg(0)), f = ToText(Arg(1)); if (s == null || f == null) return null;
                        int start = args.Count > 2 ? Math.Max(1, (int)ToDouble(Arg(2))) - 1 : 0;
                        return start > s.Length ? 0 : s.IndexOf(f, start, StringComparison.Ordinal) + 1;
                    }
                // The pattern goes to .NET Regex, which accepts a much larger syntax than the
                // small set of metacharacters the DataWindow Match function supports, so patterns
                // outside that set behave differently here.
                case "match": { string s = ToText(Arg(0)), p = ToText(Arg(1)); return s == null || p == null ? (object)null : Regex.IsMatch(s, p); }
                case "string":
                    {
                        object v = Arg(0);
                        if (v == null) return null;
                        string fmt = ToText(Arg(1));
                        if (string.IsNullOrEmpty(fmt)) return ToText(v);
                        var type = v is DateTime ? Shared.MaskDataType.DateTimeMask : IsNumber(v) ? Shared.MaskDataType.NumericMask : Shared.MaskDataType.StringMask;
                        return Shared.MaskBase.ParseMask(type, fmt, CultureInfo.CurrentCulture, false).Format(v);
                    }
                case "number": case "real": case "double": case "dec": { object v = Arg(0); return v == null ? (object)null : ToDouble(v); }
                case "integer": case "long": { object v = Arg(0); return v == null ? (object)null : Math.Truncate(ToDouble(v)); }
                case "abs": { object v = Arg(0); return v == null ? (object)null : Math.Abs(ToDouble(v)); }
                case "round": { object v = Arg(0); return v == null ? (object)null : Math.Round(ToDouble(v), (int)ToDouble(Arg(1)), MidpointRounding.AwayFromZero); }
                case "truncate": { object v = Arg(0); double f = Math.Pow(10, ToDouble(Arg(1))); return v == null ? (object)null : Math.Truncate(ToDouble(v) * f) / f; }
                case "isnumber": { object v = Arg(0); return v != null && (IsNumber(v) || double.TryParse(ToText(v), NumberStyles.Any, CultureInfo.InvariantCulture, out _)); }
                case "isdate": { object v = Arg(0); return v is DateTime || ParseDate(ToText(v)) != null; }
                case "date": { object v = Arg(0); return v is DateTime d ? d.Date : ParseDate(ToText(v))?.Date; }
                case "datetime": { object v = Arg(0); return v is DateTime d ? d : ParseDate(ToText(v)); }
                case "today": return DateTime.Today;
                case "now": return DateTime.Now;
                case "year": { object v = Arg(0); return v is DateTime d ? d.Year : (object)null; }
                case "month": { object v = Arg(0); return v is DateTime d ? d.Month : (object)null; }
                case "day": { object v = Arg(0); return v is DateTime d ? d.Day : (object)null; }
                case "getrow": return row;
                case "currentrow": return c.CurrentRow;
                case "rowcount": return c.RowCount;
                case "lookupdisplay": return args.Count > 0 && args[0] is Ident id ? c.LookUpDisplay(id.Name, row) : ToText(Arg(0));
                case "sum": case "count": case "max": case "min": case "avg":
                    {
                        var values = new List<object>();
                        // Every aggregate runs over all rows of the primary buffer, because the
                        // parser drops any range clause such as for group 1 or for page;
                        // DataWindow .NET limits such an aggregate to the named group or page.
                        for (int r = 1; r <= c.RowCount; r++) { object v = args[0].Eval(c, r); if (v != null) values.Add(v); }
                        switch (name)
                        {
                            case "count": return (double)values.Count;
                            case "sum": return values.Sum(ToDouble);
                            case "avg": return values.Count == 0 ? (object)null : values.Average(ToDouble);
                            case "max": return values.Count == 0 ? null : values.Aggregate((x, y) => Compare(x, y) >= 0 ? x : y);
                            default: return values.Count == 0 ? null : values.Aggregate((x, y) => Compare(x, y) <= 0 ? x : y);
                        }
                    }
            }
            throw new InvalidExpressionException("Unknown function " + name + "()", name);
        }

        // ---------------------------------------------------------------- parsing

        private struct Token { public string Text; public char Kind; } // n number, s string, i identifier, o operator

        private readonly List<Token> _tokens;
        private int _pos;

        private static List<Token> Tokenize(string s)
        {
            var list = new List<Token>();
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '\'' || c == '"')
                {
                    var sb = new StringBuilder();
                    i++;
                    while (i < s.Length && s[i] != c)
                    {
                        if (s[i] == '~' && i + 1 < s.Length) { i++; sb.Append(s[i] == 't' ? '\t' : s[i] == 'n' ? '\n' : s[i] == 'r' ? '\r' : s[i]); }
                        else sb.Append(s[i]);
                        i++;
                    }
                    i++;
                    list.Add(new Token { Text = sb.ToString(), Kind = 's' });
                    continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < s.Length && char.IsDigit(s[i + 1])))
                {
                    int start = i;
                    while (i < s.Length && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < s.Length && (s[i] == 'e' || s[i] == 'E') && i + 1 < s.Length && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+'))
                    {
                        i += 2;
                        while (i < s.Length && char.IsDigit(s[i])) i++;
                    }
                    list.Add(new Token { Text = s.Substring(start, i - start), Kind = 'n' });
                    continue;
                }
                if (char.IsLetter(c) || c == '_' || c == '#' || c == '$')
                {
                    int start = i;
                    i++;
                    while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '$' || s[i] == '.')) i++;
                    list.Add(new Token { Text = s.Substring(start, i - start), Kind = 'i' });
                    continue;
                }
                string two = i + 1 < s.Length ? s.Substring(i, 2) : "";
                if (two == "<>" || two == "<=" || two == ">=" || two == "!=") { list.Add(new Token { Text = two == "!=" ? "<>" : two, Kind = 'o' }); i += 2; continue; }
                if ("=<>+-*/^(),".IndexOf(c) >= 0) { list.Add(new Token { Text = c.ToString(), Kind = 'o' }); i++; continue; }
                throw new InvalidExpressionException("Unexpected character '" + c + "' in expression: " + s, s);
            }
            return list;
        }

        private bool IsWord(string word) => _pos < _tokens.Count && _tokens[_pos].Kind == 'i' && _tokens[_pos].Text.Equals(word, StringComparison.OrdinalIgnoreCase);
        private bool IsOp(string op) => _pos < _tokens.Count && _tokens[_pos].Kind == 'o' && _tokens[_pos].Text == op;

        private void ExpectOp(string op)
        {
            if (!IsOp(op)) throw new InvalidExpressionException("Expected '" + op + "' in expression: " + Text, Text);
            _pos++;
        }

        private Node ParseOr()
        {
            Node left = ParseAnd();
            while (IsWord("or")) { _pos++; left = new Binary { Op = "or", Left = left, Right = ParseAnd() }; }
            return left;
        }

        private Node ParseAnd()
        {
            Node left = ParseNot();
            while (IsWord("and")) { _pos++; left = new Binary { Op = "and", Left = left, Right = ParseNot() }; }
            return left;
        }

        private Node ParseNot()
        {
            if (IsWord("not")) { _pos++; return new Unary { Op = "not", Operand = ParseNot() }; }
            return ParseComparison();
        }

        private Node ParseComparison()
        {
            Node left = ParseAdditive();
            foreach (var op in new[] { "=", "<>", "<=", ">=", "<", ">" })
                if (IsOp(op)) { _pos++; return new Binary { Op = op, Left = left, Right = ParseAdditive() }; }
            bool negate = false;
            if (IsWord("not")) { _pos++; negate = true; }
            if (IsWord("like"))
            {
                _pos++;
                Node like = new Binary { Op = "like", Left = left, Right = ParseAdditive() };
                return negate ? new Unary { Op = "not", Operand = like } : like;
            }
            if (IsWord("in"))
            {
                _pos++;
                ExpectOp("(");
                var items = new List<Node>();
                if (!IsOp(")")) { items.Add(ParseAdditive()); while (IsOp(",")) { _pos++; items.Add(ParseAdditive()); } }
                ExpectOp(")");
                return new InList { Value = left, Items = items, Negate = negate };
            }
            if (IsWord("between"))
            {
                _pos++;
                Node low = ParseAdditive();
                if (!IsWord("and")) throw new InvalidExpressionException("Expected 'and' after between in expression: " + Text, Text);
                _pos++;
                Node between = new Between { Value = left, Low = low, High = ParseAdditive() };
                return negate ? new Unary { Op = "not", Operand = between } : between;
            }
            if (negate) throw new InvalidExpressionException("Unexpected 'not' in expression: " + Text, Text);
            return left;
        }

        private Node ParseAdditive()
        {
            Node left = ParseMultiplicative();
            while (IsOp("+") || IsOp("-")) { string op = _tokens[_pos++].Text; left = new Binary { Op = op, Left = left, Right = ParseMultiplicative() }; }
            return left;
        }

        private Node ParseMultiplicative()
        {
            Node left = ParseUnary();
            // The ^ operator shares one left-associative level with * and /, unlike the DataWindow
            // language, where ^ binds tighter: 2 * 3 ^ 2 parses as (2 * 3) ^ 2 and gives 36 here,
            // not 18.
            while (IsOp("*") || IsOp("/") || IsOp("^")) { string op = _tokens[_pos++].Text; left = new Binary { Op = op, Left = left, Right = ParseUnary() }; }
            return left;
        }

        private Node ParseUnary()
        {
            if (IsOp("-")) { _pos++; return new Unary { Op = "-", Operand = ParseUnary() }; }
            if (IsOp("+")) { _pos++; return ParseUnary(); }
            return ParsePrimary();
        }

        private Node ParsePrimary()
        {
            if (_pos >= _tokens.Count) throw new InvalidExpressionException("Unexpected end of expression: " + Text, Text);
            Token t = _tokens[_pos++];
            switch (t.Kind)
            {
                case 'n': return new Const { Value = double.Parse(t.Text, CultureInfo.InvariantCulture) };
                case 's': return new Const { Value = t.Text };
                case 'o':
                    if (t.Text == "(") { Node inner = ParseOr(); ExpectOp(")"); return inner; }
                    break;
                case 'i':
                    string lower = t.Text.ToLowerInvariant();
                    if (IsOp("("))
                    {
                        _pos++;
                        var args = new List<Node>();
                        if (!IsOp(")"))
                        {
                            args.Add(ParseOr());
                            while (IsOp(",")) { _pos++; args.Add(ParseOr()); }
                            // aggregate forms: sum(x for all)
                            while (_pos < _tokens.Count && !IsOp(")")) _pos++;
                        }
                        ExpectOp(")");
                        return new Call { Name = lower, Args = args };
                    }
                    if (lower == "true") return new Const { Value = true };
                    if (lower == "false") return new Const { Value = false };
                    if (lower == "null") return new Const { Value = null };
                    return new Ident { Name = t.Text };
            }
            throw new InvalidExpressionException("Unexpected '" + t.Text + "' in expression: " + Text, Text);
        }
    }
}
