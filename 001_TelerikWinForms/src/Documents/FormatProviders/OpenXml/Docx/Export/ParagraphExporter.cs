/*
 * Writes one paragraph of the document model as a WordprocessingML `p` element through the shared
 * DocxExporter writer: paragraph properties first, then an optional watermark run, then each
 * inline handled according to its runtime type. Span text is handed to a SpanExporter built on the
 * same writer, while fields, hyperlinks, bookmarks, comments, permissions, revisions, notes and
 * images are written here. Shared state lives in Writer.Context. Its NestedFields stack decides
 * whether a span is ordinary run text or field instruction text, and its revision-range flag makes
 * each paragraph reopen and close an open ins/del wrapper. Each image is written in three steps:
 * reserve an ID, add the bytes as a package part, then register a relationship whose ID the
 * drawing markup points to. Start and end inlines must arrive in document order, because element
 * nesting and the field stack both depend on it.
 */
using System;
using System.Globalization;
using System.IO;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Utils;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.FloatingBlocks;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Revisions;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// Paragraph exporter whose fields and settable properties last for the life of the instance. A
    /// caller that exports several paragraphs with one instance must set
    /// ShouldExportSectionProperties and WatermarkSettings for each paragraph, because nothing here
    /// resets them.
    /// </summary>
    class ParagraphExporter : DocumentElementExporter<Paragraph>
    {
        /// <summary>
        /// Built on the same writer, so every run it writes lands inside whichever element this
        /// exporter currently has open.
        /// </summary>
        readonly SpanExporter spanExporter;
        /// <summary>
        /// Span whose text has already gone out as part of a note reference run. ExportInline drops
        /// it once when it comes up in the inline sequence and then clears the field;
        /// ExportNoteRangeEnd also clears it.
        /// </summary>
        Span noteReferenceSpanToSkip;

        /// <summary>
        /// When true, ExportParagraphProperties looks up the section that holds this paragraph and
        /// writes that section's properties inside pPr. In Open XML this is where a section's
        /// sectPr sits: in the pPr of the section's closing paragraph.
        /// </summary>
        public bool ShouldExportSectionProperties { get; set; }

        /// <summary>
        /// Watermark written as a VML picture run straight after pPr. A null value or type None
        /// writes nothing.
        /// </summary>
        public DocumentWatermarkSettings WatermarkSettings { get; set; }

        public ParagraphExporter(DocxExporter writer)
            : base(writer)
        {
            spanExporter = new SpanExporter(Writer);
        }

        /// <summary>
        /// pPr is written first so that it is the first child of p, ahead of any runs. The outer
        /// try/finally closes p even if a child export throws, so the writer's element nesting is
        /// not left open by this paragraph.
        /// </summary>
        public override void Export(Paragraph paragraph)
        {
            Writer.WriteWmlStartElement("p");
            try
            {
                this.ExportParagraphProperties(paragraph);
                this.ExportWatermarkSettings();
                // A revision range still open from an earlier paragraph had its ins/del closed at
                // that paragraph's end, so it is reopened here and the paragraph's runs sit inside
                // it.
                if (Writer.Context.IsInRevisionRange)
                {
                    this.ExportRevisionRangeStart(Writer.Context.CurrentRevisionRange);
                }
                foreach (Inline inline in paragraph.Inlines)
                {
                    ExportInline(paragraph, inline);
                }
                // After the inlines: if a range end in this paragraph already closed the wrapper
                // and left the range, the flag is false and nothing extra is closed. If a range
                // started here or is still open, its wrapper is closed now, so an ins/del element
                // never crosses the p boundary. For example, a delete range running over three
                // paragraphs yields three separate del elements.
                if (Writer.Context.IsInRevisionRange)
                {
                    Writer.WriteEndElement();
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes a run holding a pict element. Image and text watermarks each get their own shape.
        /// Any other type that is not None produces an empty pict.
        /// </summary>
        private void ExportWatermarkSettings()
        {
            if (this.WatermarkSettings == null || WatermarkSettings.Type == WatermarkType.None)
            {
                return;
            }

            Writer.WriteWmlStartElement("r");
            Writer.WriteWmlStartElement("pict");
            if (this.WatermarkSettings.Type == WatermarkType.ImageWatermark)
            {
                this.ExportImageWatermarkShape();
            }
            else if (this.WatermarkSettings.Type == WatermarkType.TextWatermark)
            {
                this.ExportTextWatermarkShape();
            }
            Writer.WriteEndElement();
            Writer.WriteEndElement();
        }

        private void ExportTextWatermarkShape()
        {
            WatermarkTextSettings watermarkText = this.WatermarkSettings.TextSettings;

            // The shape id gets a numeric suffix from the writer's RandomGenerator. Nothing here
            // checks that suffix against ids already written.
            Writer.WriteStartElement("v", "shape", "urn:schemas-microsoft-com:vml");
            Writer.WriteAttributeString("id", "PowerPlusWaterMarkObject" + Writer.RandomGenerator.Next());
            Writer.WriteAttributeString("type", "#_x0000_t136");

            // The shape is sized by measuring the text in its font and size. The measured width
            // and height are converted from DIPs to points for the VML style. Invariant culture
            // keeps the decimal separator a period whatever the thread culture, so 12.5 is written
            // as "12.5", never "12,5".
            SizeF size = RadTextMeasurer.Measure(watermarkText.Text, watermarkText.FontSize, watermarkText.FontFamily).Size;
            string sizeWidth = Unit.DipToPoint(size.Width).ToString(CultureInfo.InvariantCulture);
            string sizeHeight = Unit.DipToPoint(size.Height).ToString(CultureInfo.InvariantCulture);
            string angle = watermarkText.RotateAngle.ToString(CultureInfo.InvariantCulture);

            // The style centres the shape both ways relative to the page margins. A negative
            // z-index places it behind the body text, and the angle is written as given in
            // degrees.
            Writer.WriteAttributeString("style", "position:absolute;margin-left:0;margin-top:0;width:" + sizeWidth + "pt;height:" + sizeHeight + "pt;rotation:" + angle + ";z-index:-251658752;mso-position-horizontal:center;mso-position-horizontal-relative:margin;mso-position-vertical:center;mso-position-vertical-relative:margin");
            // The colour goes out as a '#'-prefixed hex string; stroked "f" turns off the outline
            // so only the fill shows.
            Writer.WriteAttributeString("fillcolor", "#" + OpenXmlHelper.ConvertColorToString(watermarkText.ForegroundColor));
            Writer.WriteAttributeString("stroked", "f");

            Writer.WriteStartElement("v", "fill", "urn:schemas-microsoft-com:vml");
            // Opacity is written as stored, in invariant culture, with no range check here.
            Writer.WriteAttributeString("opacity", watermarkText.Opacity.ToString(CultureInfo.InvariantCulture));
            Writer.WriteEndElement();

            Writer.WriteStartElement("v", "textpath", "urn:schemas-microsoft-com:vml");

            // The font family name is quoted inside the style. The font size goes through the same
            // DIP-to-point conversion as the shape size, so text and shape scale together.
            string style = "font-family:\"" + watermarkText.FontFamily.Source + "\";font-size:" + Unit.DipToPoint(watermarkText.FontSize).ToString(CultureInfo.InvariantCulture) + "pt";
            Writer.WriteAttributeString("style", style);
            // The watermark text is the textpath string attribute; the XML writer escapes any
            // markup characters in it.
            Writer.WriteAttributeString("string", watermarkText.Text);
            Writer.WriteEndElement();

            Writer.WriteEndElement();
        }

        /// <summary>
        /// The shape size comes from the image settings' Width and Height, not from the image
        /// bytes. imagedata gets an r:id only when the image bytes were added to the package.
        /// Otherwise imagedata stays empty, but its finally still closes it, so the shape and pict
        /// remain well formed.
        /// </summary>
        private void ExportImageWatermarkShape()
        {
            WatermarkImageSettings watermarkImage = this.WatermarkSettings.ImageSettings;

            Writer.WriteStartElement("v", "shape", "urn:schemas-microsoft-com:vml");
            Writer.WriteAttributeString("id", "WordPictureWatermark" + Writer.RandomGenerator.Next());
            Writer.WriteAttributeString("type", "#_x0000_t75");

            string width = Unit.DipToPoint(watermarkImage.Width).ToString(CultureInfo.InvariantCulture);
            string height = Unit.DipToPoint(watermarkImage.Height).ToString(CultureInfo.InvariantCulture);
            string angle = watermarkImage.RotateAngle.ToString(CultureInfo.InvariantCulture);

            Writer.WriteAttributeString("style", "position:absolute;margin-left:0;margin-top:0;width:" + width + "pt;height:" + height + "pt;rotation:" + angle + ";z-index:-251656192;mso-position-horizontal:center;mso-position-horizontal-relative:margin;mso-position-vertical:center;mso-position-vertical-relative:margin");

            Writer.WriteStartElement("v", "imagedata", "urn:schemas-microsoft-com:vml");
            try
            {
                // The image ID is taken before it is known whether the image can be written, so a
                // failed image still uses up an ID.
                string imageId = Writer.GetNextImageID();
                bool success = ExportImageFile(watermarkImage, imageId);
                if (success)
                {
                    string relationId = RegisterImageRelation(watermarkImage, imageId);
                    Writer.WriteAttributeString("r", "id", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", relationId);
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }

            Writer.WriteEndElement();
        }

        /// <summary>
        /// pPr is always written, even when it ends up empty. Its children go out in a fixed order:
        /// style, list numbering, paragraph-mark run properties, alignment, keepLines, outline
        /// level, spacing, indentation, bidi, shading, tabs, kinsoku, the original-properties
        /// change record and the section properties. Moving a call changes where its element
        /// appears in pPr.
        /// </summary>
        internal void ExportParagraphProperties(Paragraph paragraph)
        {
            Writer.WriteWmlStartElement("pPr");
            try
            {
                ParagraphProperties properties = paragraph.ParagraphProperties;
                this.ExportParagraphStyle(paragraph.StyleName);
                // numPr is considered only when the list id is a value to serialize;
                // ExportParagraphListReference also skips negative ids.
                if (OpenXmlHelper.ShouldSerializeProperty(Paragraph.ListIdProperty, paragraph.Properties))
                {
                    this.ExportParagraphListReference(paragraph);
                }
                this.ExportParagraphSymbolProperties(paragraph);
                this.ExportParagraphAlignment(paragraph, properties);
                this.ExportParagraphCommonStyleProperties(properties);
                this.ExportParagraphTabStops(properties);
                this.ExportParagraphIsLineBreakingRuleEnabledProperty(properties);

                // With tracked property changes, the original values go into a nested pPrChange
                // alongside the current ones. The cast assumes OriginalProperties is
                // ParagraphProperties.
                if (paragraph.Properties.HasRevisions)
                {
                    ExportParagraphOriginalProperties(paragraph, (ParagraphProperties)properties.OriginalProperties, properties.RevisionInfo);
                }

                // A linear scan of every top-level block in every section, repeated for each
                // paragraph exported with this flag on. break leaves only the inner loop, so the
                // remaining sections are still scanned. Paragraphs nested inside table cells are
                // not top-level blocks and never match.
                if (this.ShouldExportSectionProperties)
                {
                    foreach (Section section in this.Writer.Document.Sections)
                    {
                        foreach (Block block in section.Blocks)
                        {
                            if (block.Equals(paragraph))
                            {
                                Writer.MainDocumentExporter.ExportSectionProperties(section);
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// kinsoku is only ever written as false. A serializable true value writes nothing and
        /// leaves the default in effect.
        /// </summary>
        private void ExportParagraphIsLineBreakingRuleEnabledProperty(ParagraphProperties paragraphProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Paragraph.IsLineBreakingRuleEnabledProperty, paragraphProperties))
            {
                if (!paragraphProperties.IsLineBreakingRuleEnabled)
                {
                    Writer.WriteWmlValue("kinsoku", false);
                }
            }
        }

        /// <summary>
        /// The original-properties record holds style, alignment, the common style properties and
        /// tab stops only. The list reference, paragraph-mark run properties and kinsoku are not
        /// recorded. Alignment is checked against the live paragraph's parent, so the table-cell
        /// rule in ExportParagraphAlignment applies here as well.
        /// </summary>
        private void ExportParagraphOriginalProperties(Paragraph paragraph, ParagraphProperties paragraphProperties, RevisionInfo revisionInfo)
        {
            Writer.WriteWmlStartElement("pPrChange");
            try
            {
                OpenXmlHelper.WriteRevisionInfo(revisionInfo, Writer);

                Writer.WriteWmlStartElement("pPr");
                try
                {
                    ExportParagraphStyle(paragraphProperties.StyleName);
                    ExportParagraphAlignment(paragraph, paragraphProperties);
                    ExportParagraphCommonStyleProperties(paragraphProperties);
                    ExportParagraphTabStops(paragraphProperties);
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Shared by the current and the original paragraph properties: keepLines and outline level
        /// first, then spacing, indentation, text direction and background.
        /// </summary>
        internal void ExportParagraphCommonStyleProperties(ParagraphProperties paragraphProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Paragraph.KeepLinesProperty, paragraphProperties))
            {
                Writer.WriteWmlStartElement("keepLines");
                Writer.WriteEndElement();
            }

            if (OpenXmlHelper.ShouldSerializeProperty(Paragraph.OutlineLevelProperty, paragraphProperties))
            {
                // The model's outline level maps to a zero-based attribute value, with 0 mapped to
                // the last level. Traced: 0 becomes 10, written as val 9; 1 is written as val 0; 3
                // is written as val 2.
                int outlineLevel = paragraphProperties.OutlineLevel;

                if (outlineLevel == 0)
                {
                    outlineLevel = 10;
                }

                if (outlineLevel >= 1 || outlineLevel <= 10)
                {
                    Writer.WriteWmlStartElement("outlineLvl");
                    Writer.WriteWmlAttribute("val", outlineLevel - 1);
                    Writer.WriteEndElement();
                }
            }
            ExportParagraphSpacing(paragraphProperties);
            ExportParagraphIndentation(paragraphProperties);
            ExportParagraphTextDirection(paragraphProperties);
            ExportParagraphBackground(paragraphProperties);
        }

        /// <summary>
        /// An empty or null style name writes no pStyle element, so the paragraph falls back to the
        /// default style.
        /// </summary>
        void ExportParagraphStyle(string styleName)
        {
            if (!string.IsNullOrEmpty(styleName))
            {
                Writer.WriteWmlStartElement("pStyle");
                Writer.WriteWmlAttribute("val", styleName);
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// rPr here holds the run properties of the paragraph mark. It is always written, even when
        /// empty, because revision marks for the mark itself may be added inside it by
        /// ExportParagraphSymbolRevisionIfNeeded.
        /// </summary>
        void ExportParagraphSymbolProperties(Paragraph paragraph)
        {
            Writer.WriteWmlStartElement("rPr");
            try
            {
                ParagraphProperties properties = paragraph.ParagraphProperties;
                spanExporter.ExportStyle(properties.ParagraphSymbolProperties.StyleName);
                spanExporter.ExportSpanCommonStyleProperties(properties.ParagraphSymbolProperties);

                // When the paragraph has tracked changes and HasSameLocalValues reports a
                // difference, the original mark properties are written through the span exporter
                // together with the paragraph's revision info.
                if (paragraph.Properties.HasRevisions)
                {
                    ParagraphProperties originalProperties = (ParagraphProperties)paragraph.Properties.OriginalProperties;
                    if (!originalProperties.ParagraphSymbolProperties.HasSameLocalValues(paragraph.Properties))
                    {
                        spanExporter.ExportOriginalSpanProperties(originalProperties.ParagraphSymbolProperties, paragraph.Properties.RevisionInfo);
                    }
                }

                ExportParagraphSymbolRevisionIfNeeded(paragraph);
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Decides whether the paragraph mark needs an ins/del marker. It uses the nearest revision
        /// range start enclosing the last inline, falling back to the last inline itself if that is
        /// a range start, or the paragraph's own HasRevisions. A paragraph with no inlines, or one
        /// not attached to a document, writes nothing.
        /// </summary>
        void ExportParagraphSymbolRevisionIfNeeded(Paragraph paragraph)
        {
            //NOTE: We need to explicitly export the revisions for empty paragraphs like the last in the table cells or after the last block in section
            Inline lastInline = paragraph.Inlines.Last;
            RadDocument document = paragraph.GetRootDocument();
            if (document == null || lastInline == null)
            {
                return;
            }

            RevisionRangeStart inlineRevisionRange = document.GetCurrentRevisionRangeInBlockContainer<RevisionRangeStart>(lastInline, false);
            if (inlineRevisionRange == null)
            {
                inlineRevisionRange = lastInline as RevisionRangeStart;
            }

            // A revision found either way marks the paragraph symbol directly. With none, the
            // table-row case is tried instead.
            if (inlineRevisionRange != null || paragraph.HasRevisions)
            {
                this.ExportRevisionRangeForParagraphSymbol(inlineRevisionRange, paragraph);
            }
            else
            {
                this.ExportParagraphSymbolRevisionForLastParagraphInRowIfNeeded(paragraph);
            }
        }

        /// <summary>
        /// The last paragraph of a cell in an inserted or deleted row gets the row's ins/del on its
        /// mark. If a row is flagged both ways, del wins because it is tested first. The element is
        /// empty apart from its revision attributes.
        /// </summary>
        void ExportParagraphSymbolRevisionForLastParagraphInRowIfNeeded(Paragraph paragraph)
        {
            var paragraphParentTableCell = paragraph.Parent as TableCell;
            if (paragraphParentTableCell != null
                && paragraphParentTableCell.Blocks.Last == paragraph
                && (paragraphParentTableCell.Row.IsDeleted || paragraphParentTableCell.Row.IsInserted))
            {
                if (paragraphParentTableCell.Row.IsDeleted)
                {
                    this.Writer.WriteWmlStartElement("del");
                }
                else
                {
                    this.Writer.WriteWmlStartElement("ins");
                }

                OpenXmlHelper.WriteRevisionInfo(paragraphParentTableCell.Row.ElementRevisionInfo.RevisionInfo, this.Writer);

                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Inside a table cell, alignment is written when it is set locally or inherited from the
        /// parent. Elsewhere only a locally set value is written. Example: centred alignment coming
        /// from Parent is written as jc in a cell but omitted in body text.
        /// </summary>
        void ExportParagraphAlignment(Paragraph paragraph, ParagraphProperties properties)
        {
            RadValueSource source = properties.GetStyleProperty(Paragraph.TextAlignmentProperty).ValueSource;
            bool shouldExportAlignment = paragraph.Parent is TableCell 
                ? source == RadValueSource.Local || source == RadValueSource.Parent 
                : source == RadValueSource.Local;

            if (shouldExportAlignment)
            {
                this.ExportParagraphAlignmentTag(properties);
            }
        }

        internal void ExportParagraphAlignmentTag(ParagraphProperties paragraphProperties)
        {
            // WriteWmlValue emits jc with a val attribute holding the converted alignment name.
            Writer.WriteWmlValue("jc", OpenXmlHelper.ConvertAlignmentToString(paragraphProperties.TextAlignment));
        }

        /// <summary>
        /// Writes a single spacing element carrying only the attributes whose properties are
        /// serializable. No element is written when none are. line and lineRule are decided
        /// separately, so line can appear without lineRule, and the line value depends on the
        /// spacing type through CalculateLineSpacingToWord. before and after are converted from
        /// DIPs with DipToTwipF.
        /// </summary>
        void ExportParagraphSpacing(ParagraphProperties paragraphProperties)
        {
            bool hasLineSpacingProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.LineSpacingProperty, paragraphProperties);
            bool hasLineSpacingTypeProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.LineSpacingTypeProperty, paragraphProperties);
            bool hasSpacingBeforeProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.SpacingBeforeProperty, paragraphProperties);
            bool hasAutomaticSpacingBeforeProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.AutomaticSpacingBeforeProperty, paragraphProperties);
            bool hasSpacingAfterProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.SpacingAfterProperty, paragraphProperties);
            bool hasAutomaticSpacingAfterProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.AutomaticSpacingAfterProperty, paragraphProperties);

            if (hasLineSpacingProperty || hasLineSpacingTypeProperty || hasSpacingBeforeProperty || hasSpacingAfterProperty || hasAutomaticSpacingBeforeProperty || hasAutomaticSpacingAfterProperty)
            {
                Writer.WriteWmlStartElement("spacing");
                try
                {
                    if (hasLineSpacingProperty)
                    {
                        Writer.WriteWmlAttribute("line", OpenXmlHelper.CalculateLineSpacingToWord(paragraphProperties.LineSpacing, paragraphProperties.LineSpacingType));
                    }
                    if (hasLineSpacingTypeProperty)
                    {
                        Writer.WriteWmlAttribute("lineRule", OpenXmlHelper.GetLineSpacingType(paragraphProperties.LineSpacingType));
                    }
                    if (hasSpacingBeforeProperty)
                    {
                        Writer.WriteWmlAttribute("before", Unit.DipToTwipF(paragraphProperties.SpacingBefore));
                    }
                    if (hasAutomaticSpacingBeforeProperty)
                    {
                        Writer.WriteWmlAttribute("beforeAutospacing", paragraphProperties.AutomaticSpacingBefore);
                    }
                    if (hasSpacingAfterProperty)
                    {
                        Writer.WriteWmlAttribute("after", Unit.DipToTwipF(paragraphProperties.SpacingAfter));
                    }
                    if (hasAutomaticSpacingAfterProperty)
                    {
                        Writer.WriteWmlAttribute("afterAutospacing", paragraphProperties.AutomaticSpacingAfter);
                    }
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// A single ind element with only the serializable attributes. A negative first-line indent
        /// becomes a positive hanging value: FirstLineIndent -18 writes hanging as DipToTwipF(18),
        /// while 0 writes firstLine 0.
        /// </summary>
        void ExportParagraphIndentation(ParagraphProperties paragraphProperties)
        {
            bool hasLeftIndentProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.LeftIndentProperty, paragraphProperties);
            bool hasRightIndentProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.RightIndentProperty, paragraphProperties);
            bool hasFirstLineIndentProperty = OpenXmlHelper.ShouldSerializeProperty(Paragraph.FirstLineIndentProperty, paragraphProperties);

            if (hasLeftIndentProperty || hasRightIndentProperty || hasFirstLineIndentProperty)
            {
                Writer.WriteWmlStartElement("ind");
                try
                {
                    if (hasFirstLineIndentProperty)
                    {
                        if (paragraphProperties.FirstLineIndent >= 0)
                        {
                            Writer.WriteWmlAttribute("firstLine", Unit.DipToTwipF(paragraphProperties.FirstLineIndent));
                        }
                        else
                        {
                            double hangingIndent = -paragraphProperties.FirstLineIndent;
                            Writer.WriteWmlAttribute("hanging", Unit.DipToTwipF(hangingIndent));
                        }
                    }

                    if (hasLeftIndentProperty)
                    {
                        Writer.WriteWmlAttribute("left", Unit.DipToTwipF(paragraphProperties.LeftIndent));
                    }

                    if (hasRightIndentProperty)
                    {
                        Writer.WriteWmlAttribute("right", Unit.DipToTwipF(paragraphProperties.RightIndent));
                    }
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// Tab stops are written whenever the collection is non-empty, with no serialization check
        /// on where the values came from. An empty collection writes no tabs element.
        /// </summary>
        internal void ExportParagraphTabStops(ParagraphProperties paragraphProperties)
        {
            if (paragraphProperties.TabStops.Count == 0)
            {
                return;
            }

            this.Writer.WriteWmlStartElement("tabs");
            try
            {
                foreach (TabStop tabStop in paragraphProperties.TabStops)
                {
                    this.Writer.WriteWmlStartElement("tab");
                    // The position is converted with DipToTwip and formatted in invariant culture;
                    // the leader attribute is left out for TabStopLeader.None.
                    this.Writer.WriteWmlAttribute("pos", Unit.DipToTwip(tabStop.Position).ToString(CultureInfo.InvariantCulture));
                    this.Writer.WriteWmlAttribute("val", OpenXmlHelper.ConvertTabStopTypeToString(tabStop.TabStopType));
                    if (tabStop.TabStopLeader != TabStopLeader.None)
                    {
                        this.Writer.WriteWmlAttribute("leader", OpenXmlHelper.ConvertTabStopLeaderToString(tabStop.TabStopLeader));
                    }
                    this.Writer.WriteEndElement();
                }
            }
            finally
            {
                this.Writer.WriteEndElement();//tabs
            }
        }

        /// <summary>
        /// bidi is written only for RightToLeft. A locally set LeftToRight writes nothing, which
        /// leaves left-to-right as the default.
        /// </summary>
        void ExportParagraphTextDirection(ParagraphProperties paragraphProperties)
        {
            if (OpenXmlHelper.ShouldSerializeProperty(Paragraph.FlowDirectionProperty, paragraphProperties) && paragraphProperties.FlowDirection == Telerik.WinControls.RichTextEditor.UI.FlowDirection.RightToLeft)
            {
                Writer.WriteWmlStartElement("bidi");
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// A background with alpha 0 is treated as no shading even when set. Otherwise shd uses a
        /// clear pattern, an automatic pattern colour and the background as fill. A theme fill may
        /// add either a shade or a tint, never both; a non-empty shade takes precedence.
        /// </summary>
        void ExportParagraphBackground(ParagraphProperties paragraphProperties)
        {
            Color background = paragraphProperties.Background;
            if (background.A != 0 && OpenXmlHelper.ShouldSerializeProperty(Paragraph.BackgroundProperty, paragraphProperties))
            {
                Writer.WriteWmlStartElement("shd");
                Writer.WriteWmlAttribute("val", "clear");
                Writer.WriteWmlAttribute("color", "auto");
                Writer.WriteWmlAttribute("fill", OpenXmlHelper.ConvertColorToString(paragraphProperties.Background));
                if (paragraphProperties.ThemeBackground != ThemeColorType.None)
                {
                    Writer.WriteWmlAttribute("themeFill", paragraphProperties.ThemeBackground.ToString());
                    if (!string.IsNullOrEmpty(paragraphProperties.ThemeFillShade))
                    {
                        Writer.WriteWmlAttribute("themeFillShade", paragraphProperties.ThemeFillShade);
                    }
                    else 
                    if (!string.IsNullOrEmpty(paragraphProperties.ThemeFillTint))
                    {
                        Writer.WriteWmlAttribute("themeFillTint", paragraphProperties.ThemeFillTint);
                    }
                }
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// A negative list id writes nothing. Otherwise numPr holds the level (ilvl) followed by
        /// the list instance (numId).
        /// </summary>
        void ExportParagraphListReference(Paragraph paragraph)
        {
            if (paragraph.ListId >= 0)
            {
                Writer.WriteWmlStartElement("numPr");
                try
                {
                    Writer.WriteWmlValue("ilvl", paragraph.ListLevel);
                    Writer.WriteWmlValue("numId", paragraph.ListId);
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// Writes a paragraph with no runs, carrying only the given paragraph's list reference and
        /// a vanish flag on its paragraph mark, so the mark is hidden.
        /// </summary>
        public void ExportVanishParagraph(Paragraph paragraph)
        {
            Writer.WriteWmlStartElement("p");
            try
            {
                Writer.WriteWmlStartElement("pPr");
                try
                {
                    ExportParagraphListReference(paragraph);
                    Writer.WriteWmlStartElement("rPr");
                    try
                    {
                        Writer.WriteWmlStartElement("vanish");
                        Writer.WriteEndElement();
                    }
                    finally
                    {
                        Writer.WriteEndElement();
                    }
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Routes one inline to its writer. Types are tested top to bottom and the first match
        /// wins, so a type that derives from two listed types takes the earlier branch. UI
        /// containers, floating UI containers, read-only ranges and any unlisted inline type
        /// produce no output.
        /// </summary>
        public void ExportInline(Paragraph paragraph, Inline inline)
        {
            // The span was already written inside a note reference run; it is skipped once and the
            // marker cleared.
            if (inline == noteReferenceSpanToSkip)
            {
                this.noteReferenceSpanToSkip = null;
                return;
            }

            if (inline is Span)
            {
                Span span = (Span)inline;
                // A span is written as a normal run when no field is open, or when exactly one
                // field is open and past its instruction part. Otherwise it becomes instruction
                // text. With two or more open fields, every span goes out as instrText.
                if (Context.NestedFields.Count == 0 || (Context.NestedFields.Count == 1 && !Context.NestedFields.Peek().IsInInstruciton))
                {
                    spanExporter.Export(span);
                }
                else
                {
                    ExportInstructionText(span.Text, span.SpanProperties);
                }
            }
            else if (inline is ImageInline)
            {
                ExportImageInline((ImageInline)inline);
            }
            else if (inline is InlineUIContainer)
            {
                return;
            }
            else if (inline is FloatingUIContainer)
            {
                return;
            }
            else if (inline is HyperlinkRangeStart)
            {
                this.ExportHyperlinkRangeStart((HyperlinkRangeStart)inline);
            }
            else if (inline is HyperlinkRangeEnd)
            {
                this.ExportHyperlinkRangeEnd((HyperlinkRangeEnd)inline);
            }
            else if (inline is FieldRangeStart)
            {
                this.ExportFieldRangeStart(paragraph, (FieldRangeStart)inline);
            }
            else if (inline is FieldRangeEnd)
            {
                this.ExportFieldRangeEnd((FieldRangeEnd)inline);
            }
            else if (inline is BookmarkRangeStart)
            {
                this.ExportBookmarkRangeStart((BookmarkRangeStart)inline);
            }
            else if (inline is BookmarkRangeEnd)
            {
                this.ExportBookmarkRangeEnd((BookmarkRangeEnd)inline);
            }
            else if (inline is CommentRangeStart)
            {
                this.ExportCommentRangeStart((CommentRangeStart)inline);
            }
            else if (inline is CommentRangeEnd)
            {
                this.ExportCommentRangeEnd((CommentRangeEnd)inline);
            }
            else if (inline is FloatingImageBlock)
            {
                this.ExportFloatingImageBlock(paragraph, (FloatingImageBlock)inline);
            }
            else if (inline is PermissionRangeStart)
            {
                this.ExportPermissionRangeStart((PermissionRangeStart)inline);
            }
            else if (inline is PermissionRangeEnd)
            {
                this.ExportPermissionRangeEnd((PermissionRangeEnd)inline);
            }
            else if (inline is ReadOnlyRangeStart)
            {
                return;
            }
            else if (inline is ReadOnlyRangeEnd)
            {
                return;
            }
            else if (inline is DeleteRangeStart)
            {
                this.ExportDeleteRangeStart((DeleteRangeStart)inline);
            }
            else if (inline is DeleteRangeEnd)
            {
                this.ExportDeleteRangeEnd((DeleteRangeEnd)inline);
            }
            else if (inline is InsertRangeStart)
            {
                this.ExportInsertRangeStart((InsertRangeStart)inline);
            }
            else if (inline is InsertRangeEnd)
            {
                this.ExportInsertRangeEnd((InsertRangeEnd)inline);
            }
            else if (inline is NoteReferenceMarkStart)
            {
                this.ExportNoteReferenceMarkStart((NoteReferenceMarkStart)inline);
            }
            else if (inline is NoteRangeStartBase)
            {
                this.ExportNoteRangeStart((NoteRangeStartBase)inline);
            }
            else if (inline is MarkRangeEndBase)
            {
                this.ExportNoteRangeEnd((MarkRangeEndBase)inline);
            }
        }

        /// <summary>
        /// Only code-based fields are written as field characters. Any other field pushes nothing,
        /// and ExportFieldRangeEnd applies the same test, so pushes and pops on NestedFields stay
        /// paired. The order is: push the field, write begin, write the code fragment, write
        /// separate, then clear IsInInstruciton so the result spans that follow go out as ordinary
        /// runs.
        /// </summary>
        private void ExportFieldRangeStart(Paragraph paragraph, FieldRangeStart rangeStart)
        {
            CodeBasedField field = rangeStart.Field as CodeBasedField;
            if (field == null)
            {
                return;
            }

            var info = new FieldExportInfo(rangeStart);
            this.Context.NestedFields.Push(info);

            Span span = new Span();
            span.CopyPropertiesFromStyle(rangeStart.DefaultSpanStyle);

            this.ExportFieldCharRun("begin", rangeStart.DefaultSpanStyle.SpanProperties);

            ExportFieldFragment(field.CodeFragment, paragraph);

            this.ExportFieldCharRun("separate", rangeStart.DefaultSpanStyle.SpanProperties);

            info.IsInInstruciton = false;
        }

        /// <summary>
        /// The fragment's inlines are written into the current p. The first Paragraph in the
        /// fragment continues the current p; each later one closes it and opens a new p with its
        /// own pPr. The last p opened is left for the enclosing Export to close. Traced for
        /// paragraphs A and B: A's inlines join the current p, then p is closed, a new p gets
        /// pPr(B) and B's inlines.
        /// </summary>
        private void ExportFieldFragment(DocumentFragment fragment, Paragraph paragraph)
        {
            bool continueParagraph = true;
            foreach (DocumentElement element in fragment.DocumentElementsList)
            {
                if (element is Inline)
                {
                    ExportInline(paragraph, (Inline)element);
                }
                else if (element is Paragraph)
                {
                    paragraph = (Paragraph)element;
                    if (!continueParagraph)
                    {
                        //We can not allow nested paragraphs so we must close it.
                        this.Writer.WriteEndElement();
                        this.Writer.WriteWmlStartElement("p");
                        this.ExportParagraphProperties(paragraph);
                    }
                    foreach (Inline inline in paragraph.Inlines)
                    {
                        ExportInline(paragraph, inline);
                    }
                    continueParagraph = false;
                }
            }
        }

        private void ExportInstructionText(string instructionText, SpanProperties props)
        {
            // Braces are trimmed from both ends only. "{ PAGE }" becomes " PAGE ", and text that
            // was nothing but braces writes no run at all.
            instructionText = instructionText.Trim(new char[] { '{', '}' });
            if (string.IsNullOrEmpty(instructionText))
            {
                return;
            }
            Writer.WriteWmlStartElement("r");
            Writer.WriteWmlStartElement("rPr");
            try
            {
                spanExporter.ExportSpanCommonStyleProperties(props);
            }
            finally
            {
                Writer.WriteEndElement();
            }

            Writer.WriteWmlStartElement("instrText");
            // xml:space="preserve" keeps the leading and trailing spaces that remain after
            // trimming.
            Writer.WriteAttribute("xml", "space", "preserve");
            Writer.WriteString(instructionText);
            Writer.WriteEndElement();

            Writer.WriteEndElement();
        }

        /// <summary>
        /// Pops only under the same condition as the push in ExportFieldRangeStart. A missing
        /// start, or a field that is not code-based, leaves the stack and the output untouched.
        /// </summary>
        private void ExportFieldRangeEnd(FieldRangeEnd rangeEnd)
        {
            if (rangeEnd.FieldRangeStart != null && rangeEnd.FieldRangeStart.Field is CodeBasedField)
            {
                this.ExportFieldCharRun("end", rangeEnd.DefaultSpanStyle.SpanProperties);
                this.Context.NestedFields.Pop();
            }
        }

        /// <summary>
        /// Writes a run holding one fldChar of the given type (begin, separate or end). A null
        /// spanProps, as used for synthesized hyperlink fields, leaves out rPr.
        /// </summary>
        private void ExportFieldCharRun(string type, SpanProperties spanProps)
        {
            Writer.WriteWmlStartElement("r");
            if (spanProps != null)
            {
                Writer.WriteWmlStartElement("rPr");
                try
                {
                    spanExporter.ExportSpanCommonStyleProperties(spanProps);
                }
                finally
                {
                    Writer.WriteEndElement();
                }
            }

            Writer.WriteWmlStartElement("fldChar");
            Writer.WriteWmlAttribute("fldCharType", type);
            Writer.WriteEndElement();

            Writer.WriteEndElement();
        }

        private void ExportCommentRangeStart(CommentRangeStart commentRangeStart)
        {
            _ = commentRangeStart.End;
            Writer.WriteWmlStartElement("commentRangeStart");
            try
            {
                // Writes a commentRangeStart carrying the annotation ID; the matching end is
                // written by ExportCommentRangeEnd with the same ID.
                Writer.WriteWmlAttribute("id", commentRangeStart.AnnotationID);
            }
            finally
            {
                Writer.WriteEndElement();//commentRangeStart
            }
        }

        /// <summary>
        /// Besides the range end, a run with a commentReference using the same ID is written,
        /// anchoring the comment at the end of its range.
        /// </summary>
        private void ExportCommentRangeEnd(CommentRangeEnd commentRangeEnd)
        {
            Writer.WriteWmlStartElement("commentRangeEnd");
            Writer.WriteWmlAttribute("id", commentRangeEnd.AnnotationID);
            Writer.WriteEndElement();

            Writer.WriteWmlStartElement("r");
            Writer.WriteWmlStartElement("commentReference");
            Writer.WriteWmlAttribute("id", commentRangeEnd.AnnotationID);
            Writer.WriteEndElement();
            Writer.WriteEndElement();
        }

        private void ExportBookmarkRangeStart(BookmarkRangeStart bookmarkRangeStart)
        {
            // bookmarkStart carries both the ID and the name; bookmarkEnd carries only the ID,
            // which pairs the two.
            Writer.WriteWmlStartElement("bookmarkStart");
            Writer.WriteWmlAttribute("id", bookmarkRangeStart.AnnotationID);
            Writer.WriteWmlAttribute("name", bookmarkRangeStart.Name);
            Writer.WriteEndElement();//BookmarkRangeStart
        }

        private void ExportBookmarkRangeEnd(BookmarkRangeEnd bookmarkRangeEnd)
        {
            Writer.WriteWmlStartElement("bookmarkEnd");
            Writer.WriteWmlAttribute("id", bookmarkRangeEnd.AnnotationID);
            Writer.WriteEndElement();//BookmarkRangeEnd
        }

        /// <summary>
        /// Everyone and Group both use edGrp, the first with the fixed value "everyone". Individual
        /// uses ed with the name. Any other permission type writes only the ID.
        /// </summary>
        private void ExportPermissionRangeStart(PermissionRangeStart permissionRangeStart)
        {
            Writer.WriteWmlStartElement("permStart");
            Writer.WriteWmlAttribute("id", permissionRangeStart.AnnotationID);

            if (permissionRangeStart.Info.Type == PermissionType.Everyone)
            {
                Writer.WriteWmlAttribute("edGrp", "everyone");
            }
            else if (permissionRangeStart.Info.Type == PermissionType.Group)
            {
                Writer.WriteWmlAttribute("edGrp", permissionRangeStart.Info.Name);
            }
            else if (permissionRangeStart.Info.Type == PermissionType.Individual)
            {
                Writer.WriteWmlAttribute("ed", permissionRangeStart.Info.Name);
            }

            Writer.WriteEndElement();//PermissionRangeStart
        }

        private void ExportPermissionRangeEnd(PermissionRangeEnd permissionRangeStart)
        {
            Writer.WriteWmlStartElement("permEnd");
            Writer.WriteWmlAttribute("id", permissionRangeStart.AnnotationID);
            Writer.WriteEndElement();//PermissionRangeEnd
        }

        /// <summary>
        /// A hyperlink becomes a synthesized HYPERLINK field (begin, instruction, separate) unless
        /// the innermost open field is a HyperlinkField already past its instruction, which
        /// supplies the field markup itself. A null from ProbePeek counts as no open field. The
        /// synthesized field is not pushed onto NestedFields, so spans inside the link are still
        /// written as ordinary runs.
        /// </summary>
        private void ExportHyperlinkRangeStart(HyperlinkRangeStart rangeStart)
        {
            //Synthesise fields only for unclosed hyperlinks.
            //Avoid synthesising fields if HyperlinkFieldMode is used.
            var lastFieldInfo = this.Context.NestedFields.ProbePeek();
            if (lastFieldInfo != null && !lastFieldInfo.IsInInstruciton && lastFieldInfo.FieldStart.Field is HyperlinkField)
            {
                return;
            }

            this.ExportFieldCharRun("begin", null);

            Writer.WriteWmlStartElement("r");
            Writer.WriteWmlStartElement("instrText");
            Writer.WriteAttribute("xml", "space", "preserve");
            Writer.WriteString(WordHelper.GetHyperlinkFieldInstruction(rangeStart.HyperlinkInfo));
            Writer.WriteEndElement();
            Writer.WriteEndElement();

            this.ExportFieldCharRun("separate", null);
        }

        /// <summary>
        /// Applies the same test as ExportHyperlinkRangeStart. The two must agree at start and end
        /// for every begin character to get its matching end.
        /// </summary>
        private void ExportHyperlinkRangeEnd(HyperlinkRangeEnd rangeEnd)
        {
            //Synthesise fields only for unclosed hyperlinks.
            //Avoid synthesising fields if HyperlinkFieldMode is used.
            var lastFieldInfo = this.Context.NestedFields.ProbePeek();
            if (lastFieldInfo != null && !lastFieldInfo.IsInInstruciton && lastFieldInfo.FieldStart.Field is HyperlinkField)
            {
                return;
            }

            this.ExportFieldCharRun("end", null);
        }

        /// <summary>
        /// Writes the DrawingML picture shared by inline and floating images. It contains a
        /// non-visual id, locked aspect ratio, a blip embedding the relationship ID, a stretch
        /// fill, and a transform with rotation and size. Its rectangle geometry has no fill and no
        /// outline. Width and height are converted from DIPs to EMUs and truncated by the int cast.
        /// </summary>
        private void ExportGraphic(IImageDocumentElement imageDocumentElement, string relationID)
        {
            //graphic
            Writer.WriteDmlMainStartElement("graphic");

            //graphicData
            Writer.WriteDmlMainStartElement("graphicData");
            Writer.WriteAttributeString("uri", "http://schemas.openxmlformats.org/drawingml/2006/picture");

            //pic
            Writer.WriteDmlPictureStartElement("pic");

            //nvPicPr
            Writer.WriteDmlPictureStartElement("nvPicPr");

            //cNvPr
            Writer.WriteDmlPictureStartElement("cNvPr");
            // Each picture takes a fresh value from GetImageUniqueID, separate from the image part
            // ID.
            Writer.WriteAttributeString("id", Writer.GetImageUniqueID().ToString());
            Writer.WriteAttributeString("name", String.Empty);
            Writer.WriteEndElement();

            //cNvPicPr
            Writer.WriteDmlPictureStartElement("cNvPicPr");

            //picLocks
            Writer.WriteDmlMainStartElement("picLocks");
            Writer.WriteAttributeString("noChangeAspect", "1");
            Writer.WriteAttributeString("noChangeArrowheads", "1");
            Writer.WriteEndElement();

            //cNvPicPr
            Writer.WriteEndElement();

            //nvPicPr
            Writer.WriteEndElement();

            //blipFill
            Writer.WriteDmlPictureStartElement("blipFill");
            {
                //blip
                Writer.WriteDmlMainStartElement("blip");

                Writer.WriteAttributeString("r", "embed", "http://schemas.openxmlformats.org/officeDocument/2006/relationships", relationID);
                Writer.WriteEndElement();

                Writer.WriteDmlMainStartElement("srcRect");
                Writer.WriteEndElement();

                Writer.WriteDmlMainStartElement("stretch");
                Writer.WriteDmlMainStartElement("fillRect");
                Writer.WriteEndElement();
                Writer.WriteEndElement();
            }
            Writer.WriteEndElement();

            //spPr
            Writer.WriteDmlPictureStartElement("spPr");
            {
                Writer.WriteDmlMainStartElement("xfrm");
                Writer.WriteAttributeString("rot", OpenXmlHelper.ConvertDegreesToOpenXml(imageDocumentElement.RotateAngle));

                Writer.WriteDmlMainStartElement("off");
                Writer.WriteAttributeString("x", "0");
                Writer.WriteAttributeString("y", "0");
                Writer.WriteEndElement();

                Writer.WriteDmlMainStartElement("ext");
                Writer.WriteAttributeString("cx", ((int)Unit.DipToEmu(imageDocumentElement.Width)).ToString());
                Writer.WriteAttributeString("cy", ((int)Unit.DipToEmu(imageDocumentElement.Height)).ToString());
                Writer.WriteEndElement();
                Writer.WriteEndElement();

                Writer.WriteDmlMainStartElement("prstGeom");
                Writer.WriteAttributeString("prst", "rect");

                Writer.WriteDmlMainStartElement("avLst");
                Writer.WriteEndElement();
                Writer.WriteEndElement();

                Writer.WriteDmlMainStartElement("noFill");
                Writer.WriteEndElement();

                Writer.WriteDmlMainStartElement("ln");
                {
                    Writer.WriteDmlMainStartElement("noFill");
                    Writer.WriteEndElement();
                    Writer.WriteEndElement();
                }
            }
            Writer.WriteEndElement();

            //pic
            Writer.WriteEndElement();

            //graphicData
            Writer.WriteEndElement();

            //graphic
            Writer.WriteEndElement();
        }

        /// <summary>
        /// Must run after a successful ExportImageFile, which sets Extension. For an image ID X
        /// with extension png, the target is "/media/X.png". The relationship ID is derived from
        /// the same image ID, so the part and the relationship line up.
        /// </summary>
        private string RegisterImageRelation(IImageDocumentElement imageDocumentElement, string imageID)
        {
            string imagePath = "/media/" + imageID + "." + imageDocumentElement.Extension;
            string relationID = OpenXmlHelper.GetRelationID(imageID);

            //register relationship.
            Writer.RegisterPartRelationship(relationID, "http://schemas.openxmlformats.org/officeDocument/2006/relationships/image", imagePath);
            return relationID;
        }

        private bool ExportImageFile(IImageDocumentElement imageInline, string imageID)
        {
            // Returns false, adding no part, when there are no bytes or no extension can be found.
            // Callers then skip the relationship and the drawing markup.
            if (imageInline.ImageBytes == null || imageInline.ImageBytes.Length == 0)
            {
                return false;
            }

            string ext = imageInline.Extension;
            // An image without an extension takes its source address's, so that the part name,
            // its content type and the relationship in RegisterImageRelation all carry it.
            if (string.IsNullOrEmpty(ext) && imageInline.UriSource != null)
            {
                ext = System.IO.Path.GetExtension(imageInline.UriSource.ToString()).TrimStart('.');
            }

            if (string.IsNullOrEmpty(ext))
            {
                return false;
            }

            // The extension found is written back onto the model element. That lets
            // RegisterImageRelation read it, and it stays set after export.
            imageInline.Extension = ext;
            // Registering the extension lets the package declare a content type for it; the part
            // is then added from a memory stream over the image bytes.
            Writer.RegisterExtensionUsage(imageInline.Extension);
            byte[] bytes = imageInline.ImageBytes;

            string partPath = @"media\" + String.Format("{0}.{1}", imageID, imageInline.Extension);
            Writer.AddPartToPackage(new MemoryStream(bytes), partPath);

            return true;
        }

        /// <summary>
        /// The run is always written. When the image cannot be exported, the run is left empty
        /// instead of referring to a missing part.
        /// </summary>
        private void ExportImageInline(ImageInline imageInline)
        {
            Writer.WriteWmlStartElement("r");
            try
            {
                string imageId = Writer.GetNextImageID();
                bool success = ExportImageFile(imageInline, imageId);
                if (success)
                {
                    string relationId = RegisterImageRelation(imageInline, imageId);
                    this.ExportImageInlineReference(imageInline, relationId);
                }
            }
            finally
            {
                Writer.WriteEndElement();//run
            }
        }

        /// <summary>
        /// effectExtent reserves room for the rotated image's bounding box. Its size is |cos|·w +
        /// |sin|·h by |sin|·w + |cos|·h, and half of each increase goes on each side. Traced for
        /// 100×50 at 30°: the box is 111.6×93.3, so l/r are 5.8 and t/b are 21.65 DIPs before EMU
        /// conversion. At 90° the box is 50×100, so l/r are -25 and t/b are 25.
        /// </summary>
        private void ExportImageInlineReference(ImageInline imageInline, string relationID)
        {
            Writer.WriteWmlStartElement("drawing");

            double angleInRadians = imageInline.RotateAngle * Math.PI / 180;

            double sin = Math.Abs(Math.Sin(angleInRadians));
            double cos = Math.Abs(Math.Cos(angleInRadians));
            double originWidth = imageInline.Width;
            double originHeight = imageInline.Height;
            double newWidth = cos * originWidth + sin * originHeight;
            double newHeight = sin * originWidth + cos * originHeight;
            double hSpace = (newWidth - originWidth) / 2;
            double vSpace = (newHeight - originHeight) / 2;
            try
            {
                // Inline images have zero distance from the surrounding text on all four sides.
                this.Writer.WriteWdmlStartElement("inline");
                {
                    this.Writer.WriteAttributeString("distL", "0");
                    this.Writer.WriteAttributeString("distT", "0");
                    this.Writer.WriteAttributeString("distR", "0");
                    this.Writer.WriteAttributeString("distB", "0");
                }

                this.Writer.WriteWdmlStartElement("extent");
                {
                    this.Writer.WriteAttributeString("cx", ((int)Unit.DipToEmu(imageInline.Width)).ToString());
                    this.Writer.WriteAttributeString("cy", ((int)Unit.DipToEmu(imageInline.Height)).ToString());
                }
                this.Writer.WriteEndElement();

                this.Writer.WriteWdmlStartElement("effectExtent");
                {
                    this.Writer.WriteAttributeString("l", ((int)Unit.DipToEmu(hSpace)).ToString());
                    this.Writer.WriteAttributeString("t", ((int)Unit.DipToEmu(vSpace)).ToString());
                    this.Writer.WriteAttributeString("r", ((int)Unit.DipToEmu(hSpace)).ToString());
                    this.Writer.WriteAttributeString("b", ((int)Unit.DipToEmu(vSpace)).ToString());
                }
                this.Writer.WriteEndElement();

                // docPr takes another unique ID from the writer, so the frame and the picture
                // inside it carry different IDs.
                this.Writer.WriteWdmlStartElement("docPr");
                {
                    this.Writer.WriteAttributeString("id", this.Writer.GetImageUniqueID().ToString());
                    this.Writer.WriteAttributeString("name", String.Empty);
                }
                this.Writer.WriteEndElement();

                this.Writer.WriteWdmlStartElement("cNvGraphicFramePr");
                this.Writer.WriteDmlMainStartElement("graphicFrameLocks");
                {
                    this.Writer.WriteAttributeString("noChangeAspect", "1");
                }
                this.Writer.WriteEndElement();
                this.Writer.WriteEndElement();

                this.ExportGraphic(imageInline, relationID);

                //inline
                this.Writer.WriteEndElement();
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Follows the same reserve, write part, register relationship sequence as an inline image,
        /// applied to the block's inner ImageInline. A failed image leaves an empty run.
        /// </summary>
        private void ExportFloatingImageBlock(Paragraph paragraph, FloatingImageBlock imageBlock)
        {
            Writer.WriteWmlStartElement("r");
            try
            {
                string imageId = Writer.GetNextImageID();
                bool success = ExportImageFile(imageBlock.ImageInline, imageId);
                if (success)
                {
                    string relationId = RegisterImageRelation(imageBlock.ImageInline, imageId);
                    this.ExportFloatingImageBlockReference(paragraph, imageBlock, relationId);
                }
            }
            finally
            {
                Writer.WriteEndElement();//run
            }
        }

        /// <summary>
        /// Anchored drawing. The block's margins become the dist attributes in EMUs. simplePos is
        /// off, so positionH and positionV place the image. behindDoc is false only for
        /// InFrontOfText and true for every other wrapping style.
        /// </summary>
        private void ExportFloatingImageBlockReference(Paragraph paragraph, FloatingImageBlock imageBlock, string relationID)
        {
            Writer.WriteWmlStartElement("drawing");

            double imageWidth = imageBlock.ImageInline.Width;
            double imageHeight = imageBlock.ImageInline.Height;

            SizeF imageBoxLayoutSize = ImageDocumentElementHelper.GetImageBoxLayoutSize(imageBlock.ImageInline);
            // Half of the growth from the image to its layout box is computed per axis. The width
            // growth is written to l and r, the height growth to t and b. Traced: a 120×60 box
            // around a 100×50 image gives 10 DIPs left and right and 5 DIPs top and bottom.
            double vSpace = (imageBoxLayoutSize.Width - imageWidth) / 2;
            double hSpace = (imageBoxLayoutSize.Height - imageHeight) / 2;
            try
            {
                Writer.WriteWdmlStartElement("anchor");
                {
                    Writer.WriteAttributeString("distL", ((int)Unit.DipToEmu(imageBlock.Margin.Left)).ToString());
                    Writer.WriteAttributeString("distT", ((int)Unit.DipToEmu(imageBlock.Margin.Top)).ToString());
                    Writer.WriteAttributeString("distR", ((int)Unit.DipToEmu(imageBlock.Margin.Right)).ToString());
                    Writer.WriteAttributeString("distB", ((int)Unit.DipToEmu(imageBlock.Margin.Bottom)).ToString());
                    Writer.WriteAttributeString("locked", "0");
                    Writer.WriteAttributeString("layoutInCell", "1");
                    Writer.WriteAttributeString("simplePos", "0");
                    Writer.WriteAttributeString("relativeHeight", "0");
                    Writer.WriteAttributeString("allowOverlap", OpenXmlHelper.ConvertBoolToString(imageBlock.AllowOverlap));
                    if (imageBlock.WrappingStyle == WrappingStyle.InFrontOfText)
                    {
                        Writer.WriteAttributeString("behindDoc", OpenXmlHelper.ConvertBoolToString(false));
                    }
                    else
                    {
                        Writer.WriteAttributeString("behindDoc", OpenXmlHelper.ConvertBoolToString(true));
                    }

                    Writer.WriteWdmlStartElement("simplePos");
                    Writer.WriteAttributeString("x", "0");
                    Writer.WriteAttributeString("y", "0");
                    Writer.WriteEndElement();

                    this.ExportFloatingImageBlockPositionH(paragraph, imageBlock.HorizontalPosition);
                    this.ExportFloatingImageBlockPositionV(imageBlock.VerticalPosition);

                    this.Writer.WriteWdmlStartElement("extent");
                    this.Writer.WriteAttributeString("cx", ((int)Unit.DipToEmu(imageWidth)).ToString());
                    this.Writer.WriteAttributeString("cy", ((int)Unit.DipToEmu(imageHeight)).ToString());
                    this.Writer.WriteEndElement();

                    this.Writer.WriteWdmlStartElement("effectExtent");
                    this.Writer.WriteAttributeString("l", ((int)Unit.DipToEmu(vSpace)).ToString());
                    this.Writer.WriteAttributeString("t", ((int)Unit.DipToEmu(hSpace)).ToString());
                    this.Writer.WriteAttributeString("r", ((int)Unit.DipToEmu(vSpace)).ToString());
                    this.Writer.WriteAttributeString("b", ((int)Unit.DipToEmu(hSpace)).ToString());
                    this.Writer.WriteEndElement();

                    // Square wrapping writes wrapSquare with its text side; BehindText and
                    // InFrontOfText write wrapNone; TopAndBottom writes wrapTopAndBottom. Any
                    // other style writes no wrap element.
                    if (imageBlock.WrappingStyle == WrappingStyle.Square)
                    {
                        this.Writer.WriteWdmlStartElement("wrapSquare");
                        this.Writer.WriteAttributeString("wrapText", OpenXmlHelper.ConvertTextWrapToString(imageBlock.TextWrap));
                        this.Writer.WriteEndElement();
                    }
                    else if (imageBlock.WrappingStyle == WrappingStyle.BehindText || imageBlock.WrappingStyle == WrappingStyle.InFrontOfText)
                    {
                        this.Writer.WriteWdmlStartElement("wrapNone");
                        this.Writer.WriteEndElement();
                    }
                    else if (imageBlock.WrappingStyle == WrappingStyle.TopAndBottom)
                    {
                        this.Writer.WriteWdmlStartElement("wrapTopAndBottom");
                        this.Writer.WriteEndElement();
                    }

                    this.Writer.WriteWdmlStartElement("docPr");
                    this.Writer.WriteAttributeString("id", this.Writer.GetImageUniqueID().ToString());
                    this.Writer.WriteAttributeString("name", String.Empty);
                    this.Writer.WriteEndElement();

                    this.Writer.WriteWdmlStartElement("cNvGraphicFramePr");
                    this.Writer.WriteDmlMainStartElement("graphicFrameLocks");
                    this.Writer.WriteAttributeString("noChangeAspect", "1");
                    this.Writer.WriteEndElement();
                    this.Writer.WriteEndElement();
                    ExportGraphic(imageBlock.ImageInline, relationID);
                }
                //anchor
                Writer.WriteEndElement();
            }
            finally
            {
                Writer.WriteEndElement();//drawing
            }
        }

        /// <summary>
        /// Writes either a named alignment or a numeric offset in EMUs. A margin-relative offset is
        /// reduced by the paragraph's left indent: offset 100 with left indent 20 writes the EMU
        /// value of 80 DIPs.
        /// </summary>
        private void ExportFloatingImageBlockPositionH(Paragraph paragraph, FloatingBlockHorizontalPosition horizontalPosition)
        {
            Writer.WriteWdmlStartElement("positionH");
            Writer.WriteAttributeString("relativeFrom", OpenXmlHelper.ConvertHorizontalRelativeFromToString(horizontalPosition.RelativeFrom));

            if (horizontalPosition.ValueType == PositionValueType.Alignment)
            {
                Writer.WriteWdmlStartElement("align");
                Writer.WriteString(OpenXmlHelper.ConvertHorizontalAlignmentToString(horizontalPosition.Alignment));
                Writer.WriteEndElement();
            }
            else
            {
                double offset = horizontalPosition.Offset;

                if (horizontalPosition.RelativeFrom == HorizontalRelativeFrom.Margin)
                {
                    offset -= paragraph.LeftIndent;
                }

                Writer.WriteWdmlStartElement("posOffset");
                this.Writer.WriteString(((int)Unit.DipToEmu(offset)).ToString());
                this.Writer.WriteEndElement();
            }
            Writer.WriteEndElement();
        }

        /// <summary>
        /// Works like the horizontal position, but the vertical offset is written unchanged, with
        /// no paragraph-based adjustment.
        /// </summary>
        private void ExportFloatingImageBlockPositionV(FloatingBlockVerticalPosition verticalPosition)
        {
            Writer.WriteWdmlStartElement("positionV");
            Writer.WriteAttributeString("relativeFrom", OpenXmlHelper.ConvertVerticalRelativeFromToString(verticalPosition.RelativeFrom));

            if (verticalPosition.ValueType == PositionValueType.Alignment)
            {
                Writer.WriteWdmlStartElement("align");
                Writer.WriteString(OpenXmlHelper.ConvertVerticalAlignmentToString(verticalPosition.Alignment));
                Writer.WriteEndElement();
            }
            else
            {
                Writer.WriteWdmlStartElement("posOffset");
                this.Writer.WriteString(((int)Unit.DipToEmu(verticalPosition.Offset)).ToString());
                this.Writer.WriteEndElement();
            }
            Writer.WriteEndElement();
        }

        /// <summary>
        /// The context is entered before the del element is opened. Export relies on this flag to
        /// close the wrapper at the paragraph's end and to reopen it in the next paragraph.
        /// </summary>
        private void ExportDeleteRangeStart(DeleteRangeStart deleteRangeStart)
        {
            Writer.Context.EnterRevisionRange(deleteRangeStart);
            this.ExportRevisionRangeStart(deleteRangeStart);
        }

        /// <summary>
        /// Closes the del opened by the start, or the one reopened by Export, then leaves the
        /// range. Export therefore does not close it a second time.
        /// </summary>
        private void ExportDeleteRangeEnd(DeleteRangeEnd deleteRangeEnd)
        {
            Writer.WriteEndElement();//deleteRangeEnd
            Writer.Context.ExitRevisionRange(deleteRangeEnd);
        }

        /// <summary>
        /// The insert range follows the same pattern as the delete range, with ins instead of del.
        /// </summary>
        private void ExportInsertRangeStart(InsertRangeStart insertRangeStart)
        {
            Writer.Context.EnterRevisionRange(insertRangeStart);
            this.ExportRevisionRangeStart(insertRangeStart);
        }

        private void ExportInsertRangeEnd(InsertRangeEnd insertRangeEnd)
        {
            Writer.WriteEndElement();//insertRangeEnd
            Writer.Context.ExitRevisionRange(insertRangeEnd);
        }

        /// <summary>
        /// Opens an ins or del element and writes its revision attributes, leaving it open for
        /// later runs; ExportDeleteRangeEnd, ExportInsertRangeEnd or Export closes it. Any other
        /// range type throws.
        /// </summary>
        void ExportRevisionRangeStart(RevisionRangeStart rangeStart)
        {
            if (rangeStart is DeleteRangeStart)
            {
                Writer.WriteWmlStartElement("del");
            }
            else if (rangeStart is InsertRangeStart)
            {
                Writer.WriteWmlStartElement("ins");
            }
            else
            {
                throw new InvalidOperationException("Unknown revision range start type");
            }

            RevisionInfo revInfo = rangeStart.RevisionInfo;

            OpenXmlHelper.WriteRevisionInfo(revInfo, this.Writer);
        }

        /// <summary>
        /// Writes a complete, empty ins or del for the paragraph mark. A delete range or a deleted
        /// paragraph is tested first, so an insert range over a deleted paragraph still gives del.
        /// The revision info comes from the range when there is one, otherwise from the paragraph.
        /// It throws when neither the range nor the paragraph gives a kind.
        /// </summary>
        void ExportRevisionRangeForParagraphSymbol(RevisionRangeStart rangeStart, Paragraph paragraph)
        {
            if (rangeStart is DeleteRangeStart || paragraph.IsDeleted)
            {
                Writer.WriteWmlStartElement("del");
            }
            else if (rangeStart is InsertRangeStart || paragraph.IsInserted)
            {
                Writer.WriteWmlStartElement("ins");
            }
            else
            {
                throw new InvalidOperationException("Unknown revision range start type");
            }

            RevisionInfo revInfo = rangeStart != null ? rangeStart.RevisionInfo : paragraph.ElementRevisionInfo.RevisionInfo;

            OpenXmlHelper.WriteRevisionInfo(revInfo, this.Writer);

            Writer.WriteEndElement();
        }

        /// <summary>
        /// Used inside note content, and only when the writer context has a parent note. A custom
        /// mark writes the associated span's text; otherwise an empty footnoteRef or endnoteRef is
        /// chosen by the parent note's type. The associated span is then marked so that
        /// ExportInline does not write its text again.
        /// </summary>
        private void ExportNoteReferenceMarkStart(NoteReferenceMarkStart noteReferenceMarkStart)
        {
            if (Writer.Context.ParentNote == null)
            {
                return;
            }

            this.Writer.WriteWmlStartElement("r");
            try
            {
                spanExporter.ExportProperties(noteReferenceMarkStart.AssociadedSpan);

                if (Writer.Context.ParentNote.HasCustomMark)
                {
                    spanExporter.ExportText(noteReferenceMarkStart.AssociadedSpan);
                }
                else
                {
                    Writer.WriteWmlStartElement(Writer.Context.ParentNote is FootnoteRangeStart 
                        ? "footnoteRef"
                        : "endnoteRef");
                    Writer.WriteEndElement();
                }
                this.noteReferenceSpanToSkip = noteReferenceMarkStart.AssociadedSpan;
            }
            finally
            {
                Writer.WriteEndElement(); //run
            }
        }

        /// <summary>
        /// Writes the note reference run in the body text. Registering the note with the writer
        /// returns the ID written on the reference. With a custom mark, customMarkFollows is set
        /// and the mark text follows in the same run, after the reference element is closed.
        /// </summary>
        private void ExportNoteRangeStart(NoteRangeStartBase noteRangeStart)
        {
            Writer.WriteWmlStartElement("r");
            try
            {
                this.spanExporter.ExportProperties(noteRangeStart.AssociadedSpan);
                if (noteRangeStart is FootnoteRangeStart)
                {
                    Writer.WriteWmlStartElement("footnoteReference");
                    Writer.WriteWmlAttribute("id", this.Writer.AddFootnoteToExport(noteRangeStart));
                }
                else if (noteRangeStart is EndnoteRangeStart)
                {
                    Writer.WriteWmlStartElement("endnoteReference");
                    Writer.WriteWmlAttribute("id", this.Writer.AddEndnoteToExport(noteRangeStart));
                }
                else
                {
                    throw new InvalidOperationException("Unknown note range start type: " + noteRangeStart.GetType().Name);
                }

                if (noteRangeStart.HasCustomMark)
                {
                    Writer.WriteWmlAttribute("customMarkFollows", "1");
                }

                // Set before the reference element is closed, so the associated span is skipped
                // whether or not its text was written here.
                this.noteReferenceSpanToSkip = noteRangeStart.AssociadedSpan;
                Writer.WriteEndElement(); //footnoteReference or endnoteReference.

                if (noteRangeStart.HasCustomMark)
                {
                    this.spanExporter.ExportText(noteRangeStart.AssociadedSpan);
                }
            }
            finally
            {
                    Writer.WriteEndElement(); //run   
            }
        }

        /// <summary>
        /// Clears any pending skip so that a span not reached before the note ends cannot suppress
        /// a later inline.
        /// </summary>
        private void ExportNoteRangeEnd(MarkRangeEndBase markRangeEnd)
        {
            this.noteReferenceSpanToSkip = null;
        }
    }
}
