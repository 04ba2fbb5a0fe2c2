/*
 * Turns a Table into RTF table rows, and a header watermark into a drawing shape, both written
 * through the exporter's shared RtfWriter. ExportTable first lays the table out on a grid with
 * BuildGrid, where a cell spanning rows reappears in each row below as a continuation entry. It
 * then derives one set of right-edge column boundaries from that grid and reuses it for every
 * row's definition. Cell content goes back to the exporter's ExportBlock, so a nested table comes
 * back into this class at a deeper level. Colours are referenced by index only when the exporter's
 * context colour table already holds them.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Export
{
    /// <summary>
    /// Writes a table as RTF rows: each row's definition (\trowd, borders, padding, each cell's
    /// borders, shading, alignment, merge and right boundary \cellx) then the cells' blocks, each cell
    /// closed by \cell and the row by \row. Nested tables use \nestcell and a \nesttableprops group
    /// ending in \nestrow. A cell spanning rows is written in the rows below as an empty \clvmrg cell.
    /// </summary>
    internal class TableExporter
    {
        /// <summary>
        /// Source of the writer, the context colour table and ExportBlock; cell content is written
        /// back through it.
        /// </summary>
        private readonly RtfDocumentExporter exporter;
        private readonly Table table;

        public TableExporter(RtfDocumentExporter exporter, Table table)
        {
            this.exporter = exporter;
            this.table = table;
        }

        private RtfWriter Writer
        {
            get { return this.exporter.Writer; }
        }

        /// <summary>
        /// One slot of a row on the table grid: the cell, its first grid column and how many
        /// columns it covers (at least 1). A continuation points at a cell from an earlier row that
        /// spans down into this row; it has no content of its own and is written as an empty merged
        /// cell.
        /// </summary>
        private class GridCell
        {
            public TableCell Cell;
            public int Column;
            public int ColumnSpan;
            public bool IsVerticalContinuation;
        }

        public void ExportTable()
        {
            // Nesting depth is 1 for a top-level table, plus one for each Table among the
            // ancestors, so a table inside a cell of a top-level table gets 2. Depth 1 uses \cell
            // and \row with the row definition first; deeper levels use \nestcell and put the
            // definition after the cells.
            int level = 1;
            for (DocumentElement parent = this.table.Parent; parent != null; parent = parent.Parent)
            {
                if (parent is Table)
                {
                    level++;
                }
            }

            // Both are built once for the whole table, and every row's \cellx values come from the
            // same boundaries, so the rows' cell edges line up.
            List<List<GridCell>> rows = this.BuildGrid();
            List<double> boundaries = this.GetColumnBoundaries(rows);
            int rowIndex = 0;
            foreach (TableRow row in this.table.Rows)
            {
                // BuildGrid walks table.Rows in the same order and adds one list per row, so the
                // index stays in step with this loop.
                List<GridCell> cells = rows[rowIndex++];
                if (level == 1)
                {
                    this.ExportRowDefinition(row, cells, boundaries);
                }

                foreach (GridCell gridCell in cells)
                {
                    // A continuation has no blocks to carry a paragraph into the table, so an
                    // empty in-table paragraph at this depth (\itap) is opened before its cell
                    // mark.
                    if (gridCell.IsVerticalContinuation)
                    {
                        this.Writer.WriteTag("pard");
                        this.Writer.WriteTag("intbl");
                        this.Writer.WriteTag("itap", level);
                    }
                    else
                    {
                        foreach (Block block in gridCell.Cell.Blocks)
                        {
                            this.exporter.ExportBlock(block);
                        }
                    }

                    this.Writer.WriteTag(level == 1 ? "cell" : "nestcell");
                }

                if (level == 1)
                {
                    this.Writer.WriteTag("row");
                }
                else
                {
                    // A nested row's definition is an extended destination written after its cells
                    // and closed by \nestrow inside the same group.
                    using (this.Writer.WriteGroup("nesttableprops", true))
                    {
                        this.ExportRowDefinition(row, cells, boundaries);
                        this.Writer.WriteTag("nestrow");
                    }
                }

                this.Writer.DebugWriteNewLine();
            }

            // \pard after the last row resets the paragraph properties, so the paragraph that
            // follows is not read as inside the table.
            this.Writer.WriteTag("pard");
        }

        /// <summary>
        /// Example: row 0 holds A (RowSpan 2) and B. A goes to column 0 and opens openRowSpans[0] =
        /// (A, 1), and B goes to column 1. In row 1, which holds C, AddContinuations at column 0
        /// adds a continuation of A and removes the entry, and C lands at column 1.
        /// </summary>
        private List<List<GridCell>> BuildGrid()
        {
            List<List<GridCell>> rows = new List<List<GridCell>>();
            // Maps a grid column to the cell that started a row span there, and to the number of
            // later rows that span still covers.
            Dictionary<int, KeyValuePair<TableCell, int>> openRowSpans = new Dictionary<int, KeyValuePair<TableCell, int>>();
            foreach (TableRow row in this.table.Rows)
            {
                List<GridCell> cells = new List<GridCell>();
                int column = 0;
                foreach (TableCell cell in row.Cells)
                {
                    // Before each real cell, columns still held by spans from rows above are
                    // filled with continuations, and the cursor moves past them.
                    column = AddContinuations(cells, openRowSpans, column);
                    cells.Add(new GridCell { Cell = cell, Column = column, ColumnSpan = System.Math.Max(1, cell.ColumnSpan) });
                    if (cell.RowSpan > 1)
                    {
                        // Counts only the rows below, so RowSpan 3 leaves 2 pending continuations.
                        openRowSpans[column] = new KeyValuePair<TableCell, int>(cell, cell.RowSpan - 1);
                    }

                    // A ColumnSpan of 0 or less still takes one column.
                    column += System.Math.Max(1, cell.ColumnSpan);
                }

                // Continues spans that start right at the row's end, after its last real cell.
                AddContinuations(cells, openRowSpans, column);
                // Spans further right, past a gap, are continued too. ToList is needed because
                // AddContinuations removes and replaces dictionary entries, which would break
                // enumeration of the live key collection.
                foreach (int spanColumn in openRowSpans.Keys.Where(k => k >= column && !cells.Any(c => c.Column == k)).ToList())
                {
                    column = AddContinuations(cells, openRowSpans, spanColumn);
                }

                // Continuations can be appended after the real cells, so sorting by column
                // restores left-to-right order for the \cellx sequence and the cell marks.
                rows.Add(cells.OrderBy(c => c.Column).ToList());
            }

            return rows;
        }

        /// <summary>
        /// Adds continuations from column onward while a pending span starts at the cursor and the
        /// row has no slot there yet. Each one lowers the span's remaining row count and drops the
        /// span at its last row. Returns the column after the last continuation, or column
        /// unchanged when none applies. The Any check keeps a later call for the same column from
        /// adding a second continuation.
        /// </summary>
        private static int AddContinuations(List<GridCell> cells, Dictionary<int, KeyValuePair<TableCell, int>> openRowSpans, int column)
        {
            KeyValuePair<TableCell, int> span;
            while (openRowSpans.TryGetValue(column, out span) && !cells.Any(c => c.Column == column))
            {
                int columnSpan = System.Math.Max(1, span.Key.ColumnSpan);
                cells.Add(new GridCell { Cell = span.Key, Column = column, ColumnSpan = columnSpan, IsVerticalContinuation = true });
                if (span.Value <= 1)
                {
                    openRowSpans.Remove(column);
                }
                else
                {
                    openRowSpans[column] = new KeyValuePair<TableCell, int>(span.Key, span.Value - 1);
                }

                // A continuation keeps the spanning cell's width, so a cell 2 columns wide and 2
                // rows tall skips 2 columns in the row below.
                column += columnSpan;
            }

            return column;
        }

        /// <summary>The right edge of each grid column in DIP: from the grid's widths, else the cells' fixed widths, else equal columns.</summary>
        private List<double> GetColumnBoundaries(List<List<GridCell>> rows)
        {
            // The grid is as wide as the furthest cell edge in any row; no rows, or only empty
            // rows, give 0 columns.
            int columns = rows.Count == 0 ? 0 : rows.Max(r => r.Count == 0 ? 0 : r.Max(c => c.Column + c.ColumnSpan));
            double[] widths = new double[columns];
            List<TableGridColumn> gridColumns = this.table.Grid != null ? this.table.Grid.Columns.ToList() : new List<TableGridColumn>();
            for (int i = 0; i < columns; i++)
            {
                widths[i] = i < gridColumns.Count ? gridColumns[i].Width : 0;
            }

            // Only single-column cells set a column's width. The width test runs lazily during
            // enumeration, so once a fixed width fills a column, later cells in that column are
            // skipped and the first one wins.
            foreach (GridCell cell in rows.SelectMany(r => r).Where(c => c.ColumnSpan == 1 && widths[c.Column] <= 0))
            {
                TableWidthUnit width = cell.Cell.PreferredWidth;
                if (width != null && width.Type == TableWidthUnitType.Fixed && width.Value > 0)
                {
                    widths[cell.Column] = width.Value;
                }
            }

            // Columns still without a width share 624 DIP equally. Example: widths 100, 0, 50 over
            // 3 columns give a fallback of 208 and boundaries 100, 308, 358.
            double fallback = columns == 0 ? 0 : 624.0 / columns;
            List<double> boundaries = new List<double>();
            double x = 0;
            for (int i = 0; i < columns; i++)
            {
                x += widths[i] > 0 ? widths[i] : fallback;
                boundaries.Add(x);
            }

            return boundaries;
        }

        /// <summary>
        /// Writes one row's properties, then each grid slot's cell properties ending in its \cellx,
        /// in the same slot order that the cell marks follow.
        /// </summary>
        private void ExportRowDefinition(TableRow row, List<GridCell> cells, List<double> boundaries)
        {
            RtfWriter writer = this.Writer;
            writer.WriteTag("trowd");
            writer.WriteTag("trgaph", Unit.DipToTwipI(this.table.CellPadding.Left));
            writer.WriteTag("trleft", Unit.DipToTwipI(this.table.TableIndent) - Unit.DipToTwipI(this.table.CellPadding.Left));
            switch (this.table.HorizontalAlignment)
            {
                case RadHorizontalAlignment.Center:
                    writer.WriteTag("trqc");
                    break;
                case RadHorizontalAlignment.Right:
                    writer.WriteTag("trqr");
                    break;
                default:
                    writer.WriteTag("trql");
                    break;
            }

            if (this.table.FlowDirection == FlowDirection.RightToLeft)
            {
                writer.WriteTag("taprtl");
            }

            if (row.Height > 0)
            {
                writer.WriteTag("trrh", Unit.DipToTwipI(row.Height));
            }

            writer.WriteTag("trautofit", this.table.LayoutMode == TableLayoutMode.AutoFit ? 1 : 0);
            TableWidthUnit width = this.table.PreferredWidth;
            if (width != null && width.Type != TableWidthUnitType.Auto)
            {
                // Type 2 pairs with a percentage in fiftieths (100% gives 5000); type 3 pairs with
                // a twip value converted from DIP.
                writer.WriteTag("trftsWidth", width.Type == TableWidthUnitType.Percent ? 2 : 3);
                writer.WriteTag("trwWidth", width.Type == TableWidthUnitType.Percent ? (int)(width.Value * 50) : Unit.DipToTwipI(width.Value));
            }

            this.ExportRowPadding("trpadd", this.table.CellPadding);
            TableBorders borders = this.table.Borders;
            if (borders != null)
            {
                this.ExportBorder("trbrdrt", borders.Top);
                this.ExportBorder("trbrdrl", borders.Left);
                this.ExportBorder("trbrdrb", borders.Bottom);
                this.ExportBorder("trbrdrr", borders.Right);
                this.ExportBorder("trbrdrh", borders.InsideHorizontal);
                this.ExportBorder("trbrdrv", borders.InsideVertical);
            }

            foreach (GridCell gridCell in cells)
            {
                TableCell cell = gridCell.Cell;
                // A continuation gets \clvmrg, and the spanning cell gets \clvmgf in its own row;
                // a cell with RowSpan 1 gets neither. A continuation otherwise repeats the
                // spanning cell's alignment, borders and shading.
                if (gridCell.IsVerticalContinuation)
                {
                    writer.WriteTag("clvmrg");
                }
                else if (cell.RowSpan > 1)
                {
                    writer.WriteTag("clvmgf");
                }

                switch (cell.VerticalAlignment)
                {
                    case RadVerticalAlignment.Center:
                        writer.WriteTag("clvertalc");
                        break;
                    case RadVerticalAlignment.Bottom:
                        writer.WriteTag("clvertalb");
                        break;
                    default:
                        writer.WriteTag("clvertalt");
                        break;
                }

                TableCellBorders cellBorders = cell.Borders;
                if (cellBorders != null)
                {
                    this.ExportBorder("clbrdrt", cellBorders.Top);
                    this.ExportBorder("clbrdrl", cellBorders.Left);
                    this.ExportBorder("clbrdrb", cellBorders.Bottom);
                    this.ExportBorder("clbrdrr", cellBorders.Right);
                }

                int colorIndex;
                // A transparent background (alpha 0), or a colour not in the context colour table,
                // writes no shading.
                if (cell.Background.A != 0 && this.exporter.Context.ColorTable.TryGetValue(cell.Background, out colorIndex))
                {
                    writer.WriteTag("clcbpat", colorIndex);
                }

                // A cell runs from the boundary before its first column to the boundary of its
                // last column. Example: with boundaries 100, 308, 358, a cell at column 1 spanning
                // 2 gets lastColumn 2, right 358 and left 100, so \clwWidth is 258 DIP in twips.
                // The Min against the boundary count keeps the index in range.
                int lastColumn = System.Math.Min(gridCell.Column + gridCell.ColumnSpan, boundaries.Count) - 1;
                double right = lastColumn >= 0 ? boundaries[lastColumn] : 0;
                double left = gridCell.Column > 0 && gridCell.Column - 1 < boundaries.Count ? boundaries[gridCell.Column - 1] : 0;
                writer.WriteTag("clftsWidth", 3);
                writer.WriteTag("clwWidth", Unit.DipToTwipI(right - left));
                // \cellx is an absolute right edge, so the table indent is added here, unlike for
                // the width above.
                writer.WriteTag("cellx", Unit.DipToTwipI(this.table.TableIndent + right));
            }
        }

        /// <summary>Row cell padding: RTF swaps left and top in the \trpadd words (\trpaddl is the top).</summary>
        private void ExportRowPadding(string prefix, Padding padding)
        {
            // Each side is followed by its unit word with 3, the same type written with the twip
            // values of \trftsWidth and \clftsWidth.
            this.Writer.WriteTag(prefix + "l", Unit.DipToTwipI(padding.Left));
            this.Writer.WriteTag(prefix + "fl", 3);
            this.Writer.WriteTag(prefix + "t", Unit.DipToTwipI(padding.Top));
            this.Writer.WriteTag(prefix + "ft", 3);
            this.Writer.WriteTag(prefix + "r", Unit.DipToTwipI(padding.Right));
            this.Writer.WriteTag(prefix + "fr", 3);
            this.Writer.WriteTag(prefix + "b", Unit.DipToTwipI(padding.Bottom));
            this.Writer.WriteTag(prefix + "fb", 3);
        }

        private void ExportBorder(string tag, Border border)
        {
            // Null and Inherit borders write nothing at all for that side.
            if (border == null || border.Style == BorderStyle.Inherit)
            {
                return;
            }

            this.Writer.WriteTag(tag);
            this.Writer.WriteTag(ToRtfBorderStyle(border.Style));
            // A None border is written only as the tag and \brdrnone, with no width or colour.
            if (border.Style != BorderStyle.None)
            {
                // The width is at least 1 twip, so a thin border that rounds to 0 twips is written
                // as 1.
                this.Writer.WriteTag("brdrw", System.Math.Max(1, Unit.DipToTwipI(border.Thickness)));
                int colorIndex;
                // The colour is referenced by index only when the context colour table already
                // holds it; otherwise no \brdrcf is written.
                if (this.exporter.Context.ColorTable.TryGetValue(border.Color, out colorIndex))
                {
                    this.Writer.WriteTag("brdrcf", colorIndex);
                }
            }
        }

        /// <summary>
        /// Any style not listed maps to brdrs.
        /// </summary>
        internal static string ToRtfBorderStyle(BorderStyle style)
        {
            switch (style)
            {
                case BorderStyle.None: return "brdrnone";
                case BorderStyle.Double: return "brdrdb";
                case BorderStyle.Dotted: return "brdrdot";
                case BorderStyle.Dashed: return "brdrdash";
                case BorderStyle.DashSmallGap: return "brdrdashsm";
                case BorderStyle.DotDash: return "brdrdashdot";
                case BorderStyle.DotDotDash: return "brdrdashdotdot";
                case BorderStyle.ThreeDEmboss: return "brdremboss";
                case BorderStyle.ThreeDEngrave: return "brdrengrave";
                default: return "brdrs";
            }
        }
    }

    /// <summary>
    /// A header's watermark as a behind-text shape: text watermarks as a WordArt text shape
    /// (gtextUNICODE, font, colour, opacity, rotation), image watermarks with the picture as pib.
    /// </summary>
    internal class WatermarkExporter
    {
        private readonly RtfDocumentExporter exporter;
        private readonly DocumentWatermarkSettings settings;

        public WatermarkExporter(RtfDocumentExporter exporter, DocumentWatermarkSettings settings)
        {
            this.exporter = exporter;
            this.settings = settings;
        }

        public void ExportWatermark()
        {
            // A missing setting or NoWatermark writes nothing. A text or image type whose own
            // settings are null still writes the empty shape group.
            if (this.settings == null || this.settings.Type == WatermarkType.NoWatermark)
            {
                return;
            }

            RtfWriter writer = this.exporter.Writer;
            // Produces {\shp{\*\shpinst ...}}. The properties below go in as {\sp{\sn name}{\sv
            // value}} groups, which RtfShapeBuilder reads back by name.
            using (writer.WriteGroup())
            {
                writer.WriteTag("shp");
                using (writer.WriteGroup("shpinst", true))
                {
                    writer.WriteTag("shpwr", 3);
                    writer.WriteTag("shpfblwtxt", 1);
                    if (this.settings.Type == WatermarkType.TextWatermark && this.settings.TextSettings != null)
                    {
                        WatermarkTextSettings text = this.settings.TextSettings;
                        this.WriteProperty("shapeType", "136");
                        this.WriteProperty("gtextUNICODE", text.Text ?? string.Empty);
                        if (text.FontFamily != null)
                        {
                            this.WriteProperty("gtextFont", text.FontFamily.Source);
                        }

                        Color color = text.ForegroundColor;
                        // Packs the colour with red in the low byte, green in the next and blue in
                        // the third: (255, 0, 0) gives 255 and (0, 0, 255) gives 16711680.
                        this.WriteProperty("fillColor", (color.R | (color.G << 8) | (color.B << 16)).ToString(System.Globalization.CultureInfo.InvariantCulture));
                        // Opacity and angle are scaled by 65536 and truncated: opacity 0.5 gives
                        // 32768, and an angle of 45 gives 2949120.
                        this.WriteProperty("fillOpacity", ((int)(text.Opacity * 65536)).ToString(System.Globalization.CultureInfo.InvariantCulture));
                        this.WriteProperty("rotation", ((int)(text.RotateAngle * 65536)).ToString(System.Globalization.CultureInfo.InvariantCulture));
                    }
                    else if (this.settings.Type == WatermarkType.ImageWatermark && this.settings.ImageSettings != null)
                    {
                        WatermarkImageSettings image = this.settings.ImageSettings;
                        this.WriteProperty("shapeType", "75");
                        // pib is written by hand instead of through WriteProperty, because its
                        // value is picture data from ImageExporter, not text for WriteText to
                        // escape.
                        using (writer.WriteGroup())
                        {
                            writer.WriteTag("sp");
                            using (writer.WriteGroup())
                            {
                                writer.WriteTag("sn");
                                writer.WriteText("pib");
                            }

                            using (writer.WriteGroup())
                            {
                                writer.WriteTag("sv");
                                // RawData is Base64; once it is decoded into a stream, the
                                // watermark goes through the same ImageExporter path as an
                                // ImageInline. Invalid Base64 throws FormatException out of the
                                // export.
                                ImageInline picture = new ImageInline(new System.IO.MemoryStream(System.Convert.FromBase64String(image.RawData)), image.Size, image.Extension);
                                new ImageExporter(this.exporter).ExportImage(picture);
                            }
                        }
                    }
                }
            }
        }

        private void WriteProperty(string name, string value)
        {
            RtfWriter writer = this.exporter.Writer;
            using (writer.WriteGroup())
            {
                writer.WriteTag("sp");
                using (writer.WriteGroup())
                {
                    writer.WriteTag("sn");
                    writer.WriteText(name);
                }

                using (writer.WriteGroup())
                {
                    writer.WriteTag("sv");
                    writer.WriteText(value);
                }
            }
        }
    }
}
