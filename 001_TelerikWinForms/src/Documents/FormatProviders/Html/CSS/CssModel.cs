using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Telerik.WinForms.Documents.FormatProviders.Html.CSS
{
    /// <summary>
    /// Where a CSS declaration comes from: the importer's defaults, a style sheet of the document, or an element's
    /// style attribute.
    /// </summary>
    public enum DeclarationOrigin
    {
        DefaultStylesheet,
        UserStylesheet,
        InlineStyle,
    }

    /// <summary>
    /// The unit of a CSS number.
    /// </summary>
    public enum Unit
    {
        None,
        Percent,
        PX,
        PT,
        PC,
        EM,
        EX,
        CH,
        REM,
        VW,
        VH,
        VM,
        CM,
        MM,
        IN,
        DEG,
        RAD,
        GRAD,
        TURN,
        GD,
        MS,
        S,
        Hz,
        kHz,
    }

    public enum PropertyValueType
    {
        String,
        Number,
        Hex,
        Function,
        Url,
    }

    public enum AttributeOperator
    {
        Equals,
        InList,
        Hyphenated,
        EndsWith,
        BeginsWith,
        Contains,
    }

    /// <summary>
    /// One style rule: the selectors it applies to and its declarations.
    /// </summary>
    public class RuleSet
    {
        public RuleSet()
        {
            this.Selectors = new List<Selector>();
            this.Declarations = new List<Declaration>();
        }

        public List<Selector> Selectors { get; private set; }

        public List<Declaration> Declarations { get; private set; }

        public override string ToString()
        {
            return string.Join(", ", this.Selectors) + " { " + string.Join("; ", this.Declarations) + " }";
        }
    }

    /// <summary>
    /// A selector: compound parts that must match an element and its ancestors, the last part the element itself
    /// ("div p.note" has the parts "div" and "p.note").
    /// </summary>
    public class Selector
    {
        public Selector()
        {
            this.SelectorParts = new List<SelectorPart>();
        }

        public List<SelectorPart> SelectorParts { get; private set; }

        public override string ToString()
        {
            return string.Join(" ", this.SelectorParts);
        }
    }

    /// <summary>
    /// One simple test of a compound selector (element name, #id, .class, :pseudo or [attribute]); the rest of the
    /// compound follows in Child.
    /// </summary>
    public class SelectorPart
    {
        public string ElementName { get; set; }

        public string ID { get; set; }

        public string Class { get; set; }

        public string Pseudo { get; set; }

        public Attribute Attribute { get; set; }

        public SelectorPart Child { get; set; }

        public override string ToString()
        {
            string own = this.ElementName ?? (this.ID != null ? "#" + this.ID : this.Class != null ? "." + this.Class : this.Pseudo != null ? ":" + this.Pseudo : this.Attribute != null ? this.Attribute.ToString() : string.Empty);
            return own + (this.Child != null ? this.Child.ToString() : string.Empty);
        }
    }

    /// <summary>
    /// An attribute test of a selector, e.g. [lang|=en]: the attribute (operand), the comparison and the value.
    /// </summary>
    public class Attribute
    {
        public string Operand { get; set; }

        public AttributeOperator? Operator { get; set; }

        public string Value { get; set; }

        public override string ToString()
        {
            return "[" + this.Operand + (this.Operator.HasValue ? "=" + this.Value : string.Empty) + "]";
        }
    }

    /// <summary>
    /// One property and its value, e.g. "color: red !important".
    /// </summary>
    public class Declaration
    {
        public string Name { get; set; }

        public Expression Expression { get; set; }

        public bool Important { get; set; }

        public override string ToString()
        {
            return this.Name + ": " + this.Expression + (this.Important ? " !important" : string.Empty);
        }
    }

    /// <summary>
    /// The value of a declaration as its space or comma separated parts.
    /// </summary>
    public class Expression
    {
        public Expression()
        {
            this.PropertyValues = new List<PropertyValue>();
        }

        public List<PropertyValue> PropertyValues { get; private set; }

        public override string ToString()
        {
            return string.Join(" ", this.PropertyValues);
        }
    }

    /// <summary>
    /// One part of a value: a number with its unit and sign, a text, a hex colour, or a function such as rgb(...).
    /// </summary>
    public class PropertyValue
    {
        public PropertyValueType Type { get; set; }

        public string Value { get; set; }

        public Unit? Unit { get; set; }

        public char? Sign { get; set; }

        public string SignChar
        {
            get { return this.Sign.HasValue ? this.Sign.Value.ToString() : string.Empty; }
        }

        public bool IsColor
        {
            get
            {
                System.Drawing.Color color;
                return TryGetColor(out color);
            }
        }

        /// <summary>
        /// The colour the value names (#rgb, #rrggbb, rgb(), rgba() or a colour name); empty when it names none.
        /// </summary>
        public System.Drawing.Color ToColor()
        {
            System.Drawing.Color color;
            return this.TryGetColor(out color) ? color : System.Drawing.Color.Empty;
        }

        private bool TryGetColor(out System.Drawing.Color color)
        {
            color = System.Drawing.Color.Empty;
            string value = (this.Value ?? string.Empty).Trim();
            if (value.StartsWith("#"))
            {
                string hex = value.Substring(1);
                if (hex.Length == 3)
                {
                    hex = new string(hex.SelectMany(c => new[] { c, c }).ToArray());
                }

                int argb;
                if (hex.Length == 6 && int.TryParse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out argb))
                {
                    color = System.Drawing.Color.FromArgb(255, (argb >> 16) & 255, (argb >> 8) & 255, argb & 255);
                    return true;
                }

                return false;
            }

            string lower = value.ToLowerInvariant();
            if (lower.StartsWith("rgb"))
            {
                int open = lower.IndexOf('('), close = lower.LastIndexOf(')');
                if (open < 0 || close < open)
                {
                    return false;
                }

                string[] parts = lower.Substring(open + 1, close - open - 1).Split(',');
                if (parts.Length < 3)
                {
                    return false;
                }

                Func<string, int> channel = p =>
                {
                    p = p.Trim();
                    double v = p.EndsWith("%") ? double.Parse(p.TrimEnd('%'), CultureInfo.InvariantCulture) * 2.55 : double.Parse(p, CultureInfo.InvariantCulture);
                    return Math.Max(0, Math.Min(255, (int)Math.Round(v)));
                };
                int alpha = parts.Length > 3 ? (int)Math.Round(Math.Max(0, Math.Min(1, double.Parse(parts[3].Trim(), CultureInfo.InvariantCulture))) * 255) : 255;
                color = System.Drawing.Color.FromArgb(alpha, channel(parts[0]), channel(parts[1]), channel(parts[2]));
                return true;
            }

            if (this.Type == PropertyValueType.String && lower.Length > 0 && lower.All(char.IsLetter))
            {
                System.Drawing.Color named = System.Drawing.Color.FromName(lower);
                if (named.IsKnownColor)
                {
                    color = System.Drawing.Color.FromArgb(named.A, named.R, named.G, named.B);
                    return true;
                }
            }

            return false;
        }

        public override string ToString()
        {
            string unit = !this.Unit.HasValue || this.Unit.Value == CSS.Unit.None ? string.Empty :
                (this.Unit.Value == CSS.Unit.Percent ? "%" : this.Unit.Value.ToString().ToLowerInvariant());
            return this.SignChar + this.Value + unit;
        }
    }
}
