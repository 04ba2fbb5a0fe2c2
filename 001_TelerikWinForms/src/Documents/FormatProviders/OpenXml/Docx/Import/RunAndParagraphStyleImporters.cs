/*
 * Reads run properties (w:rPr) and paragraph properties (w:pPr) of DOCX markup into Style objects,
 * and builds the spans of a run. Both style importers work the same way: they require the reader
 * to be at the start element, return at once if it is empty, and otherwise read children up to the
 * matching end tag, turning each known child into a style property and passing over the rest.
 * Paragraph properties hand their w:rPr to SpanStyleImporter. Each tracked-change element reads
 * the earlier properties with a fresh importer of the same kind into style.OriginalStyle.
 * SpanImporter never clears the run style it has read, so every later span it makes carries that
 * formatting.
 */
using System;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinControls.RichTextEditor.UI;
using Style = Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing.Style;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    /// <summary>
    /// Reads w:rPr (run properties, in a run, a paragraph mark or a style definition) into a
    /// style: character style, fonts (or theme fonts), size, bold, italic, colours, highlight,
    /// sub/superscript, underline, strikethrough, direction, the paragraph mark's inserted/deleted
    /// revision and the earlier properties of a tracked formatting change.
    /// </summary>
    internal class SpanStyleImporter : StyleImporterBase
    {
        public SpanStyleImporter(DocxImporter reader)
            : base(reader)
        {
        }

        public override void ReadStyle(Style style)
        {
            // Precondition: the reader must be at <w:rPr>, and each branch below relies on that.
            this.Reader.EnsureStartElementWithName("w:rPr");
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                // Returning at the end tag leaves the reader on </w:rPr> for the caller's loop to
                // move past.
                if (this.Reader.IsEndElementWithName("w:rPr"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:rStyle"))
                {
                    // SpanImporter later copies this id to the span's StyleName when it is not
                    // empty.
                    style.StyleID = this.Reader.GetStringValue();
                }
                else if (this.Reader.IsElementWithName("w:rFonts"))
                {
                    this.ReadFonts(style);
                }
                else if (this.Reader.IsElementWithName("w:b"))
                {
                    // The true default makes a bare <w:b/> switch bold on, while a false value
                    // such as w:val="0" sets the weight back to normal. The italic, strike, rtl,
                    // keepLines, kinsoku and bidi toggles follow the same rule.
                    style.AddProperty(StylePropertyKeys.FontWeight, this.Reader.GetBoolValue(true) ? FontWeights.Bold : FontWeights.Normal);
                }
                else if (this.Reader.IsElementWithName("w:i"))
                {
                    style.AddProperty(StylePropertyKeys.FontStyle, this.Reader.GetBoolValue(true) ? FontStyles.Italic : FontStyles.Normal);
                }
                else if (this.Reader.IsElementWithName("w:sz"))
                {
                    style.AddProperty(StylePropertyKeys.FontSize, (double)this.Reader.GetSzValue());
                }
                else if (this.Reader.IsElementWithName("w:color"))
                {
                    this.ReadColor(style);
                }
                else if (this.Reader.IsElementWithName("w:highlight"))
                {
                    string value = this.Reader.GetStringValue();
                    // An empty value or "none" adds no highlight property at all, so one inherited
                    // from elsewhere is not overridden.
                    if (!string.IsNullOrEmpty(value) && value != "none")
                    {
                        style.AddProperty(StylePropertyKeys.HighlightColor, OpenXmlHelper.GetColorFromHighlightingString(value));
                    }
                }
                else if (this.Reader.IsElementWithName("w:vertAlign"))
                {
                    style.AddProperty(StylePropertyKeys.BaselineAlignment, OpenXmlHelper.ConvertStringToBaselineAlignment(this.Reader.GetStringValue()));
                }
                else if (this.Reader.IsElementWithName("w:u"))
                {
                    this.ReadUnderline(style);
                }
                else if (this.Reader.IsElementWithName("w:strike"))
                {
                    style.AddProperty(StylePropertyKeys.Strikethrough, this.Reader.GetBoolValue(true));
                }
                else if (this.Reader.IsElementWithName("w:rtl"))
                {
                    style.AddProperty(StylePropertyKeys.SpanFlowDirection, this.Reader.GetBoolValue(true) ? FlowDirection.RightToLeft : FlowDirection.LeftToRight);
                }
                else if (this.Reader.IsElementWithName("w:ins"))
                {
                    // w:ins and w:del set ElementRevisionInfo, and a later one of the two replaces
                    // an earlier one.
                    style.ElementRevisionInfo = new DocumentElementRevisionInfo(OpenXmlHelper.ReadRevisionInfo(this.Reader)) { IsInserted = true };
                }
                else if (this.Reader.IsElementWithName("w:del"))
                {
                    style.ElementRevisionInfo = new DocumentElementRevisionInfo(OpenXmlHelper.ReadRevisionInfo(this.Reader)) { IsDeleted = true };
                }
                else if (this.Reader.IsStartElementWithName("w:rPrChange"))
                {
                    this.ReadOriginalProperties(style);
                }
            }
        }

        private void ReadFonts(Style style)
        {
            // w:asciiTheme is preferred over w:hAnsiTheme. A name beginning with "major" in any
            // case gives the major theme font, and every other non-empty name gives minor.
            string themeFont = this.Reader.GetStringAttribute("w:asciiTheme") ?? this.Reader.GetStringAttribute("w:hAnsiTheme");
            if (!string.IsNullOrEmpty(themeFont))
            {
                style.AddProperty(StylePropertyKeys.ThemeSpanFontFamily, themeFont.StartsWith("major", StringComparison.OrdinalIgnoreCase) ? ThemeFontsEnum.major : ThemeFontsEnum.minor);
            }

            // The first font found among ascii, hAnsi, cs and eastAsia wins. It is stored
            // alongside any theme font rather than instead of it.
            FontFamily font = this.Reader.GetFontFamilyAttribute("w:ascii")
                ?? this.Reader.GetFontFamilyAttribute("w:hAnsi")
                ?? this.Reader.GetFontFamilyAttribute("w:cs")
                ?? this.Reader.GetFontFamilyAttribute("w:eastAsia");
            // A font family whose Source is empty is not stored.
            if (font != null && !string.IsNullOrEmpty(font.Source))
            {
                style.AddProperty(StylePropertyKeys.FontFamily, font);
            }
        }

        private void ReadColor(Style style)
        {
            // The explicit colour is stored whenever conversion gives a value, with black as the
            // fallback passed in, and independently of the theme colour handled below.
            Color? color = OpenXmlHelper.ConvertStringToColor(this.Reader.GetStringValue(), Colors.Black);
            if (color.HasValue)
            {
                style.AddProperty(StylePropertyKeys.ForeColor, color.Value);
            }

            string themeColor = this.Reader.GetStringAttribute("w:themeColor");
            ThemeColorsEnum themeColorValue;
            // Parsing ignores case. An unknown theme name leaves only the explicit colour, and
            // shade and tint are read only when the theme colour parses.
            if (!string.IsNullOrEmpty(themeColor) && Enum.TryParse(themeColor, true, out themeColorValue))
            {
                style.AddProperty(StylePropertyKeys.ThemeSpanForeColor, themeColorValue);
                string shade = this.Reader.GetStringAttribute("w:themeShade");
                string tint = this.Reader.GetStringAttribute("w:themeTint");
                if (!string.IsNullOrEmpty(shade))
                {
                    // Shade and tint are kept as the raw attribute strings.
                    style.AddProperty(StylePropertyKeys.ThemeSpanForeColorShade, shade);
                }

                if (!string.IsNullOrEmpty(tint))
                {
                    style.AddProperty(StylePropertyKeys.ThemeSpanForeColorTint, tint);
                }
            }
        }

        private void ReadUnderline(Style style)
        {
            string value = this.Reader.GetStringValue();
            // A w:u without a value is treated as "single".
            style.AddProperty(StylePropertyKeys.Underline, OpenXmlHelper.ConvertStringToUnderline(string.IsNullOrEmpty(value) ? "single" : value));
            // With null as the fallback, an underline colour is stored only when conversion
            // returns a value.
            Color? color = OpenXmlHelper.ConvertStringToColor(this.Reader.GetStringAttribute("w:color"), null);
            if (color.HasValue)
            {
                style.AddProperty(StylePropertyKeys.SpanUnderlineColor, color.Value);
            }
        }

        private void ReadOriginalProperties(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:rPrChange");
            // The revision info goes on the current style. OriginalStyle is created only once, so
            // a second w:rPrChange adds to the same earlier style.
            style.RevisionInfo = OpenXmlHelper.ReadRevisionInfo(this.Reader);
            if (style.OriginalStyle == null)
            {
                style.OriginalStyle = new Style();
                style.OriginalStyle.StyleType = StyleType.Character;
            }

            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:rPrChange"))
                {
                    return;
                }

                if (this.Reader.IsStartElementWithName("w:rPr"))
                {
                    // A nested importer fills OriginalStyle, so the earlier properties never mix
                    // with the current ones on the same style.
                    new SpanStyleImporter(this.Reader).ReadStyle(style.OriginalStyle);
                }
            }
        }
    }

    /// <summary>
    /// Reads w:pPr into a style: paragraph style, alignment, spacing, line spacing, indents,
    /// shading, list membership, outline level, tab stops, direction, the paragraph mark's run
    /// properties, the earlier properties of a tracked change and (in the body) the section
    /// properties that end at this paragraph.
    /// </summary>
    internal class ParagraphStyleImporter : StyleImporterBase
    {
        /// <summary>
        /// Only the two-argument constructor can set this to true. The one-argument constructor and
        /// the w:pPrChange path both pass false, so a w:sectPr inside them builds no section.
        /// </summary>
        private readonly bool shouldImportSectionProperties;

        public ParagraphStyleImporter(DocxImporter reader)
            : this(reader, false)
        {
        }

        public ParagraphStyleImporter(DocxImporter reader, bool shouldImportSectionProperties)
            : base(reader)
        {
            this.shouldImportSectionProperties = shouldImportSectionProperties;
        }

        public override void ReadStyle(Style style)
        {
            // Precondition: the reader must be at <w:pPr>.
            this.Reader.EnsureStartElementWithName("w:pPr");
            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:pPr"))
                {
                    return;
                }

                if (this.Reader.IsElementWithName("w:pStyle"))
                {
                    style.StyleID = this.Reader.GetStringValue();
                }
                else if (this.Reader.IsElementWithName("w:jc"))
                {
                    style.AddProperty(StylePropertyKeys.TextAlignment, OpenXmlHelper.ConvertStringToAlignment(this.Reader.GetStringValue()));
                }
                else if (this.Reader.IsElementWithName("w:spacing"))
                {
                    this.ReadSpacing(style);
                }
                else if (this.Reader.IsElementWithName("w:ind"))
                {
                    this.ReadIndentation(style);
                }
                else if (this.Reader.IsElementWithName("w:shd"))
                {
                    OpenXmlHelper.ImportShd(this.Reader, style, StylePropertyKeys.ParagraphBackground, StylePropertyKeys.ThemeParagraphBackground, StylePropertyKeys.ThemeParagraphBackgroundFillShade, StylePropertyKeys.ThemeParagraphBackgroundFillTint);
                }
                else if (this.Reader.IsElementWithName("w:ilvl"))
                {
                    style.AddProperty(StylePropertyKeys.ListLevel, this.Reader.GetIntAttribute("w:val", 0));
                }
                else if (this.Reader.IsElementWithName("w:numId"))
                {
                    // w:ilvl and w:numId each default to 0 when w:val is missing. ListId is the
                    // key into the numbering instances read from numbering.xml.
                    style.AddProperty(StylePropertyKeys.ListId, this.Reader.GetIntAttribute("w:val", 0));
                }
                else if (this.Reader.IsElementWithName("w:outlineLvl"))
                {
                    // Word counts levels from 0 with 9 as body text; the model counts from 1 with 0 as body text.
                    int level = this.Reader.GetIntAttribute("w:val", 9);
                    // For example, val 0 becomes 1, val 8 becomes 9, and val 9, a missing value or
                    // anything larger becomes 0.
                    style.AddProperty(StylePropertyKeys.OutlineLevel, level >= 9 ? 0 : level + 1);
                }
                else if (this.Reader.IsElementWithName("w:keepLines"))
                {
                    style.AddProperty(StylePropertyKeys.KeepLines, this.Reader.GetBoolValue(true));
                }
                else if (this.Reader.IsElementWithName("w:kinsoku"))
                {
                    style.AddProperty(StylePropertyKeys.IsLineBreakingRuleEnabled, this.Reader.GetBoolValue(true));
                }
                else if (this.Reader.IsElementWithName("w:bidi"))
                {
                    style.AddProperty(StylePropertyKeys.ParagraphFlowDirection, this.Reader.GetBoolValue(true) ? FlowDirection.RightToLeft : FlowDirection.LeftToRight);
                }
                else if (this.Reader.IsStartElementWithName("w:tabs"))
                {
                    this.ReadTabStops(style);
                }
                else if (this.Reader.IsStartElementWithName("w:rPr"))
                {
                    // The paragraph mark's run properties are added to this same paragraph style,
                    // not to a separate character style.
                    new SpanStyleImporter(this.Reader).ReadStyle(style);
                }
                else if (this.Reader.IsStartElementWithName("w:sectPr"))
                {
                    if (this.shouldImportSectionProperties)
                    {
                        // BuildSection is called with the reader at <w:sectPr>. When the flag is
                        // false, the element is passed over by the tests in this loop.
                        this.Reader.MainDocumentImporter.BuildSection();
                    }
                }
                else if (this.Reader.IsStartElementWithName("w:pPrChange"))
                {
                    this.ReadOriginalProperties(style);
                }
            }
        }

        private void ReadSpacing(Style style)
        {
            // Each spacing attribute is stored only if present, so an absent one leaves any
            // inherited value alone.
            if (this.Reader.HasAttribute("w:before"))
            {
                style.AddProperty(StylePropertyKeys.SpacingBefore, this.Reader.GetTwipToDipAttribute("w:before", 0));
            }

            if (this.Reader.HasAttribute("w:after"))
            {
                style.AddProperty(StylePropertyKeys.SpacingAfter, this.Reader.GetTwipToDipAttribute("w:after", 0));
            }

            if (this.Reader.HasAttribute("w:beforeAutospacing"))
            {
                style.AddProperty(StylePropertyKeys.AutomaticSpacingBefore, OpenXmlHelper.ConvertStringToBool(this.Reader.GetStringAttribute("w:beforeAutospacing")));
            }

            if (this.Reader.HasAttribute("w:afterAutospacing"))
            {
                style.AddProperty(StylePropertyKeys.AutomaticSpacingAfter, OpenXmlHelper.ConvertStringToBool(this.Reader.GetStringAttribute("w:afterAutospacing")));
            }

            if (this.Reader.HasAttribute("w:line"))
            {
                string rule = this.Reader.GetStringAttribute("w:lineRule");
                // A missing w:lineRule means Auto. For example, line="360" with no rule is passed
                // as Auto, which in Word's 240ths of a line means 1.5 lines. A w:line that cannot
                // be read falls back to 240, one line.
                LineSpacingType type = string.IsNullOrEmpty(rule) ? LineSpacingType.Auto : OpenXmlHelper.ConvertStringToLineSpacing(rule);
                style.AddProperty(StylePropertyKeys.LineSpacingType, type);
                style.AddProperty(StylePropertyKeys.LineSpacing, OpenXmlHelper.CalculateLineSpacingFromWord(this.Reader.GetDoubleAttribute("w:line", 240), type));
            }
        }

        private void ReadIndentation(Style style)
        {
            // w:left is used first and w:start only when w:left is absent; the right indent works
            // the same with w:right and w:end.
            string left = this.Reader.HasAttribute("w:left") ? "w:left" : (this.Reader.HasAttribute("w:start") ? "w:start" : null);
            string right = this.Reader.HasAttribute("w:right") ? "w:right" : (this.Reader.HasAttribute("w:end") ? "w:end" : null);
            if (left != null)
            {
                style.AddProperty(StylePropertyKeys.LeftIndent, this.Reader.GetTwipToDipAttribute(left, 0));
            }

            if (right != null)
            {
                style.AddProperty(StylePropertyKeys.RightIndent, this.Reader.GetTwipToDipAttribute(right, 0));
            }

            // w:hanging wins when both are present and is stored negated. ReadLevel relies on that
            // sign to get a positive hanging indent.
            if (this.Reader.HasAttribute("w:hanging"))
            {
                style.AddProperty(StylePropertyKeys.FirstLineIndent, -this.Reader.GetTwipToDipAttribute("w:hanging", 0));
            }
            else if (this.Reader.HasAttribute("w:firstLine"))
            {
                style.AddProperty(StylePropertyKeys.FirstLineIndent, this.Reader.GetTwipToDipAttribute("w:firstLine", 0));
            }
        }

        private void ReadTabStops(Style style)
        {
            // The collection is stored even when empty, so <w:tabs/> still adds an empty tab-stop
            // list.
            TabStopCollection tabStops = new TabStopCollection();
            if (!this.Reader.IsEmptyElement())
            {
                while (this.Reader.Read())
                {
                    if (this.Reader.IsEndElementWithName("w:tabs"))
                    {
                        break;
                    }

                    // Only w:tab children make tab stops; anything else inside w:tabs is skipped.
                    if (!this.Reader.IsElementWithName("w:tab"))
                    {
                        continue;
                    }

                    TabStopType type = OpenXmlHelper.ConvertStringToTabStopType(this.Reader.GetStringAttribute("w:val"));
                    string leader = this.Reader.GetStringAttribute("w:leader");
                    // A missing leader means none. A missing w:pos puts the stop at 0.
                    TabStopLeader tabLeader = string.IsNullOrEmpty(leader) ? TabStopLeader.None : OpenXmlHelper.ConvertStringToTabStopLeader(leader);
                    tabStops.Add(new TabStop(type, this.Reader.GetTwipToDipAttribute("w:pos", 0), tabLeader));
                }
            }

            style.AddProperty(StylePropertyKeys.ParagraphTabStops, tabStops);
        }

        private void ReadOriginalProperties(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:pPrChange");
            // This works the same as the run version, but the nested importer is built with false,
            // so section properties are never imported from the earlier paragraph properties.
            style.RevisionInfo = OpenXmlHelper.ReadRevisionInfo(this.Reader);
            if (style.OriginalStyle == null)
            {
                style.OriginalStyle = new Style();
                style.OriginalStyle.StyleType = StyleType.Paragraph;
            }

            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:pPrChange"))
                {
                    return;
                }

                if (this.Reader.IsStartElementWithName("w:pPr"))
                {
                    new ParagraphStyleImporter(this.Reader, false).ReadStyle(style.OriginalStyle);
                }
            }
        }
    }

    /// <summary>
    /// Makes the spans of one w:r. At the run's w:rPr the run properties are read; every span
    /// made afterwards for the run's text carries them (the character style and the local
    /// values, and a tracked formatting change as the span's revision).
    /// </summary>
    internal class SpanImporter
    {
        private readonly DocxImporter reader;
        /// <summary>
        /// Stays null until a w:rPr is read, then persists across later Import calls on this
        /// instance.
        /// </summary>
        private Style runStyle;

        public SpanImporter(DocxImporter reader)
        {
            this.reader = reader;
        }

        /// <summary>A new span for the run; the paragraph's style is the one the run belongs to.</summary>
        public Span Import(Style paragraphStyle)
        {
            // When the reader is at the run's w:rPr, a fresh run style replaces the stored one. At
            // any other position, the stored style is reused.
            if (this.reader.IsStartElementWithName("w:rPr"))
            {
                this.runStyle = new Style();
                this.runStyle.StyleType = StyleType.Character;
                new SpanStyleImporter(this.reader).ReadStyle(this.runStyle);
            }

            // A default span is always made. Without run properties it is returned as is.
            Span span = this.reader.CreateDefaultSpan();
            if (this.runStyle == null)
            {
                return span;
            }

            if (!string.IsNullOrEmpty(this.runStyle.StyleID))
            {
                // An empty or missing w:rStyle leaves the span's style name untouched.
                span.StyleName = this.runStyle.StyleID;
            }

            this.runStyle.ApplySpanProperties(span.SpanProperties);
            // This branch needs both values, which only ReadOriginalProperties sets, that is, when
            // the run had a w:rPrChange.
            if (this.runStyle.RevisionInfo != null && this.runStyle.OriginalStyle != null)
            {
                span.RevisionInfo = this.runStyle.RevisionInfo;
                // The original properties start empty, so they hold only the earlier style name
                // and the values the w:rPrChange listed.
                SpanProperties original = new SpanProperties();
                original.StyleName = this.runStyle.OriginalStyle.StyleID;
                this.runStyle.OriginalStyle.ApplySpanProperties(original);
                span.OriginalProperties = original;
            }

            return span;
        }
    }
}
