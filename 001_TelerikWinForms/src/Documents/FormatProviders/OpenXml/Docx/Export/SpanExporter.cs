/*
 * Writes one document Span as a WordprocessingML run element. A break span becomes a single break
 * child. Any other span gets a run-properties block followed by its text. Each property helper
 * first asks OpenXmlHelper.ShouldSerializeProperty and writes nothing when the answer is no.
 * ExportSpanCommonStyleProperties is public and is also called by the style-definitions exporter,
 * so style formatting and direct formatting are written by the same code. Every element is closed
 * in a finally block, which keeps the writer's nesting balanced even when a nested write throws.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// Declares no fields of its own; each Export call writes one complete run through the writer
    /// held by the base class.
    /// </summary>
    class SpanExporter : DocumentElementExporter<Span>
    {
        public SpanExporter(DocxExporter writer)
            : base(writer)
        {
        }

        /// <summary>
        /// A run element is opened for every span, including breaks, so a break ends up as the only
        /// child of its own run with no properties or text.
        /// </summary>
        public override void Export(Span span)
        {
            Writer.WriteWmlStartElement(OpenXmlConstants.Run);
            try
            {
                if (span.IsBreak)
                {
                    // The cast relies on IsBreak being true only for Break instances; a span that
                    // reports IsBreak but is not a Break would throw InvalidCastException here.
                    this.ExportBreak((Break)span);
                }
                else
                {
                    // Properties are written before the text, because the run-properties element
                    // has to come first inside a run.
                    this.ExportProperties(span);
                    this.ExportText(span);
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Inside one run-properties element it writes the character style reference first, then
        /// the direct formatting, then the revision record if there is one.
        /// </summary>
        public void ExportProperties(Span span)
        {
            Writer.WriteWmlStartElement(OpenXmlConstants.RunProperties);
            try
            {
                ExportStyle(span.StyleName);
                this.ExportSpanCommonStyleProperties(span.SpanProperties);
                // When the span's properties carry revisions, the formatting from before the
                // change is nested inside this same properties element, next to the current
                // values.
                if (span.Properties.HasRevisions)
                    this.ExportOriginalSpanProperties((SpanProperties)span.OriginalProperties, span.RevisionInfo);
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Wraps the earlier formatting in a property-change element that holds the revision info
        /// plus an inner run-properties element. The inner element is filled exactly like the
        /// current one, but it never carries a further revision level.
        /// </summary>
        public void ExportOriginalSpanProperties(SpanProperties spanProperties, RevisionInfo revisionInfo)
        {
            this.Writer.WriteWmlStartElement(OpenXmlConstants.RunPropertiesChanged);
            try
            {
                // The revision info is written right after the change element opens and ahead of
                // the nested properties, so it belongs to the change element itself.
                OpenXmlHelper.WriteRevisionInfo(revisionInfo, this.Writer);
                this.Writer.WriteWmlStartElement(OpenXmlConstants.RunProperties);
                try
                {
                    this.ExportStyle(spanProperties.StyleName);
                    this.ExportSpanCommonStyleProperties(spanProperties);
                }
                finally
                {
                    this.Writer.WriteEndElement();
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes the direct formatting in a fixed order, with font family first and text direction
        /// last. Each helper decides on its own whether to write anything, so a span with nothing
        /// to serialize produces no children here.
        /// </summary>
        public void ExportSpanCommonStyleProperties(SpanProperties spanProperties)
        {
            this.ExportFontFamily(spanProperties);
            this.ExportFontSize(spanProperties);
            this.ExportFontWeight(spanProperties);
            this.ExportFontStyle(spanProperties);
            this.ExportForeColor(spanProperties);
            this.ExportHighlightColor(spanProperties);
            this.ExportBaselineAlignment(spanProperties);
            this.ExportUnderline(spanProperties);
            this.ExportStriketrough(spanProperties);
            this.ExportTextDirection(spanProperties);
        }

        public void ExportText(Span span)
        {
            // Null or empty text writes no text element at all, so such a run holds only its
            // properties.
            if (string.IsNullOrEmpty(span.Text))
                return;

            // Text inside a delete range, as tracked by the writer's context, goes into a
            // deleted-text element instead of a plain text element.
            if (this.Writer.Context.IsInDeleteRange)
                this.Writer.WriteWmlStartElement(OpenXmlConstants.DeletedText);
            else
                this.Writer.WriteWmlStartElement(OpenXmlConstants.Text);

            try
            {
                // xml:space="preserve" keeps leading, trailing and repeated spaces. For example, "
                // a  b " is read back with all of its spaces instead of being trimmed.
                this.Writer.WriteAttribute("xml", "space", "preserve");
                this.Writer.WriteString(span.Text);
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        private void ExportBreak(Break br)
        {
            // Only line and page breaks produce output. Any other BreakType falls through the
            // switch and leaves the run empty.
            switch (br.BreakType)
            {
                case BreakType.LineBreak:
                    this.Writer.WriteWmlStartElement(OpenXmlConstants.Break);
                    this.Writer.WriteWmlAttribute(OpenXmlConstants.Type, "textWrapping");
                    this.Writer.WriteWmlAttribute(OpenXmlConstants.Clear, "none");
                    this.Writer.WriteEndElement();
                    break;
                case BreakType.PageBreak:
                    this.Writer.WriteWmlStartElement(OpenXmlConstants.Break);
                    this.Writer.WriteWmlAttribute(OpenXmlConstants.Type, "page");
                    this.Writer.WriteEndElement();
                    break;
            }
        }

        internal void ExportStyle(string styleName)
        {
            // A null or empty name writes no style reference, so the span or style just uses
            // inherited formatting.
            if (!string.IsNullOrEmpty(styleName))
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.RunStyle);
                Writer.WriteWmlAttribute(OpenXmlConstants.Value, styleName);
                Writer.WriteEndElement();
            }
        }

        private void ExportTextDirection(SpanProperties spanProperties)
        {
            bool shouldSerializeFlowDirection = OpenXmlHelper.ShouldSerializeProperty(Span.FlowDirectionProperty, spanProperties);
            // Only right-to-left is written, as a switch set to "on". Left-to-right writes nothing
            // even when the property should be serialized.
            if (spanProperties.FlowDirection == FlowDirection.RightToLeft && shouldSerializeFlowDirection)
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.RightToLeft);
                Writer.WriteWmlAttribute(OpenXmlConstants.Value, "on");
                Writer.WriteEndElement();
            }
        }

        private void ExportFontFamily(SpanProperties spanProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Span.FontFamilyProperty, spanProperties))
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.FontFamily);
                try
                {
                    // The same font name is used for the ASCII, high-ANSI and complex-script
                    // slots, so every script range maps to one family.
                    Writer.WriteWmlAttribute(OpenXmlConstants.Ascii, spanProperties.FontFamily.Source);
                    Writer.WriteWmlAttribute(OpenXmlConstants.HAnsi, spanProperties.FontFamily.Source);
                    Writer.WriteWmlAttribute(OpenXmlConstants.FontFamilyComplexScript, spanProperties.FontFamily.Source);
                    // A theme font adds two attributes, each set to the enum member's name with
                    // "HAnsi" appended.
                    if (spanProperties.ThemeFontFamily != ThemeFontFamily.Undefined)
                    {
                        Writer.WriteWmlAttribute(OpenXmlConstants.AsciiTheme, spanProperties.ThemeFontFamily + "HAnsi");
                        Writer.WriteWmlAttribute(OpenXmlConstants.HAnsiTheme, spanProperties.ThemeFontFamily + "HAnsi");
                    }
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }
        }

        private void ExportFontSize(SpanProperties spanProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Span.FontSizeProperty, spanProperties))
            {
                // The regular size and the complex-script size both get the same converted value
                // from CalculateFontSize.
                Writer.WriteWmlValue(OpenXmlConstants.FontSize, OpenXmlHelper.CalculateFontSize(spanProperties.FontSize));
                Writer.WriteWmlValue(OpenXmlConstants.FontSizeComplexScript, OpenXmlHelper.CalculateFontSize(spanProperties.FontSize));
            }
        }

        private void ExportFontWeight(SpanProperties spanProperties)
        {
            // Writes the result of the comparison as the value. A weight that should be serialized
            // but is not exactly Bold, such as SemiBold, still writes an element with a false
            // value instead of nothing.
            if (OpenXmlHelper.ShouldSerializeProperty(Span.FontWeightProperty, spanProperties))
                Writer.WriteWmlValue(OpenXmlConstants.Bold, spanProperties.FontWeight == FontWeights.Bold);
        }

        private void ExportFontStyle(SpanProperties spanProperties)
        {
            // As with bold, any serialized style other than Italic, such as Oblique, writes an
            // explicit false value.
            if (OpenXmlHelper.ShouldSerializeProperty(Span.FontStyleProperty, spanProperties))
                Writer.WriteWmlValue(OpenXmlConstants.Italic, spanProperties.FontStyle == FontStyles.Italic);
        }

        private void ExportForeColor(SpanProperties spanProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Span.ForeColorProperty, spanProperties))
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.ForeColor);
                try
                {
                    Writer.WriteWmlAttribute(OpenXmlConstants.Value, OpenXmlHelper.ConvertColorToString(spanProperties.ForeColor));
                    // The theme color is added on top of the plain color value. Shade takes
                    // precedence: when both shade and tint are set, only the shade is written.
                    if (spanProperties.ThemeForeColor != ThemeColorType.None)
                    {
                        Writer.WriteWmlAttribute(OpenXmlConstants.ThemeForeColor, spanProperties.ThemeForeColor.ToString());
                        if (!string.IsNullOrEmpty(spanProperties.ThemeForeColorShade))
                            Writer.WriteWmlAttribute(OpenXmlConstants.ThemeForeColorShade, spanProperties.ThemeForeColorShade);
                        else if (!string.IsNullOrEmpty(spanProperties.ThemeForeColorTint))
                            Writer.WriteWmlAttribute(OpenXmlConstants.ThemeForeColorTint, spanProperties.ThemeForeColorTint);
                    }
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }
        }

        private void ExportHighlightColor(SpanProperties spanProperties)
        {
            // The highlight element accepts only a fixed set of named colors, so an arbitrary
            // color is mapped to the nearest of them.
            if (OpenXmlHelper.ShouldSerializeProperty(Span.HighlightColorProperty, spanProperties))
                Writer.WriteWmlValue(OpenXmlConstants.Highlight, OpenXmlHelper.GetNearestHighlightingColor(spanProperties.HighlightColor));
        }

        private void ExportBaselineAlignment(SpanProperties spanProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Span.BaselineAlignmentProperty, spanProperties))
                Writer.WriteWmlValue(OpenXmlConstants.BaselineAlignment, OpenXmlHelper.ConvertBaselineAlignmentToString(spanProperties.BaselineAlignment));
        }

        private void ExportUnderline(SpanProperties spanProperties)
        {
            // Decoration and color are decided separately, and an ImeLine decoration is never
            // written. If only the color qualifies, the underline element carries a color but no
            // style value.
            bool shouldSerializeUnderlineDecoration = OpenXmlHelper.ShouldSerializeProperty(Span.UnderlineDecorationProperty, spanProperties) && spanProperties.UnderlineDecoration != UnderlineTypes.ImeLine;
            bool shouldSerializeUnderlineColor = OpenXmlHelper.ShouldSerializeProperty(Span.UnderlineColorProperty, spanProperties);

            if (shouldSerializeUnderlineDecoration || shouldSerializeUnderlineColor)
            {
                Writer.WriteWmlStartElement(OpenXmlConstants.Underline);
                try
                {
                    if (shouldSerializeUnderlineDecoration)
                        Writer.WriteWmlAttribute(OpenXmlConstants.Value, OpenXmlHelper.ConvertUnderlineToString(spanProperties.UnderlineDecoration));
                    if (shouldSerializeUnderlineColor)
                    {
                        Writer.WriteWmlAttribute(OpenXmlConstants.UnderlineColor, OpenXmlHelper.ConvertColorToString(spanProperties.UnderlineColor));
                        // The theme underline color follows the same rule as the foreground color:
                        // a theme name, then the shade if present, otherwise the tint.
                        if (spanProperties.ThemeUnderlineColor != ThemeColorType.None)
                        {
                            Writer.WriteWmlAttribute(OpenXmlConstants.ThemeUnderlineColor, spanProperties.ThemeUnderlineColor.ToString());
                            if (!string.IsNullOrEmpty(spanProperties.ThemeUnderlineColorShade))
                                Writer.WriteWmlAttribute(OpenXmlConstants.ThemeUnderlineColorShade, spanProperties.ThemeUnderlineColorShade);
                            else if (!string.IsNullOrEmpty(spanProperties.ThemeUnderlineColorTint))
                                Writer.WriteWmlAttribute(OpenXmlConstants.ThemeUnderlineColorTint, spanProperties.ThemeUnderlineColorTint);
                        }
                    }
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }
        }

        private void ExportStriketrough(SpanProperties spanProperties)
        {
            // The boolean is written as-is, so a serialized false clears strikethrough instead of
            // being left out.
            if (OpenXmlHelper.ShouldSerializeProperty(Span.StrikethroughProperty, spanProperties))
                Writer.WriteWmlValue(OpenXmlConstants.Strikethrough, spanProperties.Strikethrough);
        }
    }
}
