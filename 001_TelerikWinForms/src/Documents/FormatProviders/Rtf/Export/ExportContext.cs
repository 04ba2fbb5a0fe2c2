/*
 * Collects, before RTF export, the lookup tables that the export writes: a color table, a font
 * table and a style index table. InitializeContext runs a single pass that first prepares list
 * data and then builds the color and font tables and the style table. InitTablesForDocument walks
 * the document and puts every referenced font and color into two hash sets, so duplicates are
 * dropped. The walk covers spans, paragraphs, tables and cells, and recurses into comment bodies
 * and section headers and footers. It also covers style definitions and list styles. Each distinct
 * value then gets a consecutive index. The two stacks start in a fixed state for use during
 * export.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Utils;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Export
{
    /// <summary>
    /// Represents an export context for the RTF format. Holds additional information about the document - the color table, the font table, etc.
    /// </summary>
    class ExportContext
    {
        /// <summary>
        /// Gets the document this export context applies to.
        /// </summary>
        public RadDocument Document { get; private set; }

        /// <summary>
        /// Gets the RTF color table representation.
        /// Maps <see cref="Color"/> to its index in the table. In RTF, color index is one based.
        /// </summary>
        public Dictionary<Color, int> ColorTable { get; private set; }

        /// <summary>
        /// Gets the RTF font table representation.
        /// Maps <see cref="FontFamily"/> to its index in the table. In RTF, font index is zero based.
        /// </summary>
        public Dictionary<FontFamily, int> FontTable { get; private set; }

        /// <summary>
        /// Gets the RTF stylesheet representation.
        /// Maps style names to their index in the table. In RTF, style index is one based, index 0 is reserved for normal style.
        /// </summary>
        public Dictionary<string, int> StyleTable { get; private set; }

        public Stack<int?> TableStylesStack { get; private set; }

        public Stack<FieldExportInfo> FieldStack { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ExportContext"/> class.
        /// </summary>
        public ExportContext(RadDocument document)
        {
            this.Document = document;
            this.TableStylesStack = new Stack<int?>();
            // A null entry is pushed first, so the stack starts with one element and reading its
            // top before any table style is pushed yields null.
            this.TableStylesStack.Push(null);

            this.FieldStack = new Stack<FieldExportInfo>();
        }

        #region Public methods

        /// <summary>
        /// Performs a pre-pass over the document, that generates necessary information for the export.
        /// This method should be called before the export.
        /// </summary>
        public void InitializeContext()
        {
            // InitializeContext calls these three steps in this order: list data, then the color
            // and font tables, then the style table. StyleTable, ColorTable and FontTable stay
            // null until it runs.
            this.Document.PopulateListSerializationData();

            this.ConstructColorAndFontTables();

            this.ConstructStyleTable();
        }

        #endregion

        #region Export support

        private void ConstructStyleTable()
        {
            this.StyleTable = new Dictionary<string, int>();
            int index = 1;
            foreach (StyleDefinition style in Document.StyleRepository)
            {
                // A style that is both of paragraph type and the default gets 0 and does not use
                // up a number. Every other style takes the next index in repository order. For
                // example, styles [Heading1, Normal (default paragraph), Emphasis] map to 1, 0 and
                // 2. If a name repeats, the later entry overwrites the earlier one and its number
                // is still used up, which leaves a gap.
                StyleTable[style.Name] = (style.Type == StyleType.Paragraph && style.IsDefault) ? 0 : index++;
            }
        }

        private void ConstructColorAndFontTables()
        {
            InitTablesContext context = new InitTablesContext();
            // The default font family and the default fore color are added before the walk, so
            // both tables contain them even if the document uses neither.
            context.Fonts.Add(Span.FontFamilyProperty.DefaultValue);
            context.Colors.Add(Span.ForeColorProperty.DefaultValue.Value);

            InitTablesForDocument(this.Document, context);

            //Make sure there are no gaps
            int index = 0;
            // The captured counter gives values 0, 1, 2 and so on, in the order ToDictionary
            // visits the set, so no index is skipped. The counter is reset to 0 before the font
            // table is built.
            this.ColorTable = TelerikHelper.ToDictionary<Color, int>(context.Colors, c => index++);
            index = 0;
            this.FontTable = TelerikHelper.ToDictionary<FontFamily, int>(context.Fonts, f => index++);
        }

        /// <summary>
        /// Accumulator shared by the recursive calls of InitTablesForDocument; the HashSets drop
        /// repeated colors and fonts.
        /// </summary>
        internal class InitTablesContext
        {
            /// <summary>
            /// Gets the set of all colors in the document.
            /// </summary>
            /// <remarks>Contains no duplicates.</remarks>
            public HashSet<Color> Colors { get; set; }

            /// <summary>
            /// Gets the set of all fonts in the document.
            /// </summary>
            public HashSet<FontFamily> Fonts { get; set; }

            public InitTablesContext()
            {
                this.Colors = new HashSet<Color>();
                this.Fonts = new HashSet<FontFamily>();
            }
        }

        static void InitTablesForDocument(RadDocument doc, InitTablesContext initContext)
        {
            // Nested bodies passed in by the recursive calls below may be null; such calls add
            // nothing.
            if (doc == null)
            {
                return;
            }

            foreach (DocumentElement element in doc.EnumerateChildrenOfType<DocumentElement>())
            {
                if (element is Span)
                {
                    Span span = (Span)element;
                    initContext.Fonts.Add(span.FontFamily);
                    initContext.Colors.Add(span.ForeColor);
                    initContext.Colors.Add(span.HighlightColor);
                    initContext.Colors.Add(span.UnderlineColor);
                }
                else if (element is Paragraph)
                {
                    Paragraph paragraph = (Paragraph)element;
                    initContext.Colors.Add(paragraph.Background);

                    if (paragraph.IsInList)
                    {
                        // Only levels whose FontFamily is set contribute here; colors of list
                        // levels are collected later from doc.ListStyles.
                        RtfHelper.ForEach(GetDocumentListForParagraph(paragraph).Style.Levels, levelStyle =>
                        {
                            if (levelStyle.FontFamily != null)
                            {
                                initContext.Fonts.Add(levelStyle.FontFamily);
                            }
                        });
                    }

                    // Font and colors of the paragraph symbol properties are collected as well,
                    // alongside the paragraph background.
                    SpanProperties spanProperties = paragraph.ParagraphProperties.ParagraphSymbolProperties;
                    initContext.Fonts.Add(spanProperties.FontFamily);
                    initContext.Colors.Add(spanProperties.ForeColor);
                    initContext.Colors.Add(spanProperties.HighlightColor);
                    initContext.Colors.Add(spanProperties.UnderlineColor);
                }
                else if (element is TableCell)
                {
                    TableCell tableCell = (TableCell)element;
                    initContext.Colors.Add(tableCell.Background);
                    AddTableCellBorderColors(initContext, tableCell.Borders);
                }
                else if (element is Table)
                {
                    Table table = (Table)element;
                    initContext.Colors.Add(table.Background);
                    AddTableBorderColors(initContext, table.Borders);
                }
                else if (element is CommentRangeEnd)
                {
                    // The comment body is visited when its end marker is reached. Its spans,
                    // styles and list styles are added to the same context.
                    Comment comment = ((CommentRangeEnd)element).Comment;
                    InitTablesForDocument(comment.Body, initContext);
                }
                else if (element is Section)
                {
                    Section section = (Section)element;
                    // All six header and footer bodies of the section are walked with the same
                    // context.
                    InitTablesForDocument(section.Headers.First.Body, initContext);
                    InitTablesForDocument(section.Headers.Default.Body, initContext);
                    InitTablesForDocument(section.Headers.Even.Body, initContext);
                    InitTablesForDocument(section.Footers.First.Body, initContext);
                    InitTablesForDocument(section.Footers.Default.Body, initContext);
                    InitTablesForDocument(section.Footers.Even.Body, initContext);
                }
            }

            // Style definitions are scanned after the element walk, so colors and fonts that only
            // styles use still get table entries.
            foreach (StyleDefinition style in doc.StyleRepository)
            {
                StyleType styleType = style.Type;
                switch (styleType)
                {
                    // Unknown and Numbering styles add nothing. Character styles add only span
                    // fonts and colors. Paragraph, Default and Table styles also add the paragraph
                    // background and the table and cell colors.
                    case StyleType.Unknown:
                        break;
                    case StyleType.Character:
                        AddSpanPropsFromStyle(style, initContext);
                        break;
                    case StyleType.Paragraph:
                    case StyleType.Default:
                        AddSpanPropsFromStyle(style, initContext);
                        AddParagraphPorpsFromsStyle(style, initContext);
                        AddTablePropsFromStyle(style, initContext);
                        break;
                    case StyleType.Table:
                        AddSpanPropsFromStyle(style, initContext);
                        AddParagraphPorpsFromsStyle(style, initContext);
                        AddTablePropsFromStyle(style, initContext);
                        break;
                    case StyleType.Numbering:
                        break;
                }
            }

            // Every level of every list style adds its font and its fore, highlight and underline
            // colors, with no null check on the font.
            foreach (ListStyle listStyle in doc.ListStyles)
            {
                foreach (ListLevelStyle levelStyle in listStyle.Levels)
                {
                    initContext.Fonts.Add(levelStyle.FontFamily);
                    initContext.Colors.Add(levelStyle.ForeColor);
                    initContext.Colors.Add(levelStyle.SpanProperties.HighlightColor);
                    initContext.Colors.Add(levelStyle.SpanProperties.UnderlineColor);
                }
            }
        }

        /// <summary>
        /// Returns null when the paragraph has no root document; otherwise the list is looked up by
        /// the paragraph's ListId.
        /// </summary>
        static DocumentList GetDocumentListForParagraph(Paragraph par)
        {
            RadDocument root = par.GetRootDocument();
            if (root != null)
            {
                return root.ListManager.GetDocumentListById(par.ListId);
            }
            return null;
        }

        private static void AddTablePropsFromStyle(StyleDefinition style, InitTablesContext initContext)
        {
            initContext.Colors.Add(style.TableProperties.Background);
            AddTableBorderColors(initContext, style.TableProperties.Borders);

            initContext.Colors.Add(style.TableCellProperties.Background);
            AddTableCellBorderColors(initContext, style.TableCellProperties.Borders);
        }

        private static void AddParagraphPorpsFromsStyle(StyleDefinition style, InitTablesContext initContext)
        {
            initContext.Colors.Add(style.ParagraphProperties.Background);
        }

        private static void AddSpanPropsFromStyle(StyleDefinition style, InitTablesContext initContext)
        {
            initContext.Fonts.Add(style.SpanProperties.FontFamily);
            initContext.Colors.Add(style.SpanProperties.ForeColor);
            initContext.Colors.Add(style.SpanProperties.HighlightColor);
            initContext.Colors.Add(style.SpanProperties.UnderlineColor);
        }

        private static void AddTableCellBorderColors(InitTablesContext initContext, TableCellBorders cellBorders)
        {
            // When All is set, it alone is used and the four sides are ignored. In both cases a
            // border adds its color only if its style is not None.
            if (cellBorders.All != null)
            {
                if (cellBorders.All.Style != BorderStyle.None)
                {
                    initContext.Colors.Add(cellBorders.All.Color);
                }
            }
            else
            {
                if (cellBorders.Left.Style != BorderStyle.None)
                {
                    initContext.Colors.Add(cellBorders.Left.Color);
                }
                if (cellBorders.Top.Style != BorderStyle.None)
                {
                    initContext.Colors.Add(cellBorders.Top.Color);
                }
                if (cellBorders.Right.Style != BorderStyle.None)
                {
                    initContext.Colors.Add(cellBorders.Right.Color);
                }
                if (cellBorders.Bottom.Style != BorderStyle.None)
                {
                    initContext.Colors.Add(cellBorders.Bottom.Color);
                }
            }
        }

        private static void AddTableBorderColors(InitTablesContext initContext, TableBorders tableBorders)
        {
            if (tableBorders.All != null)
            {
                if (tableBorders.All.Style != BorderStyle.None)
                {
                    initContext.Colors.Add(tableBorders.All.Color);
                }
            }
            else
            {
                // Without All, the six table borders add their colors whatever their style, unlike
                // the cell borders above, which skip borders with style None.
                initContext.Colors.Add(tableBorders.Left.Color);
                initContext.Colors.Add(tableBorders.Top.Color);
                initContext.Colors.Add(tableBorders.Right.Color);
                initContext.Colors.Add(tableBorders.Bottom.Color);
                initContext.Colors.Add(tableBorders.InsideHorizontal.Color);
                initContext.Colors.Add(tableBorders.InsideVertical.Color);
            }
        }
        #endregion
    }
}
