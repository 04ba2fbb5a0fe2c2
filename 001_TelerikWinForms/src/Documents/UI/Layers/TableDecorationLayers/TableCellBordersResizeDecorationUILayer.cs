/*
 * Lets the user resize table columns and rows by dragging thin thumbs placed on cell borders, and
 * applies the result through the document editor. On each viewport update,
 * UpdateUIViewPortOverride takes thumbs from the object pool, wires them to the column or row drag
 * handlers, places them on cell edges, and then builds a dashed guide line. A drag runs in three
 * steps that share state on the thumb. DragStarted records the limits and start values, DragDelta
 * moves the thumb and the guide line within those limits, and DragCompleted turns the distance
 * moved into new widths or a new height. ResetPooledElementProperties unhooks every handler when a
 * thumb goes back to the pool.
 */
namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers
{
    using System;
    using System.ComponentModel;
    using System.Linq;
    using Telerik.WinControls;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.History;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.UI;
    using Telerik.WinForms.RichTextEditor;

    [Obsolete("Use TableRowBordersResizeLayer and TableColumnBordersResizeLayer instead.")]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class TableCellBordersResizeDecorationUILayer : PooledDecorationUILayerBase
    {
        #region Fields

        /// <summary>
        /// The smallest distance by which a row's bottom thumb must stay below the top of that row.
        /// </summary>
        private const double ROW_MIN_HEIGHT = 20;

        /// <summary>
        /// Dashed guide line shown during a drag; CreateMarkLine replaces it on every update, and
        /// the handlers draw on the one built last.
        /// </summary>
        private Line markLine;
        /// <summary>
        /// Viewport top and bottom, used as the ends of the vertical guide line during column
        /// drags; the two X fields play the same role for row drags.
        /// </summary>
        private double horizontalResizeY1;
        private double horizontalResizeY2;
        private double verticalResizeX1;
        private double verticalResizeX2;
        /// <summary>
        /// Stored on each update; it gives the read-only flag, the document used for permission
        /// checks and the editor that applies the resizes.
        /// </summary>
        private IDocumentEditorPresenterContainer presenterContainer;

        #endregion

        #region Constructors

        public TableCellBordersResizeDecorationUILayer(ObjectPool objPool) : base(objPool)
        {
        }

        #endregion

        #region Properties

        public override string Name
        {
            get
            {
                return DefaultUILayers.TableCellBordersResizeLayer;
            }
        }

        #endregion

        /// <summary>
        /// Prepares a column drag. It shows the vertical guide at the thumb, then stores on the
        /// thumb the allowed range for its left position, the column left of the border, the widths
        /// of that column and the next one, and a zero accumulated delta.
        /// </summary>
        private void columnResizeThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;
            if (thumb != null)
            {
                double canvasLeft = (double)(thumb.GetValue(Telerik.WinControls.RichTextEditor.UI.Canvas.LeftProperty));
                this.markLine.X1 = this.markLine.X2 = canvasLeft;
                this.markLine.Y1 = horizontalResizeY1;
                this.markLine.Y2 = horizontalResizeY2;
                this.markLine.Visibility = ElementVisibility.Visible;
            }

            RectangleF boundingRectangle = thumb.CellBox.BoundingRectangle;
            TableCell tableCell = thumb.CellBox.AssociatedTableCell;
            int leftGridColumnIndex = tableCell.GridColumnIndex;
            int rightGridColumnIndex = leftGridColumnIndex + tableCell.ColumnSpan - 1;
            // Sums the widths of every spanned column except the last, so Left plus this sum is
            // the left edge of the last spanned column; for GridColumnIndex 1 and ColumnSpan 3 it
            // adds columns 1 and 2, and rightGridColumnIndex is 3.
            double tableHorizontalOffset = 0;
            for (int i = leftGridColumnIndex; i < rightGridColumnIndex; ++i)
            {
                tableHorizontalOffset += tableCell.Row.Table.Grid.Columns[i].Width;
            }
            // A left-border thumb has no lower bound, while a right-border thumb may not pass left
            // of its own last spanned column or left of the padding limit from
            // CalculateMinCanvasLeft.
            double minCanvasLeft;
            if (thumb.IsLeftBorder)
            {
                minCanvasLeft = double.MinValue;
            }
            else
            {
                minCanvasLeft = Math.Max(boundingRectangle.Left + tableHorizontalOffset,  // position of thumb
                                         this.CalculateMinCanvasLeft(tableCell));         // considering max padding
            }
            double maxCanvasLeft;
            // A next column exists only if this is not the last grid column; otherwise a right
            // border can move right without limit.
            if (rightGridColumnIndex + 1 < tableCell.Row.Table.Grid.Columns.Count)
            {
                // The right border may go at most to the right edge of the next grid column, and
                // no further than the padding limit of the cells that start there.
                maxCanvasLeft = Math.Min(boundingRectangle.Left + boundingRectangle.Width + tableCell.Row.Table.Grid.Columns[rightGridColumnIndex + 1].Width,  // position of thumb
                                         this.CalculateMaxCanvasLeft(tableCell));       // considering potential spans
            }
            else
            {
                maxCanvasLeft = double.MaxValue;
            }
            if (thumb.IsLeftBorder)
            {
                // A left-border thumb, also one of a cell that reaches the last grid column, is
                // capped at the cell's right edge minus its padding, and then resizes column 0.
                maxCanvasLeft = boundingRectangle.Left + boundingRectangle.Width - tableCell.Padding.Horizontal;
                rightGridColumnIndex = 0; // In order to resize first column (instead of the column to the left).
            }
            
            thumb.MinCanvasLeft = minCanvasLeft;
            thumb.MaxCanvasLeft = maxCanvasLeft;
            // From here on, the column left of the border, or column 0 for a left-border thumb, is
            // the column whose width changes.
            thumb.LeftColumnIndex = rightGridColumnIndex;
            thumb.StartDragValue = Telerik.WinControls.RichTextEditor.UI.Canvas.GetLeft(thumb);
            thumb.ResizeThumbDrag = Telerik.WinControls.RichTextEditor.UI.Canvas.GetLeft(thumb);
            thumb.LeftColumnWidth = tableCell.Row.Table.Grid.Columns[rightGridColumnIndex].Width;
            thumb.AccumulatedDelta = 0;
            // RightColumnWidth is set only when another column follows this one.
            if (rightGridColumnIndex < tableCell.Row.Table.Grid.Columns.Count - 1)
            {
                thumb.RightColumnWidth = tableCell.Row.Table.Grid.Columns[rightGridColumnIndex + 1].Width;
            }
        }

        /// <summary>
        /// Prepares a row drag: it shows the horizontal guide at the thumb and records the top of
        /// the row's first layout box as the thumb's lower bound.
        /// </summary>
        private void rowResizeThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;
            if (thumb != null)
            {
                this.markLine.X1 = this.verticalResizeX1;
                this.markLine.X2 = this.verticalResizeX2;
                double canvasLeft = (double)(thumb.GetValue(Telerik.WinControls.RichTextEditor.UI.Canvas.TopProperty));
                this.markLine.Y1 = this.markLine.Y2 = canvasLeft;
                this.markLine.Visibility = ElementVisibility.Visible;
            }

            TableRow row = thumb.CellBox.AssociatedTableCell.Row;
            RectangleF boundingRect = row.FirstLayoutBox.ControlBoundingRectangle;
            double minCanvasTop = boundingRect.Top;
            thumb.MinCanvasTop = minCanvasTop;
            thumb.StartDragValue = Telerik.WinControls.RichTextEditor.UI.Canvas.GetTop(thumb);
            thumb.ResizeThumbDrag = Telerik.WinControls.RichTextEditor.UI.Canvas.GetTop(thumb);
            thumb.AccumulatedDelta = 0;
        }

        /// <summary>
        /// Moves the thumb by the total horizontal change since the drag began and keeps it at
        /// least DefaultCellMinMaxWidths.MinWidth inside both limits. With StartDragValue 300 and
        /// changes of -20 and -15, the requested position is 265, raised to MinCanvasLeft plus
        /// MinWidth if that is larger.
        /// </summary>
        private void columnResizeThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;
            thumb.AccumulatedDelta += (float)e.HorizontalChange;
            double newCanvasLeft = thumb.StartDragValue + thumb.AccumulatedDelta;
            newCanvasLeft = Math.Max(thumb.MinCanvasLeft + TableGridMeasurer.DefaultCellMinMaxWidths.MinWidth, newCanvasLeft);
            newCanvasLeft = Math.Min(newCanvasLeft, thumb.MaxCanvasLeft - TableGridMeasurer.DefaultCellMinMaxWidths.MinWidth);
            thumb.SetValue(Telerik.WinControls.RichTextEditor.UI.Canvas.LeftProperty, newCanvasLeft);
            thumb.ResizeThumbDrag = newCanvasLeft;
            this.markLine.X1 = this.markLine.X2 = thumb.ResizeThumbDrag;
        }

        /// <summary>
        /// Moves the thumb by the total vertical change, keeping it at least ROW_MIN_HEIGHT below
        /// the row's top; with the row top at 200 the thumb stops at 220. Nothing limits it from
        /// below.
        /// </summary>
        private void rowResizeThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;
            thumb.AccumulatedDelta += (float)e.VerticalChange;

            double newCanvasTop = thumb.StartDragValue + thumb.AccumulatedDelta;
            newCanvasTop = Math.Max( thumb.MinCanvasTop + ROW_MIN_HEIGHT, newCanvasTop);

            thumb.SetValue(Telerik.WinControls.RichTextEditor.UI.Canvas.TopProperty, newCanvasTop);
            thumb.ResizeThumbDrag = newCanvasTop;
            this.markLine.Y1 = this.markLine.Y2 = thumb.ResizeThumbDrag;
        }

        /// <summary>
        /// Offset is start minus end, so dragging a right border from 300 to 320 gives -20, and a
        /// left column of 100 with a right column of 80 become 120 and 60. For a left-border thumb
        /// the sign is flipped, so moving it right by 20 shrinks column 0 by 20.
        /// </summary>
        private void columnResizeThumb_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;
            this.markLine.Visibility = ElementVisibility.Collapsed;
            double horizontalOffset = thumb.StartDragValue - thumb.ResizeThumbDrag;
            if (thumb.IsLeftBorder)
            {
                horizontalOffset = -horizontalOffset;
            }

            float firstColWidth = thumb.LeftColumnWidth - float.Parse(horizontalOffset.ToString());
            float secondColWidth = thumb.RightColumnWidth + float.Parse(horizontalOffset.ToString());
            Table table = thumb.CellBox.AssociatedTableCell.Row.Table;
            // Only one column is resized when the border is the table's last one or a left border.
            int? secondColumnIndex = thumb.LeftColumnIndex + 1;
            if (secondColumnIndex >= table.Grid.Columns.Count || thumb.IsLeftBorder)
            {
                secondColumnIndex = null;
            }
            this.ResizeColumns(table, thumb.LeftColumnIndex, firstColWidth, secondColumnIndex, secondColWidth);
        }

        /// <summary>
        /// The new height is the row's control-space height minus the cell-spacing share and minus
        /// the offset, which is start minus end. A height of 40, spacing 4 on a middle row and a
        /// drag 10 down give 40 - (4 - 10) = 46; on the first or last row the share is 6, which
        /// gives 44.
        /// </summary>
        private void rowResizeThumb_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            ResizeThumb thumb = (ResizeThumb)sender;
            this.markLine.Visibility = ElementVisibility.Collapsed;

            double verticalOffset = thumb.StartDragValue - thumb.ResizeThumbDrag;

            TableRow row = thumb.CellBox.AssociatedTableCell.Row;
            double rowSpacingAdjustement = row.Table.CellSpacing;
            if (row.GridRowIndex == 0 || row.GridRowIndex == row.Table.Rows.Count - 1)
            {
                rowSpacingAdjustement *= 1.5; // spacing is divided by two between the rows and by two for the first/last rows
            }
            float initialRowHeight = row.FirstLayoutBox.ControlBoundingRectangle.Height;
            float newRowHeight = initialRowHeight - float.Parse((rowSpacingAdjustement + verticalOffset).ToString());
            this.ResizeRow(row, newRowHeight);
        }

        /// <summary>
        /// Takes a pooled thumb that is 5 wide and as tall as the cell box, hooks up the column
        /// drag handlers, and places it on the box's left or right edge.
        /// </summary>
        private UIElement SetupHorizontalThumbPooledUIElement(TableCellLayoutBox cellBox, bool isLeftBorder)
        {
            RectangleF boundingRect = cellBox.ControlBoundingRectangle;
            double rowHeight = boundingRect.Height;
            var thumb = this.GetElementFromPool<ResizeThumb>();
            thumb.CellBox = cellBox;
            thumb.Height = rowHeight;
            thumb.Width = 5;
            thumb.CursorType = System.Windows.Forms.Cursors.SizeWE;
            thumb.DragStarted += this.columnResizeThumb_DragStarted;
            thumb.DragDelta += this.columnResizeThumb_DragDelta;
            thumb.DragCompleted += this.columnResizeThumb_DragCompleted;
            thumb.IsLeftBorder = isLeftBorder;

            if (isLeftBorder)
            {
                Telerik.WinControls.RichTextEditor.UI.Canvas.SetLeft(thumb, boundingRect.Left);
            }
            else
            {
                Telerik.WinControls.RichTextEditor.UI.Canvas.SetLeft(thumb, boundingRect.Left + boundingRect.Width);
            }

            Telerik.WinControls.RichTextEditor.UI.Canvas.SetTop(thumb, boundingRect.Top);

            return thumb;
        }

        /// <summary>
        /// Takes a pooled thumb that is 5 high and as wide as the cell box, hooks up the row drag
        /// handlers, and places it on the box's bottom edge.
        /// </summary>
        private UIElement SetupVerticalThumbPooledUIElement(TableCellLayoutBox cellBox)
        {
            RectangleF boundingRect = cellBox.ControlBoundingRectangle;
            double rowWidth = boundingRect.Width;
            var thumb = this.GetElementFromPool<ResizeThumb>();
            thumb.CellBox = cellBox;
            thumb.Height = 5;
            thumb.Width = rowWidth;
            thumb.CursorType = System.Windows.Forms.Cursors.SizeNS;
            thumb.DragStarted += this.rowResizeThumb_DragStarted;
            thumb.DragDelta += this.rowResizeThumb_DragDelta;
            thumb.DragCompleted += this.rowResizeThumb_DragCompleted;

            Telerik.WinControls.RichTextEditor.UI.Canvas.SetLeft(thumb, boundingRect.Left);
            Telerik.WinControls.RichTextEditor.UI.Canvas.SetTop(thumb, boundingRect.Top + boundingRect.Height);

            return thumb;
        }

        /// <summary>
        /// Both handler sets are removed because a pooled thumb may have served as a column thumb
        /// or a row thumb; without this, reuse would subscribe the same handler again and fire it
        /// twice.
        /// </summary>
        protected override void ResetPooledElementProperties(object element)
        {
            var thumb = (ResizeThumb)element;
            thumb.CellBox = null;
            thumb.Height = 0;

            thumb.DragStarted -= this.columnResizeThumb_DragStarted;
            thumb.DragDelta -= this.columnResizeThumb_DragDelta;
            thumb.DragCompleted -= this.columnResizeThumb_DragCompleted;

            thumb.DragStarted -= this.rowResizeThumb_DragStarted;
            thumb.DragDelta -= this.rowResizeThumb_DragDelta;
            thumb.DragCompleted -= this.rowResizeThumb_DragCompleted;

            thumb.IsLeftBorder = false;
            thumb.Width = 0;
            thumb.Height = 0;
            thumb.CursorType = System.Windows.Forms.Cursors.Arrow;
            thumb.IsHitTestVisible = true;

            Telerik.WinControls.RichTextEditor.UI.Canvas.SetLeft(thumb, 0);
            Telerik.WinControls.RichTextEditor.UI.Canvas.SetTop(thumb, 0);
        }

        #region UILayer implementation

        /// <summary>
        /// A read-only presenter returns here, before any thumb or guide line is added.
        /// </summary>
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            this.presenterContainer = context.Presenter.Owner;
            if (presenterContainer.IsReadOnly)
            {
                return;
            }

            foreach (TableLayoutBox tableBox in context.GetVisibleLayoutBoxes<TableLayoutBox>())
            {
                Table table = tableBox.AssociatedTable;
                // Right-to-left tables, tables the permission check rejects, and tables with a
                // fixed structure get no thumbs.
                if (table.FlowDirection != FlowDirection.RightToLeft &&
                    PermissionChecker.CanExecuteTableCommand(this.presenterContainer.Document, table) &&
                    !table.HasFixedStructure)
                {
                    var cellBoxes = from cell in table.EnumerateChildrenOfType<TableCell>()
                                    select cell.FirstLayoutBox;

                    // Every cell gets a right-border thumb and a bottom thumb; cells starting in
                    // grid column 0 also get a left-border thumb, which makes the table's left
                    // edge draggable.
                    foreach (TableCellLayoutBox cellBox in cellBoxes)
                    {
                        if (cellBox.AssociatedTableCell.GridColumnIndex == 0)
                        {
                            var leftThumb = this.SetupHorizontalThumbPooledUIElement(cellBox, true);
                            this.AddPooledDecorationElement(leftThumb);
                        }

                        var horizontalThumb = this.SetupHorizontalThumbPooledUIElement(cellBox, false);
                        this.AddPooledDecorationElement(horizontalThumb);

                        var verticalThumb = this.SetupVerticalThumbPooledUIElement(cellBox);
                        this.AddPooledDecorationElement(verticalThumb);
                    }
                }
            }

            // The guide line is built after the thumbs, and every drag handler relies on it.
            this.CreateMarkLine(context.ViewPort);
        }

        /// <summary>
        /// Builds a hidden dashed line and records the viewport edges that the drag handlers use as
        /// its fixed ends.
        /// </summary>
        private void CreateMarkLine(RectangleF viewPort)
        {
            this.markLine = new Line();
            this.markLine.Stroke = new System.Drawing.SolidBrush(Colors.Black);
            this.markLine.StrokeThickness = 1;
            this.markLine.Visibility = ElementVisibility.Collapsed;
            this.markLine.StrokeDashArray = new DoubleCollection() { 1, 1, 1, 1, 1, 3 };
            this.horizontalResizeY1 = viewPort.Top;
            this.horizontalResizeY2 = viewPort.Bottom;
            this.verticalResizeX1 = viewPort.Left;
            this.verticalResizeX2 = viewPort.Right;
            this.AddDecorationElement(this.markLine);
        }

        /// <summary>
        /// Takes the smallest value of "right edge minus horizontal padding" over every cell that
        /// starts in the column just after this cell. For two such cells with right edges 400 and
        /// 380 and padding 10, the limit is 370.
        /// </summary>
        private double CalculateMaxCanvasLeft(TableCell cell)
        {
            if (cell.GridColumnIndex + cell.ColumnSpan == cell.Row.Table.Grid.Columns.Count) // cell is in the last column
            {
                return double.MaxValue;
            }

            int rightmostColumnIndex = cell.GridColumnIndex + cell.ColumnSpan;
            double maxCanvasLeft = double.MaxValue;
            foreach (var row in cell.Row.Table.Rows)
            {
                foreach (var c in row.Cells)
                {
                    if (c.GridColumnIndex == rightmostColumnIndex)
                    {
                        double canvasLeft = c.FirstLayoutBox.BoundingRectangle.Left + c.FirstLayoutBox.BoundingRectangle.Width - c.Padding.Horizontal;
                        maxCanvasLeft = Math.Min(maxCanvasLeft, canvasLeft);
                    }
                }
            }

            return maxCanvasLeft;
        }

        /// <summary>
        /// Takes the largest value of "left edge plus horizontal padding" over this cell and every
        /// cell whose last spanned column is the same. With left edges 100 and 120 and padding 10,
        /// the limit is 130.
        /// </summary>
        private double CalculateMinCanvasLeft(TableCell cell)
        {
            int leftmostColumnIndex = cell.GridColumnIndex + cell.ColumnSpan - 1;
            double minCanvasLeft = cell.FirstLayoutBox.BoundingRectangle.Left + cell.Padding.Horizontal;
            foreach (var row in cell.Row.Table.Rows)
            {
                foreach (var c in row.Cells)
                {
                    if (c.GridColumnIndex + c.ColumnSpan - 1 == leftmostColumnIndex)
                    {
                        double canvasLeft = c.FirstLayoutBox.BoundingRectangle.Left + c.Padding.Horizontal;
                        minCanvasLeft = Math.Max(minCanvasLeft, canvasLeft);
                    }
                }
            }

            return minCanvasLeft;
        }

        /// <summary>
        /// A RadRichTextBox editor resizes one or two columns through its own methods. Any other
        /// editor gets one or two ResizeTableColumn calls inside an UndoGroupScope named by the
        /// localized command name, so that both changes are grouped under one undo entry.
        /// </summary>
        private void ResizeColumns(Table table, int firstColIndex, float firstColWidth, int? secondColIndex, float secondColWidth)
        {
            RadRichTextBox rtbTemp = this.presenterContainer.DocumentEditor as RadRichTextBox;
            if (rtbTemp != null)
            {
                if (!secondColIndex.HasValue)
                {
                    rtbTemp.ResizeTableColumn(table, firstColIndex, firstColWidth);
                    return;
                }

                rtbTemp.ResizeTableColumns(table, firstColIndex, firstColWidth, secondColIndex.Value, secondColWidth);
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(
                this.presenterContainer.Document,
                LocalizationManager.GetString("Documents_Commands_ChangeTableGridColumnWidthCommand_Name")))
            {
                this.presenterContainer.DocumentEditor.ResizeTableColumn(table, firstColIndex, firstColWidth);
                if (secondColIndex.HasValue)
                {
                    this.presenterContainer.DocumentEditor.ResizeTableColumn(table, secondColIndex.Value, secondColWidth);
                }
            }
        }

        /// <summary>
        /// Passes the computed height straight to the editor, with no further checks here.
        /// </summary>
        private void ResizeRow(TableRow row, float newHeight)
        {
            this.presenterContainer.DocumentEditor.ChangeTableRowHeight(row, newHeight);
        }

        #endregion
    }
}
