/*
 * Turns CSS text into the RuleSet, Selector and Declaration model. ParseStyleNodeValue cuts the
 * text into selector and block pairs by brace matching, then gives each selector to ParseSelector
 * and each block to ParseDeclarations. ParseDeclarations splits on semicolons outside quotes and
 * parentheses and strips !important. ParseExpression breaks each value into terms, which
 * ParseValue classifies as string, hex, url, function or number with unit. An @media block without
 * the word print is parsed recursively, and its rules are added in place. Other @-blocks are
 * dropped.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace Telerik.WinForms.Documents.FormatProviders.Html.CSS
{
    /// <summary>
    /// Reads CSS: the rules of a style element and the declarations of a style attribute. Comments are skipped,
    /// as are @-rules (their blocks included).
    /// </summary>
    public static class Parser
    {
        /// <summary>
        /// The groups are sign, number and unit: "-1.5em" gives "-", "1.5" and "em". ".5" matches,
        /// while "5." does not.
        /// </summary>
        private static readonly Regex NumberRegex = new Regex(@"^([+-]?)(\d*\.?\d+)([a-zA-Z%]*)$", RegexOptions.Compiled);

        public static IList<RuleSet> ParseStyleNodeValue(string css)
        {
            List<RuleSet> result = new List<RuleSet>();
            // Comments go first, so braces or semicolons inside them are not counted.
            string text = RemoveComments(css ?? string.Empty);
            int position = 0;
            while (position < text.Length)
            {
                int open = text.IndexOf('{', position);
                // Text after the last block that has no opening brace is ignored.
                if (open < 0)
                {
                    break;
                }

                string selectorText = text.Substring(position, open - position).Trim();
                // For an unclosed block, FindBlockEnd returns the text length, so the body runs to
                // the end and the loop stops.
                int close = FindBlockEnd(text, open);
                string body = text.Substring(open + 1, Math.Max(0, close - open - 1));
                position = Math.Min(text.Length, close + 1);

                // Any @ before the brace marks the whole block as an @-rule.
                int at = selectorText.LastIndexOf('@');
                if (at >= 0)
                {
                    // "@media screen { p {...} }" has its inner rules parsed and added. "@media
                    // print", @font-face and other @-blocks are skipped by the continue below.
                    if (selectorText.Substring(at).StartsWith("@media", StringComparison.OrdinalIgnoreCase) && selectorText.IndexOf("print", at, StringComparison.OrdinalIgnoreCase) < 0)
                    {
                        result.AddRange(ParseStyleNodeValue(body));
                    }

                    continue;
                }

                RuleSet ruleSet = new RuleSet();
                // A selector list such as "h1, h2" gives one Selector per entry, and empty entries
                // are dropped.
                foreach (string selector in selectorText.Split(',').Select(s => s.Trim()).Where(s => s.Length > 0))
                {
                    ruleSet.Selectors.Add(ParseSelector(selector));
                }

                ruleSet.Declarations.AddRange(ParseDeclarations(body));
                // A block with no selector text, such as "{ color: red }", yields no rule.
                if (ruleSet.Selectors.Count > 0)
                {
                    result.Add(ruleSet);
                }
            }

            return result;
        }

        /// <summary>
        /// One declaration, e.g. "font-weight: bold"; null when the text holds none.
        /// </summary>
        public static Declaration ParseDeclaration(string declaration)
        {
            // Only the first declaration of the text is returned.
            return ParseDeclarations(declaration).FirstOrDefault();
        }

        public static IList<Declaration> ParseDeclarations(string text)
        {
            List<Declaration> result = new List<Declaration>();
            // The split respects quotes and parentheses, so a semicolon inside url(...) or a
            // quoted string does not end the declaration.
            foreach (string part in SplitOutside(RemoveComments(text ?? string.Empty), ';'))
            {
                int colon = part.IndexOf(':');
                if (colon <= 0)
                {
                    continue;
                }

                string name = part.Substring(0, colon).Trim().ToLowerInvariant();
                string value = part.Substring(colon + 1).Trim();
                bool important = false;
                // "red !important" becomes the value "red" with Important set.
                int bang = value.LastIndexOf("!important", StringComparison.OrdinalIgnoreCase);
                if (bang >= 0)
                {
                    important = true;
                    value = value.Substring(0, bang).Trim();
                }

                // A declaration left with no value, such as "color: !important", is dropped.
                if (name.Length == 0 || value.Length == 0)
                {
                    continue;
                }

                result.Add(new Declaration { Name = name, Expression = ParseExpression(value), Important = important });
            }

            return result;
        }

        private static Expression ParseExpression(string value)
        {
            Expression expression = new Expression();
            StringBuilder current = new StringBuilder();
            int depth = 0;
            char quote = '\0';
            Action flush = () =>
            {
                if (current.Length > 0)
                {
                    expression.PropertyValues.Add(ParseValue(current.ToString()));
                    current.Clear();
                }
            };

            foreach (char c in value)
            {
                // Inside quotes every character, including spaces and commas, stays in the term
                // until the matching quote.
                if (quote != '\0')
                {
                    current.Append(c);
                    if (c == quote)
                    {
                        quote = '\0';
                    }
                }
                else if (c == '"' || c == '\'')
                {
                    quote = c;
                    current.Append(c);
                }
                else if (c == '(')
                {
                    depth++;
                    current.Append(c);
                }
                else if (c == ')')
                {
                    depth--;
                    current.Append(c);
                }
                else if (depth == 0 && (char.IsWhiteSpace(c) || c == ','))
                {
                    flush();
                }
                else
                {
                    current.Append(c);
                }
            }

            flush();
            return expression;
        }

        private static PropertyValue ParseValue(string term)
        {
            // A quoted term becomes a String value without its quotes.
            if (term.Length >= 2 && (term[0] == '"' || term[0] == '\'') && term[term.Length - 1] == term[0])
            {
                return new PropertyValue { Type = PropertyValueType.String, Value = term.Substring(1, term.Length - 2) };
            }

            if (term.StartsWith("#"))
            {
                return new PropertyValue { Type = PropertyValueType.Hex, Value = term };
            }

            if (term.StartsWith("url(", StringComparison.OrdinalIgnoreCase))
            {
                // "url('a.png')" loses "url(", the closing parenthesis, spaces and quotes, which
                // leaves "a.png".
                return new PropertyValue { Type = PropertyValueType.Url, Value = term.Substring(4).TrimEnd(')').Trim().Trim('"', '\'') };
            }

            // This check comes after the url test, so any other name followed by parentheses is
            // kept whole as a Function.
            if (term.IndexOf('(') > 0)
            {
                return new PropertyValue { Type = PropertyValueType.Function, Value = term };
            }

            Match match = NumberRegex.Match(term);
            if (match.Success)
            {
                // Value holds the digits without the sign: "+2px" gives Value "2", Sign '+' and
                // Unit PX.
                PropertyValue number = new PropertyValue { Type = PropertyValueType.Number, Value = match.Groups[2].Value };
                if (match.Groups[1].Value.Length > 0)
                {
                    number.Sign = match.Groups[1].Value[0];
                }

                string unit = match.Groups[3].Value;
                if (unit.Length > 0)
                {
                    // An unknown unit such as "10foo" leaves Unit null, the same as a bare number.
                    number.Unit = ParseUnit(unit);
                }

                return number;
            }

            // Anything else, such as "bold" or "auto", is kept as a plain String.
            return new PropertyValue { Type = PropertyValueType.String, Value = term };
        }

        private static Unit? ParseUnit(string unit)
        {
            // "%" is handled by itself because the enum member is named Percent.
            if (unit == "%")
            {
                return Unit.Percent;
            }

            // Enum names are compared case-insensitively, so "px", "PX" and "hz" map to PX, PX and
            // Hz.
            foreach (Unit value in Enum.GetValues(typeof(Unit)))
            {
                if (string.Equals(value.ToString(), unit, StringComparison.OrdinalIgnoreCase))
                {
                    return value;
                }
            }

            return null;
        }

        private static Selector ParseSelector(string text)
        {
            Selector selector = new Selector();
            // ">", "+" and "~" become spaces, so every combinator is treated as a descendant one:
            // "ul > li" gives the parts "ul" and "li".
            foreach (string compound in Regex.Split(text.Replace(">", " ").Replace("+", " ").Replace("~", " "), @"\s+").Where(s => s.Length > 0))
            {
                SelectorPart first = null, last = null;
                // The tokens are an [attribute], a pseudo with optional arguments, or a name, #id
                // or .class. "a.note:hover" gives "a", ".note" and ":hover".
                foreach (Match m in Regex.Matches(compound, @"\[[^\]]*\]|::?[-\w]+(\([^)]*\))?|[#.]?[-\w*]+"))
                {
                    SelectorPart part = ParseSimple(m.Value);
                    if (part == null)
                    {
                        // Tokens that ParseSimple rejects are skipped. A compound with no accepted
                        // token adds no part.
                        continue;
                    }

                    if (first == null)
                    {
                        first = part;
                    }
                    else
                    {
                        // The first token heads the compound, and each later token becomes the
                        // Child of the one before it.
                        last.Child = part;
                    }

                    last = part;
                }

                if (first != null)
                {
                    selector.SelectorParts.Add(first);
                }
            }

            return selector;
        }

        private static SelectorPart ParseSimple(string token)
        {
            if (token == "*")
            {
                // The universal selector adds no test, so "*" alone produces no part.
                return null;
            }

            if (token.StartsWith("#"))
            {
                return new SelectorPart { ID = token.Substring(1) };
            }

            if (token.StartsWith("."))
            {
                return new SelectorPart { Class = token.Substring(1) };
            }

            if (token.StartsWith(":"))
            {
                // Both ":before" and "::before" become "before". Arguments are kept, as in
                // "nth-child(2)".
                return new SelectorPart { Pseudo = token.TrimStart(':') };
            }

            if (token.StartsWith("["))
            {
                string inner = token.Substring(1, token.Length - 2);
                // "[lang|=en]" gives the operand "lang", the operator "|=" and the value "en".
                // "[href]" matches with no operator.
                Match m = Regex.Match(inner, @"^\s*([-\w]+)\s*(?:([~|^$*]?=)\s*(.*))?$");
                if (!m.Success)
                {
                    return null;
                }

                Attribute attribute = new Attribute { Operand = m.Groups[1].Value.ToLowerInvariant() };
                if (m.Groups[2].Success)
                {
                    switch (m.Groups[2].Value)
                    {
                        case "~=": attribute.Operator = AttributeOperator.InList; break;
                        case "|=": attribute.Operator = AttributeOperator.Hyphenated; break;
                        case "^=": attribute.Operator = AttributeOperator.BeginsWith; break;
                        case "$=": attribute.Operator = AttributeOperator.EndsWith; break;
                        case "*=": attribute.Operator = AttributeOperator.Contains; break;
                        // The default covers plain "=", since only the listed forms can reach
                        // here.
                        default: attribute.Operator = AttributeOperator.Equals; break;
                    }

                    // Quotes around the value are removed: [type="text"] gives "text".
                    attribute.Value = m.Groups[3].Value.Trim().Trim('"', '\'');
                }

                return new SelectorPart { Attribute = attribute };
            }

            // Element names are lowercased, so "DIV" and "div" match alike.
            return new SelectorPart { ElementName = token.ToLowerInvariant() };
        }

        private static string RemoveComments(string text)
        {
            // Block comments are removed non-greedily across lines. The HTML comment markers that
            // can wrap style content are stripped as well, which keeps the CSS between them.
            return Regex.Replace(text, @"/\*.*?\*/", string.Empty, RegexOptions.Singleline).Replace("<!--", string.Empty).Replace("-->", string.Empty);
        }

        private static int FindBlockEnd(string text, int open)
        {
            // Counting starts at the opening brace, so nested blocks, such as rules inside @media,
            // close at their own matching brace.
            int depth = 0;
            for (int i = open; i < text.Length; i++)
            {
                if (text[i] == '{')
                {
                    depth++;
                }
                else if (text[i] == '}' && --depth == 0)
                {
                    return i;
                }
            }

            // An unbalanced block reports the text length as its end.
            return text.Length;
        }

        private static IEnumerable<string> SplitOutside(string text, char separator)
        {
            StringBuilder current = new StringBuilder();
            int depth = 0;
            char quote = '\0';
            foreach (char c in text)
            {
                // While inside quotes, only the closing quote is looked for. Every character,
                // separators included, is kept.
                if (quote != '\0')
                {
                    if (c == quote)
                    {
                        quote = '\0';
                    }
                }
                else if (c == '"' || c == '\'')
                {
                    quote = c;
                }
                else if (c == '(')
                {
                    depth++;
                }
                else if (c == ')')
                {
                    depth--;
                }
                else if (c == separator && depth == 0)
                {
                    // The separator itself is not appended. Empty pieces from ";;" are still
                    // yielded, and ParseDeclarations skips them at its colon check.
                    yield return current.ToString();
                    current.Clear();
                    continue;
                }

                current.Append(c);
            }

            // A trailing separator leaves nothing to yield, so no empty last piece is returned.
            if (current.Length > 0)
            {
                yield return current.ToString();
            }
        }
    }
}
