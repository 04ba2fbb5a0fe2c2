/*
 * Writes a RadDocument to a stream as RTF. The constructor prepares the document's fields
 * according to the settings, then creates the RtfWriter and the helper exporters, each of which
 * receives this instance. Export builds an ExportContext holding the style, font and color tables
 * and the table-style and field stacks. It then walks the tree inside one outer rtf group: header
 * tables, document-level page properties, and then each section with its properties, headers,
 * footers and blocks. Blocks go to paragraph or table export and paragraphs to inline export,
 * while tables, images, watermarks and comments are handled by separate exporter classes that call
 * back into the public members here.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using System.IO;
using Telerik.WinForms.Documents.FormatProviders.Rtf;
using Telerik.WinForms.Documents.FormatProviders.Utils;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Styles;
namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Export
{
    using Telerik.WinControls.RichTextEditor.UI;

    class RtfDocumentExporter
    {
 
        #region Fields

        /// <summary>
        /// The document actually exported: the result of
        /// FormatProviderUtils.PrepareDocumentWithFieldsForExport, not necessarily the instance
        /// passed to the constructor.
        /// </summary>
        RadDocument document;
        RtfWriter writer;
        /// <summary>
        /// Writes a comment's content after its atrfend marker has been emitted by
        /// ExportCommentRangeEnd.
        /// </summary>
        CommentExporter commentExporter;
        #endregion

        #region Properties

        /// <summary>
        /// Null until Export runs; paragraph, span and field methods read its tables and stacks, so
        /// none of them may be called before Export.
        /// </summary>
        public ExportContext Context { get; private set; }

        public RtfWriter Writer
        {
            get { return this.writer; }
        }

        public RtfExportSettings Settings { get; private set; }

        public ImageExporter ImageExporter { get; private set; }

        #endregion

        #region Ctor

        /// <summary>
        /// Only sets up the writer and helpers; nothing is written to the output until Export is
        /// called.
        /// </summary>
        public RtfDocumentExporter(RadDocument doc, Stream output, RtfExportSettings settings)
        {
            this.Settings = settings;
            // Fields are converted according to Settings.FieldResultMode before anything else sees
            // the document, so all later code works on the prepared tree.
            this.document = FormatProviderUtils.PrepareDocumentWithFieldsForExport(doc, this.Settings.FieldResultMode);
            writer = new RtfWriter(output);
            this.commentExporter = new CommentExporter(this, writer);
            this.ImageExporter = new ImageExporter(this);
        }

        #endregion

        #region Methods
        public void Export()
        {
            // The context is built from the prepared document, so the style, font and color tables
            // it holds cover what is about to be written.
            this.Context = new ExportContext(this.document);
            this.Context.InitializeContext();
            ExportDocument();
        }

        void ExportDocument()
        {
            // Everything, header tables included, is nested in the single outer rtf group, which
            // closes when the using block ends.
            using (writer.WriteGroup("rtf", false))
            {
                // The header must come first because later tags such as s, cs, f and cf refer to
                // indexes in the tables it writes.
                HeaderExporter colorTableExporter = new HeaderExporter(this.Context, writer);
                colorTableExporter.ExportHeader();
                
                ExportDocumentProperties(this.document);

                foreach (Section section in this.document.Sections)
                {
                    ExportSection(section);
                }
            }
            // Flushed only after the outer group has closed, so the closing brace reaches the
            // stream.
            writer.Flush();
        }

        void ExportDocumentProperties(RadDocument doc)
        {
            // Document-wide defaults; sections later write their own sxn tags for page size and
            // margins, which take precedence for each section.
            writer.WriteTag("nouicompat");

            writer.WriteTag("viewkind", RtfHelper.DocumentLayoutModeToRtfLayoutMode(doc.LayoutMode));
            // RTF measures lengths in twips, so every size and margin here is converted with
            // Unit.DipToTwipI to an integer.
            writer.WriteTag("paperw", Unit.DipToTwipI(doc.SectionDefaultPageSize.Width));
            writer.WriteTag("paperh", Unit.DipToTwipI(doc.SectionDefaultPageSize.Height));
            writer.WriteTag("margl", Unit.DipToTwipI(doc.SectionDefaultPageMargin.Left));
            writer.WriteTag("margr", Unit.DipToTwipI(doc.SectionDefaultPageMargin.Right));
            writer.WriteTag("margt", Unit.DipToTwipI(doc.SectionDefaultPageMargin.Top));
            writer.WriteTag("margb", Unit.DipToTwipI(doc.SectionDefaultPageMargin.Bottom));

            writer.WriteTag("deftab", Unit.DipToTwipI(doc.DefaultTabWidth));

            // facingp is written only when even and odd headers and footers differ; the headerl
            // and footerl groups written for each section depend on it.
            if (doc.HasDifferentEvenAndOddHeadersFooters)
            {
                writer.WriteTag("facingp");
            }
        }

        /// <summary>
        /// Blocks that are neither Paragraph nor Table produce no output. This method is public so
        /// that exporters such as the table exporter can write cell content back through the same
        /// path.
        /// </summary>
        public void ExportBlock(Block block)
        {
            if (block is Paragraph)
            {
                ExportParagraph((Paragraph)block);
            }
            else if (block is Table)
            {
                ExportTable((Table)block);
            }
        }

        void ExportSection(Section section)
        {
            //If this is the first section, we don't write a section break
            if (section.ChildIndex != 0)
            {
                writer.WriteTag("sect");
            }

            ExportSectionProperties(section);
            // Document variables are written once, right after the first section's properties.
            if (section.ChildIndex == 0)
                this.ExportDocumentVariables();

            foreach (Block block in section.Blocks)
            {
                ExportBlock(block);
            }
        }

        void ExportSectionProperties(Section section)
        {
            writer.WriteTag("sectd");

            //Export the section break
            if (section.ChildIndex != 0)
            {
                // The break type stored on this section describes the break that precedes it,
                // which is why it is read only when there is a previous section.
                SectionBreakType breakType = section.PreviousSectionBreakType;
                switch (breakType)
                {
                    case SectionBreakType.NextPage:
                        writer.WriteTag("sbkpage");
                        break;
                    case SectionBreakType.EvenPage:
                        writer.WriteTag("sbkeven");
                        break;
                    case SectionBreakType.OddPage:
                        writer.WriteTag("sbkodd");
                        break;
                    //We will not export continuous publishing model
                    default:
                        // Continuous and any other unlisted break types fall back to a new-page
                        // break, so every section after the first starts on a new page.
                        writer.WriteTag("sbkpage");
                        break;
                }
            }

            //Page orientation
            if (section.PageOrientation == PageOrientation.Rotate90
                || section.PageOrientation == PageOrientation.Rotate270)
            {
                // Both rotated orientations map to landscape; any other value writes no
                // orientation tag.
                writer.WriteTag("lndscpsxn");
            }

            //Page size
            writer.WriteTag("pgwsxn", Unit.DipToTwipI(section.ActualPageSize.Width));
            writer.WriteTag("pghsxn", Unit.DipToTwipI(section.ActualPageSize.Height));

            //Page margins
            writer.WriteTag("marglsxn", Unit.DipToTwipI(section.ActualPageMargin.Left));
            writer.WriteTag("margrsxn", Unit.DipToTwipI(section.ActualPageMargin.Right));
            writer.WriteTag("margtsxn", Unit.DipToTwipI(section.ActualPageMargin.Top));
            writer.WriteTag("margbsxn", Unit.DipToTwipI(section.ActualPageMargin.Bottom));

            //First page header/footer
            if (section.HasDifferentFirstPageHeaderFooter)
            {
                //Title page
                writer.WriteTag("titlepg");
            }

            //Page number restart
            if (section.FirstPageNumber != null)
            {
                // A restart is written only when a first page number is set; e.g. a value of 5
                // writes pgnrestart followed by pgnstarts5.
                writer.WriteTag("pgnrestart");
                writer.WriteTag("pgnstarts", section.FirstPageNumber.Value);
            }

            //HeaderFooter dimensions
            writer.WriteTag("headery", Unit.DipToTwipI(section.HeaderTopMargin));
            writer.WriteTag("footery", Unit.DipToTwipI(section.FooterBottomMargin));

            //Header footer exporting
            ExportHeaderFooterGroup("headerf", section.Headers.First);
            ExportHeaderFooterGroup("headerr", section.Headers.Default);
            ExportHeaderFooterGroup("headerl", section.Headers.Even);

            ExportHeaderFooterGroup("footerf", section.Footers.First);
            ExportHeaderFooterGroup("footerr", section.Footers.Default);
            ExportHeaderFooterGroup("footerl", section.Footers.Even);
        }

        void ExportHeaderFooterGroup(string tagName, HeaderFooterBase headerFooterBase)
        {
            if ((headerFooterBase != null)
                && (!headerFooterBase.IsEmpty))
            {
                // The body is measured in default size first when needed, so layout-based values
                // read during paragraph export (FirstLayoutBox for table paragraphs) come from a
                // measured body.
                if (!headerFooterBase.Body.HasBeenMeasured)
                {
                    headerFooterBase.Body.MeasureAndArrangeInDefaultSize();
                }

                using (this.writer.WriteGroup(tagName, false))
                {
                    // Only headers carry watermarks. It is written inside the header group, ahead
                    // of the header's blocks.
                    Header header = headerFooterBase as Header;
                    if (header != null && header.WatermarkSettings.Type != WatermarkType.None)
                    {
                        this.ExportWatermark(header.WatermarkSettings);
                    }

                    // Header and footer bodies are documents of their own, so blocks from all of
                    // their sections are written one after another into one group, with no section
                    // tags between them.
                    foreach (Section section in headerFooterBase.Body.Sections)
                    {
                        foreach (Block block in section.Blocks)
                        {
                            this.ExportBlock(block);
                        }
                    }
                }
            }
        }

        void ExportWatermark(DocumentWatermarkSettings documentWatermarkSettings)
        {
            WatermarkExporter watermarkExporter = new WatermarkExporter(this, documentWatermarkSettings);
            watermarkExporter.ExportWatermark();
        }

        void ExportDocumentVariables()
        {
            // With no variables, nothing is written at all, not even an empty docvar group.
            if (this.document.DocumentVariables.Count == 0)
            {
                return;
            }

            foreach (KeyValuePair<string, object> variable in this.document.DocumentVariables)
            {
                // Each variable gets its own docvar group holding two inner groups, the name first
                // and then the value as converted by DocumentVariableField.ConvertValueToString.
                using (this.writer.WriteGroup("docvar", true))
                {
                    using (this.writer.WriteGroup())
                    {
                        this.writer.WriteText(variable.Key);
                    }
                    using (this.writer.WriteGroup())
                    {
                        this.writer.WriteText(DocumentVariableField.ConvertValueToString(variable.Value));
                    }
                }
            }
        }

        void ExportParagraph(Paragraph paragraph)
        {
            // Properties start with pard, which resets any paragraph formatting left by the
            // previous paragraph before this one's tags are written.
            ExportParagraphProperties(paragraph);
           
            foreach (Inline inline in paragraph.Inlines)
            {
                ExportInline(inline);
            }

            // The last paragraph of a cell is closed by the cell or row markup the table exporter
            // writes, so an extra par here would add an empty paragraph to the cell.
            if (paragraph.Parent is TableCell && paragraph.ChildIndex == paragraph.Parent.Children.Count - 1)
            {
                //Last paragraph of the table cell doesn't need a trailing "par" tag.
                return;
            }

            // The paragraph mark is wrapped in its own group so the character formatting of the
            // paragraph symbol applies only to par and does not leak into the next paragraph.
            using (Writer.WriteGroup())
            {
                ExportSpanProperties(paragraph.ParagraphProperties.ParagraphSymbolProperties, Context, Writer);
                writer.WriteTag("par");
            }
        }

        void ExportParagraphProperties(Paragraph paragraph)
        {
            writer.WriteTag("pard");

            //Styles in tables
            if (Context.TableStylesStack.Peek() != null)
            {
                // When the table-style stack's top entry is not null, its value is written as yts
                // so the paragraph is tied to the enclosing table's style.
                writer.WriteTag("yts", Context.TableStylesStack.Peek().Value);
            }

            //Paragraph style
            if (paragraph.Style != null)
            {
                // The style name is mapped to the index assigned in the context's style table; the
                // style is expected to be present there.
                writer.WriteTag("s", Context.StyleTable[paragraph.Style.Name]);
            }

            //Text direction
            if (paragraph.FlowDirection == FlowDirection.LeftToRight)
            {
                writer.WriteTag("ltrpar");
            }
            else
            {
                writer.WriteTag("rtlpar");
            }

            // Any parent other than a Section (for example a table cell) counts as being in a
            // table; that flag also suppresses sb and sa spacing further down.
            bool isInTable = paragraph.Parent != null && !(paragraph.Parent is Section);

            //Table property and table level
            if (isInTable)
            {
                writer.WriteTag("intbl");
                int treeLevel = paragraph.FirstLayoutBox.TreeLevel;

                // The nesting level comes from the layout tree level with integer division: a
                // TreeLevel of 5 gives (5 - 2) / 3 = 1, and levels 6 and 7 also give 1.
                writer.WriteTag("itap", (treeLevel - 2) / 3);
            }

            //Export TabStops
            ExportTabStops(paragraph.GetActualTabStops(), writer);
            // List paragraphs write their indents in the list branch below and then clear this
            // flag, so the shared method does not write li, ri and fi a second time.
            bool exportIndentation = true;

            //List id and list text 
            if (paragraph.IsInList)
            {
                writer.WriteTag("ls", paragraph.ListId);
                writer.WriteTag("ilvl", paragraph.ListLevel);
                using (this.writer.WriteGroup("listtext", false))
                {
                    // listtext holds the rendered list marker text from the list manager, shown by
                    // readers that do not rebuild list numbering.
                    this.writer.WriteText(paragraph.GetRootDocument().ListManager.GetListItemString(paragraph, false));
                }

                bool isRightToLeft = paragraph.FlowDirection == FlowDirection.RightToLeft;

                double firstLineIndent = paragraph.FirstLineIndent;
                // A locally set first-line indent is kept. Otherwise the hanging indent of the
                // list level is used, negated, so a hanging indent of 18 becomes a first-line
                // indent of -18 and a negative fi tag.
                if (paragraph.IsInList && paragraph.GetPropertyValueSource(Paragraph.FirstLineIndentProperty) != RadValueSource.Local)
                {
                    Telerik.WinForms.Documents.Lists.DocumentList list = paragraph.GetRootDocument().ListManager.GetDocumentListById(paragraph.ListId);
                    if (list != null)
                    {
                        firstLineIndent = -(list.ActualStyle.Levels[paragraph.ListLevel].HangingIndent);
                    }
                }

                ExportParagraphIndents(paragraph.LeftIndent, paragraph.RightIndent, firstLineIndent, isRightToLeft, writer);
                exportIndentation = false;
            }

            // Tab stops are passed as false because the actual tab stops were already written
            // above, so writing them again would duplicate the tx tags.
            ExportParagraphProperties(paragraph.ParagraphProperties, Context, writer, false, isInTable, exportIndentation);
        }

        /// <summary>
        /// Shared entry point for paragraph formatting, public and static so other exporters can
        /// call it with their own context and writer. It writes only tags for values that differ
        /// from defaults or that RTF needs to be explicit, and its output order is line spacing,
        /// alignment, indents, background, tab stops and spacing.
        /// </summary>
        public static void ExportParagraphProperties(ParagraphProperties paragraphProperties, ExportContext context, RtfWriter writer, bool exportTabStops, bool isInTable, bool exportIndentation = true)
        {
            bool isRtl = paragraphProperties.FlowDirection == FlowDirection.RightToLeft;
            //Line spacing
            switch (paragraphProperties.LineSpacingType)
            {
                case LineSpacingType.Auto:
                    // Auto spacing is a multiplier: it is scaled by RtfHelper.DEFAULT_LINE_SPACING
                    // and rounded, and slmult1 marks sl as a multiple of single spacing.
                    writer.WriteTag("sl", (int)Math.Round(paragraphProperties.LineSpacing * RtfHelper.DEFAULT_LINE_SPACING));
                    writer.WriteTag("slmult", 1);
                    break;
                case LineSpacingType.AtLeast:
                    writer.WriteTag("sl", Unit.DipToTwipI(paragraphProperties.LineSpacing));
                    writer.WriteTag("slmult", 0);
                    break;
                case LineSpacingType.Exact:
                    // In RTF a negative sl means exact line height, while a positive value with
                    // slmult0 means at least that height.
                    writer.WriteTag("sl", -Unit.DipToTwipI(paragraphProperties.LineSpacing));
                    writer.WriteTag("slmult", 0);
                    break;
            }

            //Alignment
            if (paragraphProperties.TextAlignment != Paragraph.TextAlignmentProperty.DefaultValue || isRtl)
            {
                writer.WriteTag(RtfHelper.RadTextAlignmentToRtfTag(paragraphProperties.TextAlignment, isRtl));
            }

            //Indentation
            if (exportIndentation)
            {
                ExportParagraphIndents(paragraphProperties.LeftIndent, paragraphProperties.RightIndent, paragraphProperties.FirstLineIndent, isRtl, writer);
            }

            if (paragraphProperties.Background != Paragraph.BackgroundProperty.DefaultValue)
            {
                // Background is mapped to its index in the context's color table, so that color
                // must already be registered there.
                writer.WriteTag("cbpat", context.ColorTable[paragraphProperties.Background]);
            }

            //Tab stops
            if (exportTabStops)
            {
                ExportTabStops(paragraphProperties.TabStops, writer);
            }
            
            //Spacing
            if (!isInTable && paragraphProperties.SpacingBefore != 0)
            {
                writer.WriteTag("sb", Unit.DipToTwipI(paragraphProperties.SpacingBefore));
            }

            //Automatic spacing
            if (paragraphProperties.AutomaticSpacingBefore)
            {
                writer.WriteTag("sbauto", 1);
            }

            //Spacing
            if (!isInTable && paragraphProperties.SpacingAfter != 0)
            {
                writer.WriteTag("sa", Unit.DipToTwipI(paragraphProperties.SpacingAfter));
            }

            //Automatic spacing
            if (paragraphProperties.AutomaticSpacingAfter)
            {
                writer.WriteTag("saauto", 1);
            }
        }

        /// <summary>
        /// Writes both the visual li/ri tags and the logical lin/rin tags. In right-to-left
        /// paragraphs li and ri receive the swapped values while lin and rin keep the original
        /// sides, and each pair is written when its indent is not the default or the paragraph is
        /// right-to-left.
        /// </summary>
        static void ExportParagraphIndents(double leftIndent, double rightIndent, double firstLineIndent, bool isRTL, RtfWriter writer)
        {
            int leftIndentValue = Unit.DipToTwipI(leftIndent);
            int rightIndentValue = Unit.DipToTwipI(rightIndent);
            if (leftIndent != Paragraph.LeftIndentProperty.DefaultValue || isRTL)
            {
                writer.WriteTag("li", isRTL ? rightIndentValue : leftIndentValue);
                writer.WriteTag("lin", leftIndentValue);
            }
            if (rightIndent != Paragraph.RightIndentProperty.DefaultValue || isRTL)
            {
                writer.WriteTag("ri", isRTL ? leftIndentValue : rightIndentValue);
                writer.WriteTag("rin", rightIndentValue);
            }
            // A first-line indent of 0 writes no fi tag; negative values pass through, which is
            // how hanging indents are written.
            if (firstLineIndent != 0)
            {
                writer.WriteTag("fi", Unit.DipToTwipI(firstLineIndent));
            }
        }

        static void ExportTabStops(IEnumerable<TabStop> tabStops, RtfWriter writer)
        {
            foreach (TabStop ts in tabStops)
            {
                // The alignment tag is optional: when the helper returns null or an empty string,
                // only the tx position is written, which leaves the stop at the default alignment.
                string tabStopType = RtfHelper.TabStopTypeToRtfTag(ts.TabStopType);
                if (!string.IsNullOrEmpty(tabStopType))
                {
                    writer.WriteTag(tabStopType);
                }

                writer.WriteTag("tx", Unit.DipToTwipI(ts.Position));
            }
        }

        void ExportTable(Table table)
        {
            TableExporter tableExporter = new TableExporter(this,table);
            tableExporter.ExportTable();
        }

        void ExportInline(Inline inline)
        {
            // The order of the type tests matters only where types overlap; anything unmatched,
            // along with read-only, permission and UI container markers, produces no output.
            if (inline is Break)
            {
                ExportBreak(inline);
            }
            else if (inline is Span)
            {
                ExportSpan((Span)inline);
            }
            else if (inline is ImageInline)
            {
                this.ImageExporter.ExportImage((ImageInline)inline);
            }
            else if (inline is BookmarkRangeStart)
            {
                ExportBookmarkRangeStart((BookmarkRangeStart)inline);
            }
            else if (inline is BookmarkRangeEnd)
            {
                ExportBookmarkRangeEnd((BookmarkRangeEnd)inline);
            }
            else if (inline is HyperlinkRangeStart)
            {
                ExportHyperlinkRangeStart((HyperlinkRangeStart)inline);
            }
            else if (inline is HyperlinkRangeEnd)
            {
                ExportHyperlinkRangeEnd((HyperlinkRangeEnd)inline);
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
                this.ImageExporter.ExportFloatingImage((FloatingImageBlock)inline);
            }
            else if (inline is FieldRangeStart)
            {
                this.ExportFieldRangeStart((FieldRangeStart)inline);
            }
            else if (inline is FieldRangeEnd)
            {
                this.ExportFieldRangeEnd((FieldRangeEnd)inline);
            }
            else if (inline is ReadOnlyRangeStart)
            {
                return;
            }
            else if (inline is ReadOnlyRangeEnd)
            {
                return;
            }
            else if (inline is PermissionRangeStart)
            {
                return;
            }
            else if (inline is PermissionRangeEnd)
            {
                return;
            }
            else if (inline is InlineUIContainer)
            {
                return;
            }
            else if (inline is FloatingUIContainer)
            {
                return;
            }
        }

        void ExportBreak(Inline inline)
        {
            Break brk = (Break)inline;

            switch (brk.BreakType)
            {
                case BreakType.LineBreak:
                    // A line break is wrapped in a group of its own.
                    using (writer.WriteGroup())
                    {
                        writer.WriteTag("line");
                    }
                    break;
                case BreakType.PageBreak:
                    // A page break is written bare, without a group.
                    writer.WriteTag("page");
                    break;


                case BreakType.SectionBreak:
                    //Section breaks should be exported when encountered while export of section properties
                    break;
            }
        }

        #region Fields

        void ExportFieldRangeStart(FieldRangeStart rangeStart)
        {
            Field field = rangeStart.Field;
            // Only code-based fields are written as RTF fields; other field starts produce nothing
            // here, and the matching end check below uses the same rule so the opened groups are
            // always closed.
            if (field is CodeBasedField)
            {
                this.ExportCodeBasedFieldRangeStart(rangeStart);
            }
        }

        void ExportFieldRangeEnd(FieldRangeEnd rangeEnd)
        {
            FieldRangeStart start = rangeEnd.Start as FieldRangeStart;
            if (start != null && start.Field is CodeBasedField)
            {
                this.ExportCodeBasedFieldRangeEnd(rangeEnd);
            }
        }

        void ExportCodeBasedFieldRangeStart(FieldRangeStart fieldStart)
        {
            // Pushing the info marks that export is inside a field's instructions; ExportSpan
            // checks the top of this stack, and hyperlink export checks it as well.
            FieldExportInfo info = new FieldExportInfo(fieldStart);
            this.Context.FieldStack.Push(info);
            this.writer.DebugWriteNewLine();
            // The field group and, further down, the fldrslt group are opened without being
            // closed; the two WriteGroupEnd calls in ExportCodeBasedFieldRangeEnd close them once
            // the result inlines have been written between.
            this.writer.WriteGroupStart("field", false);
            using (this.writer.WriteGroup("fldinst", true))
            {
                this.ExportFieldFragment(fieldStart.Field.CodeFragment);
            }
            // Once the instruction text has been written, the flag is cleared so the result spans
            // are written unchanged and nested hyperlinks can detect that they are in a field
            // result.
            info.IsInInstruciton = false;
            this.writer.DebugWriteNewLine();
            this.writer.WriteGroupStart("fldrslt", false);
        }

        /// <summary>
        /// Writes a field's code fragment inline. The first paragraph's inlines continue the
        /// current paragraph, and each later paragraph is preceded by par and its own paragraph
        /// properties.
        /// </summary>
        void ExportFieldFragment(DocumentFragment fragment)
        {
            bool first = true;
            foreach (DocumentElement element in fragment.DocumentElementsList)
            {
                if (element is Inline)
                {
                    this.ExportInline((Inline)element);
                }
                else if (element is Paragraph)
                {
                    Paragraph paragraph = (Paragraph)element;
                    if (!first)
                    {
                        this.Writer.WriteTag("par");
                        this.ExportParagraphProperties(paragraph);
                    }
                    foreach (Inline inline in paragraph.Inlines)
                    {
                        this.ExportInline(inline);
                    }
                    first = false;
                }
            }
        }
        
        void ExportCodeBasedFieldRangeEnd(FieldRangeEnd fieldEnd)
        {
            // The first call closes fldrslt and the second closes field, mirroring the two group
            // starts in ExportCodeBasedFieldRangeStart.
            this.writer.WriteGroupEnd();
            this.writer.WriteGroupEnd();
            this.writer.DebugWriteNewLine();
            // The pop is guarded, so an end with no pushed info still closes the groups but leaves
            // the stack unchanged.
            if (this.Context.FieldStack.Count > 0)
            {
                this.Context.FieldStack.Pop();
            }
        }

        #endregion

        #region Hyperlinks

        void ExportHyperlinkRangeStart(HyperlinkRangeStart hyperlinkRangeStart)
        {
            FieldExportInfo info = this.Context.FieldStack.ProbePeek();
            // Inside the result of a HyperlinkField, the field itself already wrote the field and
            // fldinst groups, so the hyperlink range is skipped to avoid a second nested field.
            if(info != null && !info.IsInInstruciton && info.FieldStart.Field is HyperlinkField)
            {
                return;
            }

            // As with code-based fields, field and fldrslt are left open here and closed by
            // ExportHyperlinkRangeEnd, which applies the same skip test so opens and closes stay
            // matched.
            this.writer.WriteGroupStart("field", false);
            using (this.writer.WriteGroup("fldinst", true))
            {
                this.writer.WriteText(WordHelper.GetHyperlinkFieldInstruction(hyperlinkRangeStart.HyperlinkInfo));
            }
            this.writer.WriteGroupStart("fldrslt", false);
        }

        void ExportHyperlinkRangeEnd(HyperlinkRangeEnd hyperlinkRangeEnd)
        {
            FieldExportInfo info = this.Context.FieldStack.ProbePeek();
            if (info != null && !info.IsInInstruciton && info.FieldStart.Field is HyperlinkField)
            {
                return;
            }

            this.writer.WriteGroupEnd();
            this.writer.WriteGroupEnd();
        }

        #endregion

        #region Bookmarks

        void ExportBookmarkRangeStart(BookmarkRangeStart bookmarkRangeStart)
        {
            using (writer.WriteGroup("bkmkstart", true))
            {
                this.writer.WriteText(bookmarkRangeStart.Name);
            }
        }

        void ExportBookmarkRangeEnd(BookmarkRangeEnd bookmarkRangeEnd)
        {
            using (this.writer.WriteGroup("bkmkend", true))
            {
                // The end marker carries no name of its own, so the name is read from its start,
                // which must be a BookmarkRangeStart.
                BookmarkRangeStart start = (BookmarkRangeStart)bookmarkRangeEnd.Start;
                this.writer.WriteText(start.Name);
            }
        }

        #endregion

        #region Comments

        void ExportCommentRangeStart(CommentRangeStart commentRangeStart)
        {
            using (this.writer.WriteGroup("atrfstart", true))
            {
                // Start and end markers share AnnotationID, which is how a reader pairs the
                // annotated range.
                this.writer.WriteText(commentRangeStart.AnnotationID.ToString());
            }
        }

        void ExportCommentRangeEnd(CommentRangeEnd commentRangeEnd)
        {
            using (this.writer.WriteGroup("atrfend", true))
            {
                this.writer.WriteText(commentRangeEnd.AnnotationID.ToString());
            }
            // The comment's content is written right after the end marker, once the range it
            // annotates has been closed.
            this.commentExporter.ExportComment(commentRangeEnd);
        }

        #endregion
        
        void ExportSpan(Span span)
        {
            string text = span.Text;

            // Inside a field's instructions, braces at either end of the span text are removed;
            // e.g. "{ PAGE }" becomes " PAGE ".
            if (this.Context.FieldStack.Count > 0 && this.Context.FieldStack.Peek().IsInInstruciton)
            {
                text = text.Trim('{', '}');
            }

            // Empty spans, or spans left empty after trimming, are skipped, so no empty formatted
            // group is written.
            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            // Each span gets its own group so its character formatting ends with it and does not
            // affect the following text.
            using (writer.WriteGroup())
            {
                ExportSpanProperties(span);

                writer.WriteText(text);
            }
        }

        void ExportSpanProperties(Span span)
        {
            //Span style
            if (span.Style != null)
            {
                writer.WriteTag("cs", Context.StyleTable[span.Style.Name]);
            }

            ExportSpanProperties(span.SpanProperties, Context, writer);
        }

        /// <summary>
        /// Public and static so other exporters can write character formatting. Italic, bold and
        /// strikethrough are always written, with a 0 argument when off, so a span never inherits
        /// them from surrounding formatting.
        /// </summary>
        public static void ExportSpanProperties(SpanProperties spanProps, ExportContext context, RtfWriter writer)
        {
            //Text direction
            if(spanProps.FlowDirection == FlowDirection.LeftToRight)
            {
                writer.WriteTag("ltrch");
            }
            else
            {
                writer.WriteTag("rtlch");
            }

            //Font family
            int fontIndex = context.FontTable[spanProps.FontFamily];
            if (fontIndex != 0)
            {
                writer.WriteTag("f", fontIndex);
            }

            //Font size
            if (spanProps.GetStyleProperty(Span.FontSizeProperty).ValueSource != RadValueSource.Default)
            {
                writer.WriteTag("fs", Unit.DipToPointI(spanProps.FontSize * 2d));
            }

            //Font Italic
            if (spanProps.FontStyle != FontStyles.Normal)
            {
                writer.WriteTag("i");
            }
            else
            {
                writer.WriteTag("i", 0);
            }


            //Font Bold
            if (spanProps.FontWeight != FontWeights.Normal)
            {
                writer.WriteTag("b");
            }
            else
            {
                writer.WriteTag("b", 0);
            }

            //Strikethrough
            if (spanProps.Strikethrough)
            {
                writer.WriteTag("strike");
            }
            else
            {
                writer.WriteTag("strike", 0);
            }

            //Baseline alignment
            if (spanProps.BaselineAlignment != BaselineAlignment.Normal)
            {
                if (spanProps.BaselineAlignment == BaselineAlignment.Subscript)
                {
                    writer.WriteTag("sub");
                }
                if (spanProps.BaselineAlignment == BaselineAlignment.Superscript)
                {
                    writer.WriteTag("super");
                }
            }

            //Foreground color
            if (spanProps.ForeColor != Span.ForeColorProperty.DefaultValue)
            {
                writer.WriteTag("cf", context.ColorTable[spanProps.ForeColor]);
            }

            //Highlight color
            if (spanProps.HighlightColor != Span.HighlightColorProperty.DefaultValue)
            {
                // The highlight color is written both as cb and as highlight, using the same
                // color-table index.
                writer.WriteTag("cb", context.ColorTable[spanProps.HighlightColor]);
                writer.WriteTag("highlight", context.ColorTable[spanProps.HighlightColor]);
            }

            //Underline color
            if (spanProps.UnderlineColor != Span.UnderlineColorProperty.DefaultValue)
            {
                writer.WriteTag("ulc", context.ColorTable[spanProps.UnderlineColor]);
            }

            //Underline decoration
            writer.WriteTag(RtfHelper.UndelineDecorationToRtfTag(spanProps.UnderlineDecoration));
        }
        #endregion
    }
}
