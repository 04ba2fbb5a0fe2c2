/*
 * Groups up to three style definitions made for one CSS class: a default style, a character (span)
 * style and a paragraph style. Callers can read one by StyleType or enumerate the ones that are
 * set. StyleEvaluator stores one StyleSet per class name and per selector, and reads it back when
 * it resolves class styles.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Import.CssEngine
{
    internal class StyleSet
    {
        public StyleDefinition DefaultStyle { get; set; }

        public StyleDefinition SpanStyle { get; set; }

        public StyleDefinition ParagraphStyle { get; set; }

        /// <summary>
        /// Yields only the non-null styles, always in the order default, span, paragraph, so an
        /// empty set yields nothing.
        /// </summary>
        public IEnumerable<StyleDefinition> Styles
        {
            get
            {
                if (this.DefaultStyle != null)
                {
                    yield return this.DefaultStyle;
                }

                if (this.SpanStyle != null)
                {
                    yield return this.SpanStyle;
                }

                if (this.ParagraphStyle != null)
                {
                    yield return this.ParagraphStyle;
                }
            }
        }

        /// <summary>
        /// Returns null for any StyleType other than the three handled here, and also for a handled
        /// type whose style is unset.
        /// </summary>
        public StyleDefinition GetStyleForType(StyleType styleType)
        {
            if (styleType == StyleType.Default)
            {
                return this.DefaultStyle;
            }

            if (styleType == StyleType.Character)
            {
                return this.SpanStyle;
            }

            if (styleType == StyleType.Paragraph)
            {
                return this.ParagraphStyle;
            }

            return null;
        }
    }
}
