/*
 * Draws a small 5-by-5 preview of a table style inside a gallery item. The constructor fills a
 * flat list of 25 cell records with transparent colors. UpdateTableData then works out each cell's
 * background, font color, borders and margins from the style definition and table look, using a
 * borders calculator, and copies the results into those same records. PaintElement walks the list
 * row by row and draws each cell as a 12-by-8 block with a small font-color bar and filled border
 * strips. Style property changes and table look changes both trigger a recompute, and both
 * handlers are detached on disposal.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Telerik.WinControls.Paint;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model.Styles;
using SizeF = System.Drawing.SizeF;
using RectangleF = System.Drawing.RectangleF;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    /// <summary>
    /// A gallery item whose content is painted directly from the resolved cell data rather than
    /// taken from child elements.
    /// </summary>
    public class TableStyleGalleryItem : RadGalleryItem
    {
        /// <summary>
        /// Single borders thinner than 1.5 become 1-pixel preview lines, and borders of 1.5 or more
        /// become 2-pixel lines.
        /// </summary>
        private const double ThickBorderWidth = 1.5;
        /// <summary>
        /// Used as both the row count and the column count of the preview, so the preview always
        /// has 25 cells.
        /// </summary>
        private const int DefaultTableDimension = 5;
        /// <summary>
        /// With 5 columns the preview is 60 wide (5 × 12), and with 5 rows it is 40 tall (5 × 8).
        /// </summary>
        private const float CellWidth = 12f;
        private const float CellHeight = 8f;
        /// <summary>
        /// PaintElement wraps to a new line after this many cells, so it must equal the table
        /// dimension for rows to line up.
        /// </summary>
        private const int ColumnsCount = 5;

        /// <summary>
        /// The font-color bar is 7 by 1 and is inset 1 from the right edge and 2 from the bottom;
        /// for a cell at (0, 0) it lands at x = 12 - 1 - 7 = 4 and y = 8 - 2 - 1 = 5.
        /// </summary>
        private SizeF foreColorSize = new SizeF(7, 1);
        private SizeF foreColorOffset = new SizeF(1, 2);

        /// <summary>
        /// Row-major: the cell at row r and column c sits at index r * 5 + c, so row 2, column 3 is
        /// index 13.
        /// </summary>
        private List<CellData> tableData = new List<CellData>();

        /// <summary>
        /// Initial color of every cell until UpdateTableData fills in real values.
        /// </summary>
        private readonly System.Drawing.Color defaultColor = (System.Drawing.Color)Colors.Transparent;
        private readonly int tableDimension;
        /// <summary>
        /// Visual rows built once by InitializeTable with per-position borders.
        /// </summary>
        private readonly List<IVisualTableRow> rows;

        private TableStyleItemData tableStyle;
        private TableLook tableLook;

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.Margin = new System.Windows.Forms.Padding(5);
            this.AutoToolTip = true;
            // Enables painting of this element so the PaintElement override draws the preview.
            this.ShouldPaint = true;
        }

        public TableStyleGalleryItem(string text, TableStyleItemData style, TableLook look)
            : base(text)
        {
            // Set first because every later step sizes its loops and lists from it.
            this.tableDimension = DefaultTableDimension;
            this.rows = new List<IVisualTableRow>(this.tableDimension);

            this.tableStyle = style;
            this.tableLook = look;

            // The list must be filled before UpdateTableData, because that method copies into
            // existing entries by index instead of adding new ones.
            InitialzieTableData();
            UpdateTableData();

            // The style is dereferenced here without a null check, although UpdateTableData
            // tolerates a null tableStyle.
            style.StyleDefinition.StylePropertyChanged += this.StyleDefinition_StylePropertyChanged;
            look.TableLookChanged += this.look_TableLookChanged;

            // Builds the visual rows from the same look passed to the constructor.
            InitializeTable(style.StyleDefinition, this.TableLook);

            // Hides the base item's first child; the visible preview comes from PaintElement
            // instead.
            this.Children[0].Visibility = Telerik.WinControls.ElementVisibility.Hidden;
        }

        public TableStyleItemData StyleData
        {
            get { return this.tableStyle; }
        }

        public TableLook TableLook
        {
            get { return this.tableLook; }
        }

        public override string ToolTipText
        {
            get
            {
                // The style's display name takes precedence; the base tooltip is used only when
                // there is no style data.
                if (this.StyleData != null)
                    return this.StyleData.StyleDefinition.DisplayName;
                return base.ToolTipText;
            }
            set
            {
                base.ToolTipText = value;
            }
        }

        /// <summary>
        /// Builds 5 rows of 5 visual cells, giving each cell the borders of the conditional style
        /// for its position; when no borders are found, an empty TableCellBorders is used so no
        /// cell holds null.
        /// </summary>
        private void InitializeTable(StyleDefinition style, TableLook tableLook)
        {
            for (int i = 0; i < this.tableDimension; i++)
            {
                GalleryItemVisualTableRow row = new GalleryItemVisualTableRow(this.tableDimension);

                for (int j = 0; j < this.tableDimension; j++)
                {
                    TableCellBorders borders = StyleDefinition.GetTableCellBordersFromProperConditionalTableStyleDefinition(
                        style, tableLook, TableCell.BordersProperty, i, j, this.tableDimension, tableDimension);

                    if (borders == null)
                    {
                        borders = new TableCellBorders();
                    }

                    GalleryItemVisualTableCell cell = new GalleryItemVisualTableCell(i, j, borders);
                    row.AddCell(cell);
                }

                this.rows.Add(row);
            }
        }

        private void InitialzieTableData()
        {
            this.tableData = new List<CellData>();

            int tableSize = this.tableDimension * this.tableDimension;

            for (int index = 0; index < tableSize; index++)
            {
                tableData.Add(new CellData(this.defaultColor, this.defaultColor));
            }
        }

        /// <summary>
        /// Each call creates a new visual table and border calculator, resolves shared borders,
        /// then overwrites all 25 records in place. Callers holding a CellData instance therefore
        /// see the update.
        /// </summary>
        internal void UpdateTableData()
        {
            if (this.tableData != null && tableStyle != null)
            {
                GalleryItemVisualTable visualTable = new GalleryItemVisualTable(this.tableStyle.StyleDefinition, this.tableLook);
                GalleryItemBordersCalculator calculator = new GalleryItemBordersCalculator(visualTable);
                calculator.RecalculateBorders();

                for (int i = 0; i < this.tableDimension; i++)
                {
                    for (int j = 0; j < this.tableDimension; j++)
                    {
                        CellData cellData = this.GetCellData(i, j, calculator);
                        int index = i * this.tableDimension + j;
                        // CopyPropertiesFrom keeps the same CellData objects in the list rather
                        // than replacing them.
                        this.tableData[index].CopyPropertiesFrom(cellData);
                    }
                }
            }
        }

        /// <summary>
        /// Combines the five per-cell lookups into one record, converting the document colors and
        /// thicknesses to System.Drawing and WinForms types.
        /// </summary>
        private CellData GetCellData(int row, int col, GalleryItemBordersCalculator bordersCalculator)
        {
            Telerik.WinControls.RichTextEditor.UI.Color backgroundColor = this.GetCellBackgroundColor(row, col);
            Telerik.WinControls.RichTextEditor.UI.Color foreColor = this.GetCellForeColor(row, col);
            TableGalleryItemBorders borders = this.GetCellBorders(row, col, bordersCalculator);
            Thickness rightMargin = this.GetCellRightBorderMargin(row, col, borders, bordersCalculator);
            Thickness bottomMargin = this.GetCellBottomBorderMargin(row, col, borders, bordersCalculator);

            return new CellData((System.Drawing.Color)backgroundColor, (System.Drawing.Color)foreColor, borders,
                (System.Windows.Forms.Padding)rightMargin, (System.Windows.Forms.Padding)bottomMargin);
        }

        /// <summary>
        /// Falls back to the whole style definition when no conditional style applies to this row
        /// and column.
        /// </summary>
        private Telerik.WinControls.RichTextEditor.UI.Color GetCellForeColor(int row, int col)
        {
            StyleDefinition definition = this.GetProperStyleDefinition(Span.ForeColorProperty, row, col);
            return definition.SpanProperties.ForeColor;
        }

        /// <summary>
        /// Priority order: a conditional style for this position, then the style's own cell
        /// background, then the table background. Equality with the property default is treated as
        /// not set.
        /// </summary>
        private Telerik.WinControls.RichTextEditor.UI.Color GetCellBackgroundColor(int row, int col)
        {
            StyleDefinition definition = this.GetProperConditionalStyleDefinition(TableCell.BackgroundProperty, row, col);
            if (definition != null && definition.TableCellProperties.Background != TableCell.BackgroundProperty.DefaultValue)
            {
                return definition.TableCellProperties.Background;
            }

            if (this.tableStyle.StyleDefinition.TableCellProperties.Background != TableCell.BackgroundProperty.DefaultValue)
            {
                return this.tableStyle.StyleDefinition.TableCellProperties.Background;
            }

            return this.tableStyle.StyleDefinition.TableProperties.Background;
        }

        /// <summary>
        /// Every cell gets a left and a top border. Only cells in the last column get a right
        /// border, and only cells in the last row get a bottom border; inner shared edges are drawn
        /// by the neighbouring cell's left or top. The calculator's arrays have one extra column
        /// and one extra row for the outer edges, so these are read at col + 1 and row + 1.
        /// </summary>
        private TableGalleryItemBorders GetCellBorders(int row, int col, GalleryItemBordersCalculator bordersCalculator)
        {
            var left = this.CalculateGalleryItemBorder(bordersCalculator.VerticalBorders[row, col].Border);
            var top = this.CalculateGalleryItemBorder(bordersCalculator.HorisontalBorders[row, col].Border);
            Border right = null;
            Border bottom = null;

            if (col == this.tableDimension - 1)
            {
                right = this.CalculateGalleryItemBorder(bordersCalculator.VerticalBorders[row, col + 1].Border);
            }

            if (row == this.tableDimension - 1)
            {
                bottom = this.CalculateGalleryItemBorder(bordersCalculator.HorisontalBorders[row + 1, col].Border);
            }

            TableGalleryItemBorders borders = new TableGalleryItemBorders(left, top, right, bottom);
            return borders;
        }

        /// <summary>
        /// A last-column cell gets a negative right margin equal to its right border thickness. Any
        /// cell above the last row gets a negative bottom margin equal to the next row's top
        /// thickness; for example, a 1-pixel top border below gives Bottom = -1.
        /// </summary>
        private Thickness GetCellRightBorderMargin(int row, int col, TableGalleryItemBorders borders, GalleryItemBordersCalculator calc)
        {
            Thickness margin = new Thickness(0, 0, 0, 0);

            if (col == this.tableDimension - 1)
            {
                margin.Right = -borders.Right.Thickness;
            }

            if (row < this.tableDimension - 1)
            {
                TableGalleryItemBorders nextRowBorders = this.GetCellBorders(row + 1, col, calc);
                margin.Bottom = -nextRowBorders.Top.Thickness;
            }

            return margin;
        }

        /// <summary>
        /// A last-row cell gets a negative bottom margin from its bottom border. Cells before the
        /// last column take a negative right margin from the next column's left border, and the
        /// bottom-right cell uses its own right border instead.
        /// </summary>
        private Thickness GetCellBottomBorderMargin(int row, int col, TableGalleryItemBorders borders, GalleryItemBordersCalculator calc)
        {
            Thickness margin = new Thickness(0, 0, 0, 0);
            if (row == this.tableDimension - 1)
            {
                margin.Bottom = -borders.Bottom.Thickness;
            }

            if (col < this.tableDimension - 1)
            {
                var nextColumnBorders = this.GetCellBorders(row, col + 1, calc);
                margin.Right = -nextColumnBorders.Left.Thickness;
            }
            else if (row == this.tableDimension - 1)
            {
                // last cell
                margin.Right = -borders.Right.Thickness;
            }
            return margin;
        }

        private StyleDefinition GetProperConditionalStyleDefinition(IStylePropertyDefinition styleProperty, int row, int col)
        {
            StyleDefinition definition = StyleDefinition.GetProperConditionalTableStyleDefinition(
                this.tableStyle.StyleDefinition, this.tableLook, styleProperty, row, col, this.tableDimension, this.tableDimension);

            return definition;
        }

        /// <summary>
        /// Unlike GetProperConditionalStyleDefinition, never returns null, because it falls back to
        /// the table style itself.
        /// </summary>
        private StyleDefinition GetProperStyleDefinition(IStylePropertyDefinition styleProperty, int row, int col)
        {
            StyleDefinition definition = this.GetProperConditionalStyleDefinition(styleProperty, row, col);
            if (definition != null)
            {
                return definition;
            }

            return this.tableStyle.StyleDefinition;
        }

        /// <summary>
        /// Maps a document border to a preview width. None gives 0. Single gives 1 for a thickness
        /// between 0 and 1.5, 2 for 1.5 or more, and 0 for zero or less. Any other style gives 2.
        /// For example, Single at 0.75 gives 1 and Double gives 2. Style and color are kept.
        /// </summary>
        private Border CalculateGalleryItemBorder(Border border)
        {
            float width = 0;

            if (border.Style != BorderStyle.None)
            {
                if (border.Style == BorderStyle.Single)
                {
                    if (border.Thickness > 0 && border.Thickness < ThickBorderWidth)
                    {
                        width = 1;
                    }
                    else if (border.Thickness >= ThickBorderWidth)
                    {
                        width = 2;
                    }
                }
                else
                {
                    width = 2;
                }
            }

            Border result = new Border(width, border.Style, border.Color);
            return result;
        }

        protected override void PaintElement(Telerik.WinControls.Paint.IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);

            int columnIndex = 0;
            int lineIndex = 0;
            foreach (CellData cellData in tableData)
            {
                this.DrawCell(cellData, columnIndex * CellWidth,
                    lineIndex * CellHeight, graphics);
                columnIndex++;
                if (columnIndex == ColumnsCount)
                {
                    lineIndex++;
                    columnIndex = 0;
                }
            }
        }

        /// <summary>
        /// Drawing order matters: background first, then the font-color bar, then the borders over
        /// both, so the border strips stay visible. The smoothing mode is restored afterwards.
        /// </summary>
        private void DrawCell(CellData cellData, float x, float y, IGraphics graphics)
        {
            graphics.ChangeSmoothingMode(System.Drawing.Drawing2D.SmoothingMode.HighQuality);

            // background
            graphics.FillRectangle(new RectangleF(x, y, CellWidth, CellHeight), cellData.Background);
            // font
            graphics.FillRectangle(new RectangleF(x + CellWidth - this.foreColorOffset.Width - this.foreColorSize.Width, y + CellHeight - this.foreColorOffset.Height - this.foreColorSize.Height,
                this.foreColorSize.Width, this.foreColorSize.Height), cellData.ForeColor);

            //borders
            if (cellData.Borders.Top != null)
            {
                // Each border is a filled strip whose depth equals the preview width of 0, 1 or 2
                // pixels.
                graphics.FillRectangle(new RectangleF(x, y, CellWidth, cellData.Borders.Top.Thickness), (System.Drawing.Color)cellData.Borders.Top.Color);
            }

            if (cellData.Borders.Left != null)
            {
                graphics.FillRectangle(new RectangleF(x, y, cellData.Borders.Left.Thickness, CellHeight), (System.Drawing.Color)cellData.Borders.Left.Color);
            }

            if (cellData.Borders.Right != null)
            {
                // The right strip is placed flush with the cell's right edge by subtracting its
                // thickness from the width.
                graphics.FillRectangle(new RectangleF(x + CellWidth - cellData.Borders.Right.Thickness, y, cellData.Borders.Right.Thickness, CellHeight), (System.Drawing.Color)cellData.Borders.Right.Color);
            }

            if (cellData.Borders.Bottom != null)
            {
                // The bottom strip is placed flush with the cell's bottom edge in the same way.
                graphics.FillRectangle(new RectangleF(x, y + CellHeight - cellData.Borders.Bottom.Thickness, CellWidth, cellData.Borders.Bottom.Thickness), (System.Drawing.Color)cellData.Borders.Bottom.Color);
            }

            graphics.RestoreSmoothingMode();
        }

        /// <summary>
        /// Only changes to these five properties affect the preview; any other style property
        /// change is ignored.
        /// </summary>
        private void StyleDefinition_StylePropertyChanged(object sender, Telerik.WinForms.Documents.Model.Styles.StylePropertyChangeEventArgs args)
        {
            if (args.PropertyDefinition == Table.BackgroundProperty ||
                args.PropertyDefinition == Table.BordersProperty ||
                args.PropertyDefinition == Span.ForeColorProperty ||
                args.PropertyDefinition == TableCell.BackgroundProperty ||
                args.PropertyDefinition == TableCell.BordersProperty)
            {
                this.UpdateTableData();
            }
        }

        private void look_TableLookChanged(object sender, EventArgs e)
        {
            this.UpdateTableData();
            // Repaints so the new look appears immediately after the data is recomputed.
            this.Invalidate();
        }

        protected override void DisposeManagedResources()
        {
            // Detaching both handlers stops the shared style definition and table look from
            // keeping references to this item.
            this.tableStyle.StyleDefinition.StylePropertyChanged -= this.StyleDefinition_StylePropertyChanged;
            this.tableLook.TableLookChanged -= this.look_TableLookChanged;
            base.DisposeManagedResources();
        }

        protected override Type ThemeEffectiveType
        {
            get
            {
                // Themes this item as a plain RadGalleryItem.
                return typeof(RadGalleryItem);
            }
        }

        protected override void OnParentChanged(RadElement previousParent)
        {
            base.OnParentChanged(previousParent);
        }
    }
}
