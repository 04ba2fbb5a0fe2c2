/*
 * Keeps a fixed table of default CSS values for a few HTML elements and answers whether a given
 * property value equals its element's default. The static constructor fills the table once, before
 * first use, and IsDefaultValue only reads it. Lookups go first by element name, then by CSS
 * property name. The stored object's own Equals decides the match, so the runtime type of each
 * entry matters as much as its value. Elements or properties that are not in the table never count
 * as default.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// Covers body, p, span, table, td, ul, ol, li and h1 through h6 only, so any other element
    /// name such as "div" gets false for every property.
    /// </summary>
    internal static class HtmlDefaultValues
    {
        /// <summary>
        /// Declared as a double, so every zero entry boxes as System.Double. A boxed double's
        /// Equals returns false for a boxed int, so 0.0 matches but an int 0 does not.
        /// </summary>
        private static readonly double ZERO_VALUE = 0;
        /// <summary>
        /// Maps element name, then CSS property name, to a default value. Both levels use the
        /// default string comparer, which is case-sensitive, so "P" or "Margin" never match the
        /// lowercase keys. The outer map is built only in the static constructor.
        /// </summary>
        private static Dictionary<string, Dictionary<string, object>> htmlDefaultValues;

        /// <summary>
        /// Returns true only when the element name and property key are both non-empty, the value
        /// is not null, both keys exist, and the stored default equals the value. Every other case
        /// returns false, so it never throws for a missing key.
        /// </summary>
        public static bool IsDefaultValue(string elementName, string propertyKey, object propertyValue)
        {
            // The checks run left to right and stop at the first failure, so the indexers are
            // reached only after ContainsKey has passed. Equals is called on the stored default
            // with the caller's value. For example, ("h1", "font-size", 32D) is true, but ("h1",
            // "font-size", 32) is false because a boxed int does not equal the stored double.
            // Likewise ("td", "padding", 1) is true, while 1D is false, because td padding is
            // stored as int.
            if (!string.IsNullOrEmpty(elementName) && !string.IsNullOrEmpty(propertyKey) && propertyValue != null
                && htmlDefaultValues.ContainsKey(elementName) && htmlDefaultValues[elementName].ContainsKey(propertyKey)
                && htmlDefaultValues[elementName][propertyKey].Equals(propertyValue))
            {
                // All conditions held: the value matches the element's default.
                return true;
            }

            // Reached on an empty name or key, a null value, an unknown element or property, or a
            // value that differs in value or type.
            return false;
        }

        /// <summary>
        /// The runtime runs this once, before the first access to IsDefaultValue, so the table is
        /// always filled when it is read.
        /// </summary>
        static HtmlDefaultValues()
        {
            // Each element lists its own keys, and shorthand and longhand are separate entries
            // that are never expanded. "margin" and "margin-top" are looked up on their own. p has
            // no margin-top or margin-bottom, and ul and ol have no margin-left or padding-left,
            // so those never count as default for them. Heading font sizes run 32, 24, 19, 16, 13
            // and 11, each with bold weight and a line-height of 1.18. td is the only element with
            // non-zero padding and a vertical-align entry.
            htmlDefaultValues = new Dictionary<string, Dictionary<string, object>>(){
                {"body", // default values for the body element
                    new Dictionary<string,object>(){
                        {"margin", ZERO_VALUE},
                        {"padding", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"text-align", RadTextAlignment.Left}
                    } },
                {"p", // default values for the 'p' element
                    new Dictionary<string,object>(){
                        {"margin-left", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"text-indent", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"text-align", RadTextAlignment.Left}
                    } },
                {"span", // default values for the 'span' element
                    new Dictionary<string, object>(){
                        {"font-style", FontStyles.Normal},
                        {"font-size", 16D},
                        {"margin", ZERO_VALUE},
                        {"margin-top", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-bottom", ZERO_VALUE},
                        {"margin-left", ZERO_VALUE},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"color", Colors.Black},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"text-align", RadTextAlignment.Left}
                    } },
                {"table", // default values for the 'table' element
                    new Dictionary<string, object>(){
                        {"table-layout", "auto"},
                        {"border-collapse", "separate"},
                        {"border-style", "none"},
                        {"margin", ZERO_VALUE},
                        {"margin-top", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-bottom", ZERO_VALUE},
                        {"margin-left", ZERO_VALUE},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"text-align", RadTextAlignment.Left}
                    } },
                {"td", // default values for the 'td' element
                    new Dictionary<string, object>(){
                        {"margin", ZERO_VALUE},
                        {"margin-top", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-bottom", ZERO_VALUE},
                        {"margin-left", ZERO_VALUE},
                        {"padding", 1},
                        {"padding-top", 1},
                        {"padding-right", 1},
                        {"padding-bottom", 1},
                        {"padding-left", 1},
                        {"direction", "ltr"},
                        {"vertical-align", RadVerticalAlignment.Center},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"text-align", RadTextAlignment.Left}
                    } },
                {"ul", // default values for the 'ul' element
                    new Dictionary<string, object>(){
                        {"margin-right", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"text-align", RadTextAlignment.Left}
                    } },
                {"ol", // default values for the 'ol' element
                    new Dictionary<string, object>(){
                        {"margin-top", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-bottom", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"text-align", RadTextAlignment.Left}
                    } },
                {"li", // default values for the 'li' element
                    new Dictionary<string, object>(){
                        {"margin", ZERO_VALUE},
                        {"margin-top", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-bottom", ZERO_VALUE},
                        {"margin-left", ZERO_VALUE},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"text-align", RadTextAlignment.Left}
                    } },
                {"h1", // default values for the 'h1' element
                    new Dictionary<string, object>(){
                        {"margin-left", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-top", ZERO_VALUE},
                        {"margin-bottom", 21D},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"text-indent", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"line-height", 1.18},
                        {"text-align", RadTextAlignment.Left},
                        {"font-size", 32D},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"font-weight", FontWeights.Bold},
                        {"color", Colors.Black}
                    } },
                {"h2", // default values for the 'h2' element
                    new Dictionary<string, object>(){
                        {"margin-left", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-top", 19D},
                        {"margin-bottom", 19D},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"text-indent", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"line-height", 1.18},
                        {"text-align", RadTextAlignment.Left},
                        {"font-size", 24D},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"font-weight", FontWeights.Bold},
                        {"color", Colors.Black}
                    } },
                {"h3", // default values for the 'h3' element
                    new Dictionary<string, object>(){
                        {"margin-left", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-top", 18D},
                        {"margin-bottom", 18D},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"text-indent", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"line-height", 1.18},
                        {"text-align", RadTextAlignment.Left},
                        {"font-size", 19D},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"font-weight", FontWeights.Bold},
                        {"color", Colors.Black}
                    } },
                {"h4", // default values for the 'h4' element
                    new Dictionary<string, object>(){
                        {"margin-left", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-top", 21D},
                        {"margin-bottom", 21D},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"text-indent", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"line-height", 1.18},
                        {"text-align", RadTextAlignment.Left},
                        {"font-size", 16D},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"font-weight", FontWeights.Bold},
                        {"color", Colors.Black}
                    } },
                {"h5", // default values for the 'h5' element
                    new Dictionary<string, object>(){
                        {"margin-left", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-top", 22D},
                        {"margin-bottom", 22D},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"text-indent", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"line-height", 1.18},
                        {"text-align", RadTextAlignment.Left},
                        {"font-size", 13D},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"font-weight", FontWeights.Bold},
                        {"color", Colors.Black}
                    } },
                {"h6", // default values for the 'h6' element
                    new Dictionary<string, object>(){
                        {"margin-left", ZERO_VALUE},
                        {"margin-right", ZERO_VALUE},
                        {"margin-top", 24D},
                        {"margin-bottom", 24D},
                        {"padding", ZERO_VALUE},
                        {"padding-top", ZERO_VALUE},
                        {"padding-right", ZERO_VALUE},
                        {"padding-bottom", ZERO_VALUE},
                        {"padding-left", ZERO_VALUE},
                        {"text-indent", ZERO_VALUE},
                        {"direction", "ltr"},
                        {"line-height", 1.18},
                        {"text-align", RadTextAlignment.Left},
                        {"font-size", 11D},
                        {"font-family", new FontFamily("Times New Roman")},
                        {"font-weight", FontWeights.Bold},
                        {"color", Colors.Black}
                    } },};
        }
    }
}
