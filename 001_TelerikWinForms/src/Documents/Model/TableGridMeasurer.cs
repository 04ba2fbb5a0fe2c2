/*
 * Computes auto-fit column widths for a table's grid. MeasureAutoFit narrows the available width
 * to the table's preferred width and calls CalculateTableMinMaxWidths, which walks every cell's
 * blocks to gather minimum and maximum widths per grid column. Paragraphs are measured run by run,
 * and nested tables recurse through the same table routine. The resulting column MinWidth,
 * MaxWidth and PreferredWidth values are shared state on the grid columns. They decide which of
 * three outcomes applies: columns at their minimum, EnlargeTableToWidth, or CompressTableToWidth.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    internal static class TableGridMeasurer
    {
        /// <summary>
        /// Serves as the starting value when a cell's blocks are combined and as a floor applied to
        /// every per-column share, so no cell contributes less than 1 to a column.
        /// </summary>
        internal static readonly MinMaxWidths DefaultCellMinMaxWidths = new MinMaxWidths(1f, 1f);

        #region Private methods
        /// <summary>
        /// Returns the narrowest width the box can be squeezed to. A span whose measurement is
        /// already valid reports its whole text width; otherwise the widest single word is used,
        /// since the span can wrap between words. Any other inline box is measured unconstrained.
        /// </summary>
        private static float MeasureInlineBoxWidth(InlineLayoutBox inlineBox)
        {
            if(inlineBox is SpanLayoutBox)
            {
                SpanLayoutBox spanLayoutBox = (SpanLayoutBox)inlineBox;
                if (spanLayoutBox.IsMeasureTextValid && spanLayoutBox.MeasurementInfo != null)
                {
                    return spanLayoutBox.DesiredTextSize.Width;
                }

                // Each word is measured separately with the span's own formatting. The result is
                // the largest word width, or 0 if the text has no words.
                IEnumerable<string> words = TextTokenizer.GetWordsFromText(spanLayoutBox.Text, null, false).Select(w => w.Word);
                Span span = spanLayoutBox.AssociatedSpan;
                float maxWordWidth = 0f;

                foreach (string word in words)
                {
                    BoxMeasurementInfo wordInfo = RadTextMeasurer.Measure(word, span, Core.TextMeasurer.SubStringPosition.None);
                    maxWordWidth = Math.Max(maxWordWidth, wordInfo.Size.Width);
                }

                return maxWordWidth;
            }

            // Non-span boxes get the maximum document size, so their desired width is their
            // natural unwrapped width.
            inlineBox.Measure(RadDocument.MAX_DOCUMENT_SIZE);
            return inlineBox.DesiredSize.Width;
        }

        #region Cells measurements

        /// <summary>
        /// Groups consecutive non-formatting spans and annotation markers into runs and sums each
        /// run's widths. The widest run, or the widest standalone box, becomes the paragraph's
        /// maximum. The reported minimum is fixed at 1, so only the maximum reflects the content.
        /// </summary>
        private static MinMaxWidths CalculateParagraphMinMaxWidths(Paragraph paragraph)
        {
            ParagraphLayoutBox paragraphLayoutBox = (ParagraphLayoutBox)paragraph.FirstLayoutBox;

            float maxWidth = 0f;
            float minWidth = 0f;

            // A paragraph with no child boxes gets a null here and skips the loop, leaving only
            // margins and indent in the maximum.
            InlineLayoutBox firstInLine = (InlineLayoutBox)paragraphLayoutBox.ChildLayoutBoxes.First;

            while (firstInLine != null)
            {
                InlineLayoutBox lineBreakSearcher = firstInLine;
                minWidth = 0f;

                // A run only starts at a non-formatting span; annotation markers inside a run join
                // it but do not start one.
                if (lineBreakSearcher is SpanLayoutBox && !((SpanLayoutBox)lineBreakSearcher).IsFormattingSymbol)
                {
                    while ((lineBreakSearcher is AnnotationMarkerLayoutBox) || (lineBreakSearcher is SpanLayoutBox && !((SpanLayoutBox)lineBreakSearcher).IsFormattingSymbol))
                    {
                        lineBreakSearcher.SetParent(paragraphLayoutBox);
                        minWidth += MeasureInlineBoxWidth(lineBreakSearcher);
                        lineBreakSearcher = (InlineLayoutBox)DocumentStructureCollection.GetNextSibling(lineBreakSearcher);

                        // A floating block that directly follows a run member is measured on its
                        // own and can raise the maximum, but it stops the run because it is
                        // neither a span nor a marker.
                        FloatingBlockLayoutBox floatingLayoutBox = lineBreakSearcher as FloatingBlockLayoutBox;
                        if (floatingLayoutBox != null)
                        {
                            float floatingBoxMinWidth = MeasureInlineBoxWidth(floatingLayoutBox);
                            maxWidth = Math.Max(maxWidth, floatingBoxMinWidth);
                        }
                    }
                    // The box that ended the run becomes the next start, so it is measured alone
                    // by the else branch on the next pass.
                    firstInLine = lineBreakSearcher;
                }
                else
                {
                    // Formatting symbols and other inline boxes each form a one-box segment.
                    lineBreakSearcher.SetParent(paragraphLayoutBox);
                    minWidth = MeasureInlineBoxWidth(lineBreakSearcher);
                    firstInLine = (InlineLayoutBox)DocumentStructureCollection.GetNextSibling(lineBreakSearcher);
                } 
                maxWidth = Math.Max(maxWidth, minWidth);
            }

            // Margins and, for list paragraphs, the hanging indent widen only the maximum. For
            // example, a 120 widest run with 10 and 5 margins in a list with indent 20 gives 155.
            maxWidth += paragraph.LeftMargin;
            maxWidth += paragraph.RightMargin;

            if (paragraph.IsInList)
            {
                maxWidth += (float)paragraph.HangingIndent;
            }

            return new MinMaxWidths(1f, maxWidth);
        }

        private static MinMaxWidths CalculateBlockMinMaxWidths(Block block, float availableWidth)
        {
            if (block is Table)
            {
                return CalculateTableMinMaxWidths((Table)block, availableWidth);
            }
            if (block is Paragraph)
            {
                return CalculateParagraphMinMaxWidths((Paragraph)block);
            }
            // Blocks other than tables and paragraphs use their first layout box's desired width
            // as both minimum and maximum.
            return new MinMaxWidths(block.FirstLayoutBox.DesiredSize.Width, block.FirstLayoutBox.DesiredSize.Width);
        }

        /// <summary>
        /// Combines all blocks of the cell through MinMaxWidths.Max, adds horizontal padding, and
        /// lets a non-auto preferred width raise the maximum only.
        /// </summary>
        private static MinMaxWidths CalculateTableCellMinMaxWidths(TableCell cell, float availableWidth)
        {
            MinMaxWidths cellMinMaxWidths = DefaultCellMinMaxWidths;

            foreach (Block block in cell.Blocks)
            {
                cellMinMaxWidths = MinMaxWidths.Max(cellMinMaxWidths, CalculateBlockMinMaxWidths(block, availableWidth));
            }

            // The spacing gaps between spanned columns lie inside the cell, so they are
            // subtracted. For example, a 3-column span with spacing 2 subtracts 4.
            float cellSpacing = (float)(cell.Row.Table.CellSpacing * (cell.ColumnSpan - 1));
            cellMinMaxWidths = new MinMaxWidths(cellMinMaxWidths.MinWidth + cell.Padding.Horizontal - cellSpacing, cellMinMaxWidths.MaxWidth + cell.Padding.Horizontal - cellSpacing);

            if (cell.PreferredWidth != null && cell.PreferredWidth.Type != TableWidthUnitType.Auto)
            {
                float preferredCellWidth = cell.PreferredWidth.Calculate(availableWidth).Value;
                cellMinMaxWidths = new MinMaxWidths(cellMinMaxWidths.MinWidth, Math.Max(cellMinMaxWidths.MaxWidth, preferredCellWidth));
            }

            return cellMinMaxWidths;
        }
        #endregion

        /// <summary>
        /// Recalculates the grid indexes and column count first, so each cell's GridColumnIndex and
        /// span index valid entries of grid.Columns in the loop below.
        /// </summary>
        private static MinMaxWidths CalculateTableMinMaxWidths(Table table, float availableWidth)
        {
            table.RecalculateGridIndexes();
            table.EnsureProperTableGridColumnsCount();

            TableGrid grid = table.Grid;

            // Percent-based preferred widths below resolve against the width left after cell
            // spacing, never less than 1.
            availableWidth = Math.Max(1f, availableWidth - table.TotalCellSpacing);

            foreach (TableRow row in table.Rows)
            {
                foreach (TableCell cell in row.Cells)
                {
                    int columnIndex = cell.GridColumnIndex;

                    MinMaxWidths cellMinMaxWidths = CalculateTableCellMinMaxWidths(cell, availableWidth);
                    // A spanning cell's widths are split evenly over its columns. For example, min
                    // 90 and max 300 over 3 columns give 30 and 100 to each column.
                    cellMinMaxWidths = new MinMaxWidths(cellMinMaxWidths.MinWidth / cell.ColumnSpan, cellMinMaxWidths.MaxWidth / cell.ColumnSpan);

                    TableWidthUnit cellPreferredWidth = null;
                    if (cell.PreferredWidth != null)
                    {
                        cellPreferredWidth = new TableWidthUnit(cell.PreferredWidth.Type, cell.PreferredWidth.Value / cell.ColumnSpan);
                    }

                    // Applied after the split, so each column receives at least 1 from every cell.
                    cellMinMaxWidths = MinMaxWidths.Max(cellMinMaxWidths, DefaultCellMinMaxWidths);

                    for (int col = columnIndex; col < columnIndex + cell.ColumnSpan; col++)
                    {
                        grid.Columns[col].MinWidth = Math.Max(grid.Columns[col].MinWidth, cellMinMaxWidths.MinWidth);
                        grid.Columns[col].MaxWidth = Math.Max(grid.Columns[col].MaxWidth, cellMinMaxWidths.MaxWidth);

                        // A column keeps the first preferred width found in row order; later cells
                        // do not override it.
                        if (grid.Columns[col].PreferredWidth == null && cellPreferredWidth != null)
                        {
                            grid.Columns[col].PreferredWidth = cellPreferredWidth;
                        }
                    }
                }
            }

            foreach (TableGridColumn column in grid.Columns)
            {
                // Records the content-only maximum before preferred widths can raise MaxWidth.
                column.MaxContentWidth = column.MaxWidth;

                if (column.PreferredWidth != null && column.PreferredWidth.Type != TableWidthUnitType.Auto)
                {
                    column.MaxWidth = Math.Max(column.MaxWidth, column.PreferredWidth.Calculate(availableWidth).Value);
                }
            }

            // In fixed layout, a resolvable preferred width pins both MinWidth and MaxWidth to
            // that value, floored at 1, replacing the content-based values.
            if (table.LayoutMode == TableLayoutMode.Fixed)
            {
                foreach (TableGridColumn column in table.Grid.Columns)
                {
                    if (column.PreferredWidth != null)
                    {
                        float? width = column.PreferredWidth.Calculate(availableWidth);
                        if (width.HasValue)
                        {
                            column.MinWidth = Math.Max(width.Value, DefaultCellMinMaxWidths.MinWidth);
                            column.MaxWidth = column.MinWidth;
                        }
                    }
                }
            }

            // The table totals include the cell spacing that was excluded from the column widths.
            return new MinMaxWidths(grid.Columns.Sum(c => c.MinWidth) + table.TotalCellSpacing, grid.Columns.Sum(c => c.MaxWidth) + table.TotalCellSpacing);
        }
        #endregion

        /// <summary>
        /// For example, with 500 available and a table preferred width of 400, 400 is used. A
        /// minimum total of 450 leaves every column at its MinWidth and lets the table overflow. A
        /// maximum total of 350 enlarges, and any total between those compresses.
        /// </summary>
        public static void MeasureAutoFit(Table table, float availableWidth)
        {
            float? tablePreferredWidth = table.PreferredWidth.Calculate(availableWidth);

            if (tablePreferredWidth.HasValue)
            {
                availableWidth = Math.Min(tablePreferredWidth.Value, availableWidth);
            }

            MinMaxWidths minMaxWidths = CalculateTableMinMaxWidths(table, availableWidth);

            table.Grid.TableMinMaxWidths = minMaxWidths;

            foreach (TableGridColumn column in table.Grid.Columns)
            {
                column.Width = 0f;
            }

            // Every branch assigns a width to each column, overwriting the zeros set above.
            if (minMaxWidths.MinWidth >= availableWidth)
            {
                foreach (TableGridColumn column in table.Grid.Columns)
                {
                    column.Width = column.MinWidth;
                }
            }
            else if (minMaxWidths.MaxWidth <= availableWidth)
            {
                // The spacing is removed because the helpers distribute only column widths.
                EnlargeTableToWidth(table, availableWidth - table.TotalCellSpacing);
            }
            else
            {
                CompressTableToWidth(table, availableWidth - table.TotalCellSpacing);
            }
        }

        /// <summary>
        /// Moves every column the same fraction of the way from its MinWidth to its MaxWidth. For
        /// example, a min sum of 200, a max sum of 400 and 300 available give a ratio of 0.5, so a
        /// 50..150 column gets 100.
        /// </summary>
        private static void CompressTableToWidth(Table table, float availableWidth)
        {
            float minColumnWidthsSum = table.Grid.Columns.Sum(c => c.MinWidth);
            float remainingSpace = availableWidth - minColumnWidthsSum;
            float widthsDiff = table.Grid.Columns.Sum(c => c.MaxWidth) - minColumnWidthsSum;
            // When called from MeasureAutoFit, the available width lies strictly between the two
            // sums, so widthsDiff is positive and the ratio lies between 0 and 1.
            float diffRatio = remainingSpace / widthsDiff;

            foreach (TableGridColumn column in table.Grid.Columns)
            {
                column.Width = column.MinWidth + (column.MaxWidth - column.MinWidth) * diffRatio;
            }
        }

        /// <summary>
        /// Columns with a resolvable preferred width are sized first. The remaining width is then
        /// shared among the rest so that each reaches at least its MaxWidth, and any leftover width
        /// goes to the narrower columns.
        /// </summary>
        private static void EnlargeTableToWidth(Table table, float availableWidth)
        {
            List<TableGridColumn> normalColumns = new List<TableGridColumn>();

            float preferredWidthsSum = 0f;

            foreach (TableGridColumn column in table.Grid.Columns)
            {
                float? width = column.PreferredWidth != null ? column.PreferredWidth.Calculate(availableWidth) : null;
                if (width.HasValue)
                {
                    if (table.LayoutMode == TableLayoutMode.Fixed)
                    {
                        // In Fixed mode the preferred grid width is sacred
                        column.Width = width.Value;
                    }
                    else
                    {
                        // Outside fixed layout, a preferred-width column takes its MaxWidth, which
                        // the preferred width has already raised.
                        column.Width = column.MaxWidth;
                    }
                    preferredWidthsSum += column.Width;
                }
                else
                {
                    normalColumns.Add(column);
                }
            }

            availableWidth -= preferredWidthsSum;
            // This is an even share of the width left for columns without a preferred width.
            float avgWidth = availableWidth / normalColumns.Count;

            List<TableGridColumn> remainingColumns = new List<TableGridColumn>();
            foreach (TableGridColumn column in normalColumns)
            {
                // Columns whose content is at least as wide as the share keep their MaxWidth;
                // narrower ones start at the share and are corrected below.
                if (column.MaxWidth >= avgWidth)
                {
                    column.Width = column.MaxWidth;
                }
                else
                {
                    column.Width = avgWidth;
                    remainingColumns.Add(column);
                }
            }

            float maxAssignedWidth = normalColumns.Sum(c => c.MaxWidth);
            float adjAvailableWidth = availableWidth - maxAssignedWidth;
            float adjMaxAssignedWidth = normalColumns.Sum(c => c.Width);

            // The ratio rescales each narrow column's gain over its MaxWidth so that the columns
            // fill the width exactly. For example, 400 shared among maxima of 50, 60 and 250 gives
            // a share of 133.3, the 250 column is kept, and the ratio is 40/156.7, about 0.255.
            float ratio = adjAvailableWidth / (adjMaxAssignedWidth - maxAssignedWidth);

            foreach (TableGridColumn column in remainingColumns)
            {
                // Continuing the example, the columns become about 71.3 and 78.7, and with the 250
                // column the total is 400.
                column.Width = column.MaxWidth + (column.Width - column.MaxWidth) * ratio;
            }
        }
    }
}
