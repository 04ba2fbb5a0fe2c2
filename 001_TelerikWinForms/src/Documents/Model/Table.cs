/*
 * Represents a table block whose rows are its child elements. Formatting values are read and
 * written through a TableProperties object. RecalculateGridIndexes places every row and cell on a
 * grid of columns, stepping past columns that row-spanning cells from rows above still hold.
 * EnsureProperTableGridColumnsCount then sizes the TableGrid to match, so it must run after that
 * recount. Row heights are built from measured layout boxes. A TableBorderGrid is cached, and any
 * change to the row collection drops it together with the layout.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Markup;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// A table: a block holding rows of cells, laid out over a grid of columns.
    /// </summary>
    [ContentProperty("Rows")]
    public class Table : Block
    {
        /// <summary>
        /// Every formatting property of the table reads and writes through this one object, which
        /// is created with the table as its owner.
        /// </summary>
        private readonly TableProperties properties;
        /// <summary>
        /// The same list instance is handed out by TableRowSlicesFromPreviousPage, so callers fill
        /// and clear it in place.
        /// </summary>
        private readonly List<TableRowLayoutBox> tableRowSlicesFromPreviousPage = new List<TableRowLayoutBox>();
        /// <summary>
        /// Null means the border grid must be rebuilt. OnTableStructureChanged and
        /// InvalidateTableBorderGrid clear it, and GetTableBorderGrid rebuilds it.
        /// </summary>
        private TableBorderGrid tableBorderGrid;
        /// <summary>
        /// Holds the widest column count found by the last RecalculateGridIndexes.
        /// EnsureProperTableGridColumnsCount reads it without recounting, so the value is stale
        /// until that method runs again.
        /// </summary>
        private int gridColumnsCount;

        public Table()
        {
            this.properties = new TableProperties(this);
            // Rows is a view over DocumentElements, so adding a row makes it a child element of
            // the table.
            this.Rows = new TableRowCollection(this.DocumentElements);
            // Any add, remove or move in the row collection invalidates the cached border grid and
            // the layout.
            this.Rows.CollectionChanged += (s, e) => this.OnTableStructureChanged();
            this.Grid = new TableGrid();
        }

        /// <summary>
        /// A table of the given size, each cell holding one empty paragraph.
        /// </summary>
        public Table(int rows, int columns)
            : this()
        {
            // When rows or columns is zero or negative, the loops do not run, which gives an empty
            // table or rows without cells.
            for (int r = 0; r < rows; r++)
            {
                TableRow row = new TableRow();
                for (int c = 0; c < columns; c++)
                {
                    TableCell cell = new TableCell();
                    cell.Blocks.Add(new Paragraph());
                    row.Cells.Add(cell);
                }

                this.Rows.Add(row);
            }
        }

        public TableRowCollection Rows { get; private set; }

        public TableGrid Grid { get; private set; }

        /// <summary>
        /// The same object backs both Properties and TableProperties, so the base class and callers
        /// see one set of values.
        /// </summary>
        internal override DocumentElementPropertiesBase Properties
        {
            get { return this.properties; }
        }

        public TableProperties TableProperties
        {
            get { return this.properties; }
        }

        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            return new TableLayoutBox(this, documentCollection);
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new Table();
        }

        /// <summary>A table takes its properties (such as the grid borders) from its table style, and copies keep the style name.</summary>
        internal override bool UseStyleToEvaluateProperties
        {
            get { return true; }
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            // The cast assumes fromElement is a Table; any other element type throws
            // InvalidCastException here.
            this.properties.CopyPropertiesFrom(((Table)fromElement).properties);
        }

        internal void OnTableStructureChanged()
        {
            // The grid is only set to null here; the next GetTableBorderGrid call builds a fresh
            // one from the changed rows.
            this.tableBorderGrid = null;
            this.InvalidateAssociatedBoxesLayout();
        }

        #region Formatting

        [XamlSerializable]
        public TableWidthUnit PreferredWidth
        {
            get { return this.properties.PreferredWidth; }
            set { this.properties.PreferredWidth = value; }
        }

        [XamlSerializable]
        public FlowDirection FlowDirection
        {
            get { return this.properties.FlowDirection; }
            set { this.properties.FlowDirection = value; }
        }

        [XamlSerializable]
        public TableLayoutMode LayoutMode
        {
            get { return this.properties.LayoutMode; }
            set { this.properties.LayoutMode = value; }
        }

        [XamlCompositePropertySerializable]
        public TableBorders Borders
        {
            get { return this.properties.Borders; }
            set { this.properties.Borders = value; }
        }

        [XamlSerializable]
        public Padding CellPadding
        {
            get { return this.properties.CellPadding; }
            set { this.properties.CellPadding = value; }
        }

        [XamlSerializable]
        public double CellSpacing
        {
            get { return this.properties.CellSpacing; }
            set { this.properties.CellSpacing = value; }
        }

        public bool HasCellSpacing
        {
            // A zero or negative spacing counts as having no spacing.
            get { return this.CellSpacing > 0; }
        }

        /// <summary>
        /// The spacing outside and between the columns: one more gap than there are columns.
        /// </summary>
        internal float TotalCellSpacing
        {
            // Uses Grid.Columns.Count, so the grid must already be synced. For example, spacing 2
            // with 3 columns gives 2 × 4 = 8.
            get { return (float)(this.CellSpacing * (this.Grid.Columns.Count + 1)); }
        }

        [XamlSerializable]
        public Color Background
        {
            get { return this.properties.Background; }
            set { this.properties.Background = value; }
        }

        [XamlSerializable]
        public ThemeColorsEnum ThemeBackground
        {
            get { return this.properties.ThemeBackground; }
            set { this.properties.ThemeBackground = value; }
        }

        [XamlSerializable]
        public double TableIndent
        {
            get { return this.properties.TableIndent; }
            set { this.properties.TableIndent = value; }
        }

        [XamlSerializable]
        public RadHorizontalAlignment HorizontalAlignment
        {
            get { return this.properties.HorizontalAlignment; }
            set { this.properties.HorizontalAlignment = value; }
        }

        [XamlSerializable]
        public int RowBandSize
        {
            get { return this.properties.RowBandSize; }
            set { this.properties.RowBandSize = value; }
        }

        [XamlSerializable]
        public int ColumnBandSize
        {
            get { return this.properties.ColumnBandSize; }
            set { this.properties.ColumnBandSize = value; }
        }

        [XamlCompositePropertySerializable]
        public TableLook TableLook
        {
            get { return this.properties.TableLook; }
            set { this.properties.TableLook = value; }
        }

        /// <summary>
        /// A table whose rows and columns the user may not change (e.g. the one a dialog shows).
        /// </summary>
        public bool HasFixedStructure { get; set; }

        /// <summary>
        /// The column widths read from a document; applied to the grid when the table is laid out.
        /// </summary>
        public TableGridColumnWidthsSerializationInfo GridColumnWidthsSerializationInfo { get; set; }

        public bool IsNestedTable
        {
            // True when a TableCell is found among the table's parents, that is, when this table
            // sits inside another table's cell.
            get { return this.GetParentOfType<TableCell>() != null; }
        }

        public int RowsCount
        {
            get { return this.Rows.Count; }
        }

        public int ColumnsCount
        {
            get
            {
                // The grid indexes are recomputed on every read, so each call walks every cell of
                // the table.
                this.RecalculateGridIndexes();
                return this.gridColumnsCount;
            }
        }

        #endregion

        #region Rows

        public void AddRow(TableRow row)
        {
            this.Rows.Add(row);
        }

        /// <summary>
        /// Inserts after the given row a new row with one empty cell for each of its cells.
        /// </summary>
        public TableRow AddRowBelow(TableRow row)
        {
            // The row and each cell come from CreateShallowCopy. Each new cell gets a single empty
            // paragraph as its content.
            TableRow newRow = (TableRow)row.CreateShallowCopy();
            foreach (TableCell cell in row.Cells)
            {
                TableCell newCell = (TableCell)cell.CreateShallowCopy();
                // ColumnSpan is copied so that the new row covers the same columns as the given
                // row's own cells.
                newCell.ColumnSpan = cell.ColumnSpan;
                newCell.Blocks.Add(new Paragraph());
                newRow.Cells.Add(newCell);
            }

            // Inserting raises the collection's change event, which drops the border grid and
            // invalidates layout.
            this.Rows.AddAfter(row, newRow);
            return newRow;
        }

        /// <summary>
        /// The cells that cover the given row: its own ones and the row-spanning cells of the rows above.
        /// </summary>
        public List<TableCell> GetCellsIntersectingWithRow(TableRow row)
        {
            // The indexes are refreshed first, because both the row's GridRowIndex and the cell
            // indexes read below would otherwise be stale.
            this.RecalculateGridIndexes();
            int index = row.GridRowIndex;
            List<TableCell> result = new List<TableCell>();
            foreach (TableRow r in this.Rows)
            {
                // Rows come in grid order, so once a row starts below the target row, no later row
                // can reach it.
                if (r.GridRowIndex > index)
                {
                    break;
                }

                foreach (TableCell cell in r.Cells)
                {
                    // A cell covers the rows from its start row up to its start row plus RowSpan.
                    // For example, a cell at row 1 with RowSpan 2 matches index 2 (1 ≤ 2 and 3 >
                    // 2) but not index 3 (3 > 3 fails).
                    if (cell.GridRowIndex <= index && cell.GridRowIndex + cell.RowSpan > index)
                    {
                        result.Add(cell);
                    }
                }
            }

            // Sorting by grid column makes the result read left to right, with spanning cells from
            // rows above in their own places.
            return result.OrderBy(c => c.GridColumnIndex).ToList();
        }

        /// <summary>
        /// Limits each cell's spans to what the table holds: a row span at most reaches the last row.
        /// </summary>
        internal void FixTableCellRowAndColumnSpanMaxValue()
        {
            int rowsCount = this.Rows.Count;
            int rowIndex = 0;
            foreach (TableRow row in this.Rows)
            {
                foreach (TableCell cell in row.Cells)
                {
                    // Example: with 4 rows, a cell in the row at index 2 with RowSpan 5 can reach
                    // only 4 − 2 = 2 rows, so its RowSpan becomes 2.
                    if (cell.RowSpan > rowsCount - rowIndex)
                    {
                        cell.RowSpan = Math.Max(1, rowsCount - rowIndex);
                    }
                }

                rowIndex++;
            }
        }

        #endregion

        #region Grid

        /// <summary>
        /// Gives every row and cell its place in the table grid, skipping the columns that row-spanning cells from
        /// the rows above take.
        /// </summary>
        internal void RecalculateGridIndexes()
        {
            // For each grid column, this list holds the first row index at which the column is
            // free again. Columns not yet reached are missing from the list.
            List<int> occupiedUntilRow = new List<int>();
            int rowIndex = 0;
            int columnsCount = 0;
            foreach (TableRow row in this.Rows)
            {
                row.GridRowIndex = rowIndex;
                int column = 0;
                foreach (TableCell cell in row.Cells)
                {
                    // Skips the columns that a cell from an earlier row still holds. Example: in
                    // row 0, cell A (RowSpan 2) sets column 0 to 2 and cell B sets column 1 to 1.
                    // In row 1, the first cell skips column 0 (2 > 1) and lands in column 1 (1 > 1
                    // fails).
                    while (column < occupiedUntilRow.Count && occupiedUntilRow[column] > rowIndex)
                    {
                        column++;
                    }

                    cell.GridRowIndex = rowIndex;
                    cell.GridColumnIndex = column;
                    for (int c = column; c < column + cell.ColumnSpan; c++)
                    {
                        // The list grows as cells reach new columns, and new entries start at 0,
                        // meaning free.
                        while (occupiedUntilRow.Count <= c)
                        {
                            occupiedUntilRow.Add(0);
                        }

                        // A cell with RowSpan 1 marks its columns as free from the next row on.
                        occupiedUntilRow[c] = rowIndex + cell.RowSpan;
                    }

                    column += cell.ColumnSpan;
                }

                // After its last cell, column is where that row's cells end; the largest such end
                // over all rows is kept.
                columnsCount = Math.Max(columnsCount, column);
                rowIndex++;
            }

            // occupiedUntilRow has one entry per column any cell reached, so the maximum of the
            // two counts is the widest column reach in the table.
            this.gridColumnsCount = Math.Max(columnsCount, occupiedUntilRow.Count);
        }

        /// <summary>
        /// Makes the grid hold one column for each grid column the cells use and one row for each table row.
        /// </summary>
        internal void EnsureProperTableGridColumnsCount()
        {
            // Run after RecalculateGridIndexes, since gridColumnsCount is read as it stands.
            while (this.Grid.Columns.Count < this.gridColumnsCount)
            {
                TableGridColumn column = new TableGridColumn();
                TableGridColumnWidthsSerializationInfo widths = this.GridColumnWidthsSerializationInfo;
                if (widths != null && this.Grid.Columns.Count < widths.Count)
                {
                    // Each new column takes the stored width at its own index; columns past the
                    // stored list keep the default preferred width.
                    column.PreferredWidth = widths[this.Grid.Columns.Count];
                }

                this.Grid.Columns.Add(column);
            }

            // Extra columns are removed from the end, so the leading columns keep their widths.
            while (this.Grid.Columns.Count > this.gridColumnsCount)
            {
                this.Grid.Columns.RemoveLast();
            }

            // The grid holds exactly one row for each table row, added or removed at the end.
            while (this.Grid.Rows.Count < this.Rows.Count)
            {
                this.Grid.Rows.Add(new TableGridRow());
            }

            while (this.Grid.Rows.Count > this.Rows.Count)
            {
                this.Grid.Rows.Remove(this.Grid.Rows[this.Grid.Rows.Count - 1]);
            }

            // Every column, old or new, has its min and max widths reset before the next measure.
            foreach (TableGridColumn column in this.Grid.Columns)
            {
                column.ResetColumnMinMaxWidths();
            }
        }

        /// <summary>
        /// Works out the column widths for the given width.
        /// </summary>
        internal void RecalculateTableGrid(float availableWidth)
        {
            // The column widths come from TableGridMeasurer.MeasureAutoFit for the given width.
            TableGridMeasurer.MeasureAutoFit(this, availableWidth);
        }

        /// <summary>
        /// Sets each grid row's height from the measured cells of the given table box: the tallest cell that spans
        /// one row decides, and a cell spanning several rows makes its last row taller if the rows are too short.
        /// </summary>
        internal void RecalculateRowHeights(TableLayoutBox tableBox, bool wholeTable)
        {
            // Both calls must come first, because Grid.Rows is indexed by GridRowIndex below.
            this.RecalculateGridIndexes();
            this.EnsureProperTableGridColumnsCount();
            // When wholeTable is false, the existing heights are kept and can only grow, because
            // of the Math.Max below.
            if (wholeTable)
            {
                foreach (TableGridRow gridRow in this.Grid.Rows)
                {
                    gridRow.Height = 0;
                }
            }

            List<TableCellLayoutBox> spanning = new List<TableCellLayoutBox>();
            foreach (TableRowLayoutBox rowBox in tableBox.ChildLayoutBoxes)
            {
                // Slices of rows split across pages are skipped; only whole rows decide heights.
                if (rowBox.IsSlice)
                {
                    continue;
                }

                int rowIndex = rowBox.AssociatedTableRow.GridRowIndex;
                // The row's own Height acts as the minimum, and cells that span one row can only
                // raise it.
                float height = (float)rowBox.AssociatedTableRow.Height;
                foreach (TableCellLayoutBox cellBox in rowBox.ChildLayoutBoxes)
                {
                    // Row-spanning cells are held back until every single-row height is known, so
                    // their shortfall is measured against final row heights.
                    if (cellBox.AssociatedTableCell.HasRowSpan)
                    {
                        spanning.Add(cellBox);
                    }
                    else
                    {
                        height = Math.Max(height, cellBox.DesiredSize.Height);
                    }
                }

                // Takes the maximum with the stored value, so a row is never made shorter here.
                this.Grid.Rows[rowIndex].Height = Math.Max(this.Grid.Rows[rowIndex].Height, height);
            }

            foreach (TableCellLayoutBox cellBox in spanning)
            {
                TableCell cell = cellBox.AssociatedTableCell;
                // The last row is clamped to the grid, so a span reaching past the table ends at
                // the grid's last row.
                int last = Math.Min(cell.GridRowIndex + cell.RowSpan, this.Grid.Rows.Count) - 1;
                // Example: a cell spans rows of 20 and 30 with spacing 2, which gives 52. A
                // desired height of 70 leaves 18 missing, so the last row grows to 48.
                float missing = cellBox.DesiredSize.Height - this.CalculateCellHeight(cell.GridRowIndex, cell.RowSpan);
                if (missing > 0 && last >= 0)
                {
                    // Spanning cells are handled in list order, and a later cell sees the heights
                    // that earlier cells have already raised.
                    this.Grid.Rows[last].Height += missing;
                }
            }
        }

        /// <summary>
        /// The height of a cell starting in the given grid row and spanning the given number of rows, with the
        /// spacing between those rows.
        /// </summary>
        internal float CalculateCellHeight(int rowIndex, int rowSpan)
        {
            float height = 0;
            // Rows past the grid are ignored. Math.Max keeps the spacing term at 0 when the range
            // is empty. Example: heights 10 and 15 with spacing 3 and span 2 give 25 + 3 = 28.
            int end = Math.Min(rowIndex + rowSpan, this.Grid.Rows.Count);
            for (int i = rowIndex; i < end; i++)
            {
                height += this.Grid.Rows[i].Height;
            }

            return height + (float)(this.CellSpacing * Math.Max(0, end - rowIndex - 1));
        }

        /// <summary>
        /// The width of a cell starting in the given grid column and spanning the given number of columns, with the
        /// spacing between those columns.
        /// </summary>
        internal float CalculateCellWidth(int columnIndex, int columnSpan)
        {
            float width = 0;
            // This matches CalculateCellHeight but for columns: widths of the spanned columns plus
            // one spacing between each pair.
            int end = Math.Min(columnIndex + columnSpan, this.Grid.Columns.Count);
            for (int i = columnIndex; i < end; i++)
            {
                width += this.Grid.Columns[i].Width;
            }

            return width + (float)(this.CellSpacing * Math.Max(0, end - columnIndex - 1));
        }

        /// <summary>
        /// Rows split by a page break whose rest is laid out on the next page.
        /// </summary>
        internal List<TableRowLayoutBox> TableRowSlicesFromPreviousPage
        {
            get { return this.tableRowSlicesFromPreviousPage; }
        }

        /// <summary>
        /// The resolved borders of every cell edge; built on demand and kept until the table changes.
        /// </summary>
        internal TableBorderGrid GetTableBorderGrid(bool recalculate)
        {
            // Passing true forces a rebuild even when a cached grid exists.
            if (this.tableBorderGrid == null || recalculate)
            {
                // The TableBorderGrid constructor reads the cell grid indexes, Rows.Count and
                // Grid.Columns.Count, so these two calls bring them up to date first.
                this.RecalculateGridIndexes();
                this.EnsureProperTableGridColumnsCount();
                this.tableBorderGrid = new TableBorderGrid(this);
            }

            return this.tableBorderGrid;
        }

        internal void InvalidateTableBorderGrid()
        {
            this.tableBorderGrid = null;
        }

        internal event EventHandler MeasureInvalidated;

        internal override void OnInvalidateMeasure()
        {
            base.OnInvalidateMeasure();
            // The event is raised only after the base class has invalidated the measure.
            if (this.MeasureInvalidated != null)
            {
                this.MeasureInvalidated(this, EventArgs.Empty);
            }
        }

        #endregion

        #region Property definitions

        /// <summary>
        /// Each definition gives a property name, whether a change affects measure or arrange, the
        /// backing field in TableProperties, and a default. Sizes, borders, indent, layout mode and
        /// direction are marked AffectsMeasure; colours, alignment, banding and look are marked
        /// AffectsArrange.
        /// </summary>
        public static readonly StylePropertyDefinition<TableWidthUnit, TableProperties> PreferredWidthProperty =
            new StylePropertyDefinition<TableWidthUnit, TableProperties>("PreferredWidth", StylePropertyOptions.AffectsMeasure, p => p.preferredWidthProperty, new TableWidthUnit(TableWidthUnitType.Auto));

        public static readonly StylePropertyDefinition<FlowDirection?, TableProperties> FlowDirectionProperty =
            new StylePropertyDefinition<FlowDirection?, TableProperties>("FlowDirection", StylePropertyOptions.AffectsMeasure, p => p.flowDirectionProperty, FlowDirection.LeftToRight);

        public static readonly StylePropertyDefinition<TableLayoutMode?, TableProperties> LayoutModeProperty =
            new StylePropertyDefinition<TableLayoutMode?, TableProperties>("LayoutMode", StylePropertyOptions.AffectsMeasure, p => p.layoutModeProperty, TableLayoutMode.AutoFit);

        public static readonly StylePropertyDefinition<TableBorders, TableProperties> BordersProperty =
            new StylePropertyDefinition<TableBorders, TableProperties>("Borders", StylePropertyOptions.AffectsMeasure, p => p.bordersProperty, DocumentDefaultSettings.DEFAULT_TABLE_BORDERS);

        public static readonly StylePropertyDefinition<Padding?, TableProperties> CellPaddingProperty =
            new StylePropertyDefinition<Padding?, TableProperties>("CellPadding", StylePropertyOptions.AffectsMeasure, p => p.cellPaddingProperty, DocumentDefaultSettings.DEFAULT_CELL_PADDING);

        public static readonly StylePropertyDefinition<double?, TableProperties> CellSpacingProperty =
            new StylePropertyDefinition<double?, TableProperties>("CellSpacing", StylePropertyOptions.AffectsMeasure, p => p.cellSpacingProperty, DocumentDefaultSettings.DEFAULT_CELL_SPACING);

        public static readonly StylePropertyDefinition<Color?, TableProperties> BackgroundProperty =
            new StylePropertyDefinition<Color?, TableProperties>("Background", StylePropertyOptions.AffectsArrange, p => p.backgroundProperty, Colors.Transparent);

        public static readonly StylePropertyDefinition<ThemeColorsEnum?, TableProperties> ThemeBackgroundProperty =
            new StylePropertyDefinition<ThemeColorsEnum?, TableProperties>("ThemeBackground", StylePropertyOptions.AffectsArrange, p => p.themeBackgroundProperty, ThemeColorsEnum.none);

        /// <summary>
        /// The theme fill shade and tint are strings with a null default, and this class exposes no
        /// wrapper property for them.
        /// </summary>
        public static readonly StylePropertyDefinition<string, TableProperties> ThemeFillShadeProperty =
            new StylePropertyDefinition<string, TableProperties>("ThemeFillShade", StylePropertyOptions.AffectsArrange, p => p.themeFillShadeProperty, null);

        public static readonly StylePropertyDefinition<string, TableProperties> ThemeFillTintProperty =
            new StylePropertyDefinition<string, TableProperties>("ThemeFillTint", StylePropertyOptions.AffectsArrange, p => p.themeFillTintProperty, null);

        public static readonly StylePropertyDefinition<double?, TableProperties> TableIndentProperty =
            new StylePropertyDefinition<double?, TableProperties>("TableIndent", StylePropertyOptions.AffectsMeasure, p => p.tableIndentProperty, 0d);

        public static readonly StylePropertyDefinition<RadHorizontalAlignment?, TableProperties> HorizontalAlignmentProperty =
            new StylePropertyDefinition<RadHorizontalAlignment?, TableProperties>("HorizontalAlignment", StylePropertyOptions.AffectsArrange, p => p.horizontalAlignmentProperty, RadHorizontalAlignment.Left);

        /// <summary>
        /// Both band sizes default to 1.
        /// </summary>
        public static readonly StylePropertyDefinition<int?, TableProperties> RowBandSizeProperty =
            new StylePropertyDefinition<int?, TableProperties>("RowBandSize", StylePropertyOptions.AffectsArrange, p => p.rowBandSizeProperty, 1);

        public static readonly StylePropertyDefinition<int?, TableProperties> ColumnBandSizeProperty =
            new StylePropertyDefinition<int?, TableProperties>("ColumnBandSize", StylePropertyOptions.AffectsArrange, p => p.columnBandSizeProperty, 1);

        public static readonly StylePropertyDefinition<TableLook, TableProperties> TableLookProperty =
            new StylePropertyDefinition<TableLook, TableProperties>("TableLook", StylePropertyOptions.AffectsArrange, p => p.tableLookProperty, null);

        #endregion
    }
}
