/*
 * Measures and arranges one table row as a box of cell boxes, and cuts the row into slices when
 * its content must continue further on. MeasureOverride runs with the owning table box on top of
 * the collection's EnumerationStack, sizes each distinct cell to its grid column width, then asks
 * the DocumentCollection to split the row; a split-off part is detached, marked as a slice of the
 * row it came from and queued on the table. ArrangeOverride then places the measured cells across
 * the grid columns, mirrored for right-to-left tables.
 */
namespace Telerik.WinForms.Documents.Layout
{
  public class TableRowLayoutBox : FlowOrderedLayoutBox
  {
    private TableRowLayoutBox sliceFromRow;
    public TableRowLayoutBox(Telerik.WinForms.Documents.Model.DocumentElement associatedDocumentElement, Telerik.WinForms.Documents.DocumentStructure.DocumentStructureCollection collection, bool isFragment) : base(associatedDocumentElement, collection, isFragment)
    {
      TreeLevel = 3;
    }

    public TableRowLayoutBox(Telerik.WinForms.Documents.Model.DocumentElement associatedDocumentElement, Telerik.WinForms.Documents.DocumentStructure.DocumentStructureCollection collection) : this(associatedDocumentElement, collection, false)
    {
    }

    internal TableRowLayoutBox SliceFromRow {
      get {
        return sliceFromRow;
      }
      private set {
        sliceFromRow = value;
      }
    }

    internal TableLayoutBox SliceFromTableLayoutBox { get; set; }
    public Telerik.WinForms.Documents.Model.TableRow AssociatedTableRow {
      get {
        return (Telerik.WinForms.Documents.Model.TableRow)AssociatedDocumentElement;
      }
    }

    internal bool IsSlice { get; private set; }
    internal bool ShouldMoveToNextPage { get; private set; }
    public override bool BoundsChildBoxes {
      get {
        return false;
      }
    }

    public override Telerik.WinForms.Documents.Layout.LayoutElement CreateLayoutElement()
    {
      return new TableRowLayoutBox(AssociatedDocumentElement, DocumentCollection, true);
    }

    /// <summary>
    /// Slicing a slice copies its SliceFromRow, so every slice in a chain points to the first,
    /// unsliced row. Parent must be a TableLayoutBox or the cast throws.
    /// </summary>
    internal TableRowLayoutBox CreateSliceRow()
    {
      TableRowLayoutBox result = (TableRowLayoutBox)CreateLayoutElement();
      result.IsSlice = true;
      result.SliceFromRow = SliceFromRow != null ? SliceFromRow : this;
      result.SliceFromTableLayoutBox = (TableLayoutBox)Parent;
      return result;
    }

    /// <summary>
    /// A cell box whose TableCell matches the one just handled is skipped, so each run of boxes for
    /// one cell gets one fresh cell fragment passed to SplitContainer. The row is then split
    /// without accepting conflicts, and the next box in its association chain is returned.
    /// </summary>
    internal TableRowLayoutBox CreateFragmentWithEmptyCells()
    {
      Telerik.WinForms.Documents.Model.TableCell associatedTableCell = null;
      using (System.Collections.Generic.IEnumerator<Telerik.WinForms.Documents.Layout.LayoutBox> enumerator = ChildLayoutBoxes.GetEnumerator()) {
        while (enumerator.MoveNext()) {
          TableCellLayoutBox current = (TableCellLayoutBox)enumerator.Current;
          if (!object.ReferenceEquals(associatedTableCell, current.AssociatedDocumentElement)) {
            associatedTableCell = current.AssociatedTableCell;
            Telerik.WinForms.Documents.Layout.LayoutBox slicedElement = (Telerik.WinForms.Documents.Layout.LayoutBox)current.CreateLayoutElement();
            DocumentCollection.SplitContainer(current, null, slicedElement);
          }
        }
      }
      bool splittedRow;
      DocumentCollection.SplitTableRowToBoxes(this, false, out splittedRow);
      return (TableRowLayoutBox)NextAssociatedBox;
    }

    /// <summary>
    /// Expects the table box on top of EnumerationStack, pushes this row for the cells' own
    /// measuring and pops it before returning. The available height loses the top and bottom
    /// spacing but is floored at 1.
    /// </summary>
    protected override Telerik.WinForms.Documents.Model.SizeF MeasureOverride(Telerik.WinForms.Documents.Model.SizeF availableSize)
    {
      TableLayoutBox tableBox = (TableLayoutBox)DocumentCollection.EnumerationStack.Peek();
      Telerik.WinForms.Documents.Model.Table associatedTable = tableBox.AssociatedTable;
      DocumentCollection.EnumerationStack.Push(this);
      ShouldMoveToNextPage = false;
      float topAndBottomCellSpacing = CalculateTopCellSpacing() + CalculateBottomCellSpacing();
      currentY = topAndBottomCellSpacing;
      Telerik.WinForms.Documents.Model.SizeF rowDesiredSize = new Telerik.WinForms.Documents.Model.SizeF();
      rowDesiredSize.Height = (float)AssociatedTableRow.Height;
      availableSize.Height -= topAndBottomCellSpacing;
      availableSize.Height = System.Math.Max(availableSize.Height, 1);
      int cellBoxIndex = 0;
      Telerik.WinForms.Documents.Model.TableCell currentCell = null;
      Telerik.WinForms.Documents.Model.SizeF availableCellSize = new Telerik.WinForms.Documents.Model.SizeF();
      float rowHeightOfMerged = 0;
      bool isAutoHeight = true;
      using (System.Collections.Generic.IEnumerator<Telerik.WinForms.Documents.Layout.LayoutBox> enumerator = ChildLayoutBoxes.GetEnumerator()) {
        while (enumerator.MoveNext()) {
          TableCellLayoutBox currentCellBox = (TableCellLayoutBox)enumerator.Current;
          // Only the first box of each cell's run is measured; ChildIndex counts distinct cells,
          // not boxes.
          if (!object.ReferenceEquals(currentCell, currentCellBox.AssociatedDocumentElement)) {
            currentCell = (Telerik.WinForms.Documents.Model.TableCell)currentCellBox.AssociatedDocumentElement;
            currentCellBox.ChildIndex = cellBoxIndex++;
            currentCellBox.SetParent(this);
            if (currentCellBox.IsMeasureValid) {
              currentCellBox.InvalidateMeasure();
            }

            int columnIndex = currentCellBox.AssociatedTableCell.GridColumnIndex;
            float width = associatedTable.CalculateCellWidth(columnIndex, currentCellBox.AssociatedTableCell.ColumnSpan);
            availableCellSize = new Telerik.WinForms.Documents.Model.SizeF(width, availableSize.Height);
            currentCellBox.Measure(availableCellSize);
            // One cell that cannot fit flags the whole row to move to the next page and leaves
            // later cells unmeasured.
            if (currentCellBox.ShouldMoveToNextPage) {
              if (!currentCellBox.IsRemoved) {
                currentCellBox.InvalidateMeasure();
              }

              ShouldMoveToNextPage = true;
              break;
            } else {
              // Cells spanning rows never stretch this row; only single-row cells raise the height
              // and clear isAutoHeight.
              if (!currentCellBox.AssociatedTableCell.HasRowSpan) {
                rowDesiredSize.Height = System.Math.Max(currentCellBox.DesiredSize.Height, rowDesiredSize.Height);
                isAutoHeight = false;
              }

              rowHeightOfMerged = System.Math.Max(rowHeightOfMerged, associatedTable.CalculateCellHeight(currentCellBox.AssociatedTableCell.GridRowIndex, currentCellBox.AssociatedTableCell.RowSpan));
            }
          }
        }
      }

      // A null answer from CanGrowVertically turns into acceptConflicts for the split.
      bool? growByRowHeight = CanGrowVertically(rowDesiredSize.Height);
      bool acceptConflicts = !growByRowHeight.HasValue;
      bool tableRowWasSplitted;
      bool checkRowHeightOverflow = DocumentCollection.SplitTableRowToBoxes(this, acceptConflicts, out tableRowWasSplitted);
      if (!IsSlice) {
        rowDesiredSize.Height += topAndBottomCellSpacing;
      }

      // The split-off part is the next sibling; as in CreateSliceRow it is bound to this chain's
      // first row and to the current table box.
      if (tableRowWasSplitted) {
        TableRowLayoutBox nextTableRow = (TableRowLayoutBox)Telerik.WinForms.Documents.DocumentStructure.DocumentStructureCollection.GetNextSibling(this);
        DocumentCollection.DetachTableRowBox(nextTableRow);
        nextTableRow.IsSlice = true;
        nextTableRow.SliceFromRow = SliceFromRow != null ? SliceFromRow : this;
        nextTableRow.SliceFromTableLayoutBox = tableBox;
        associatedTable.TableRowSlicesFromPreviousPage.Add(nextTableRow);
      }

      // If no single-row cell was measured, the grid row height replaces the computed one, unless
      // SplitTableRowToBoxes returned true or this row is a slice.
      if (isAutoHeight && (!checkRowHeightOverflow && !IsSlice)) {
        rowDesiredSize.Height = associatedTable.Grid.Rows[AssociatedTableRow.GridRowIndex].Height;
      }

      int i = 0;
      // Example: spacing 2, grid columns 100 and 50, last cell at column 1 with span 1 gives
      // lastIndex 1 and width 2 + 102 + 52 = 156.
      currentCell = (Telerik.WinForms.Documents.Model.TableCell)ChildLayoutBoxes.Last.AssociatedDocumentElement;
      int lastIndex = currentCell.GridColumnIndex + currentCell.ColumnSpan - 1;
      rowDesiredSize.Width = (float)associatedTable.CellSpacing;
      for (; i <= lastIndex; i++) {
        rowDesiredSize.Width += (float)(associatedTable.Grid.Columns[i].Width + associatedTable.CellSpacing);
      }

      currentY = rowDesiredSize.Height;
      DocumentCollection.EnumerationStack.Pop();
      return rowDesiredSize;
    }

    /// <summary>
    /// Also true for a row with no cells.
    /// </summary>
    internal bool IsEmpty()
    {
      using (System.Collections.Generic.IEnumerator<Telerik.WinForms.Documents.Layout.LayoutBox> enumerator = ChildLayoutBoxes.GetEnumerator()) {
        while (enumerator.MoveNext()) {
          TableCellLayoutBox cellBox = (TableCellLayoutBox)enumerator.Current;
          if (cellBox.ChildLayoutBoxes.First != null) {
            return false;
          }
        }
      }
      return true;
    }

    /// <summary>
    /// Full spacing above the first row of the first table box and half elsewhere, so the halves of
    /// adjacent rows add up to one spacing; with spacing 6 that is 6 for the first row, then 3.
    /// </summary>
    internal float CalculateTopCellSpacing()
    {
      float cellSpacing = (float)AssociatedTableRow.Table.CellSpacing;
      if (Parent.IsFirstBox && IsFirstChild) {
        return cellSpacing;
      } else {
        return cellSpacing / 2;
      }
    }

    internal float CalculateBottomCellSpacing()
    {
      float cellSpacing = (float)AssociatedTableRow.Table.CellSpacing;
      if (Parent.IsLastBox && IsLastChild) {
        return cellSpacing;
      } else {
        return cellSpacing / 2;
      }
    }

    internal void VerifyRowBoxes()
    {
    }

    /// <summary>
    /// Here y holds the horizontal offset and x the top offset. Grid columns before a cell's
    /// GridColumnIndex add their width plus spacing, and each cell advances the index by its
    /// ColumnSpan: spacing 2 and a 100-wide first cell put the next cell at 2 + 100 + 2 = 104.
    /// </summary>
    protected override Telerik.WinForms.Documents.Model.SizeF ArrangeOverride(Telerik.WinForms.Documents.Model.SizeF finalSize)
    {
      Telerik.WinForms.Documents.Model.Table table = AssociatedTableRow.Table;
      int currentGridColumnIndex = 0;
      float x = CalculateTopCellSpacing();
      float y = (float)table.CellSpacing;
      using (System.Collections.Generic.IEnumerator<Telerik.WinForms.Documents.Layout.LayoutBox> enumerator = ChildLayoutBoxes.GetEnumerator()) {
        while (enumerator.MoveNext()) {
          TableCellLayoutBox childCell = (TableCellLayoutBox)enumerator.Current;
          for (; currentGridColumnIndex < childCell.AssociatedTableCell.GridColumnIndex; currentGridColumnIndex++) {
            y += (float)(table.Grid.Columns[currentGridColumnIndex].Width + table.CellSpacing);
          }

          if (table.FlowDirection == Telerik.WinControls.RichTextEditor.UI.FlowDirection.LeftToRight) {
            childCell.Arrange(new Telerik.WinForms.Documents.Model.RectangleF(y, x, childCell.DesiredSize.Width, childCell.DesiredSize.Height));
          } else {
            childCell.Arrange(new Telerik.WinForms.Documents.Model.RectangleF(finalSize.Width - y - childCell.DesiredSize.Width, x, childCell.DesiredSize.Width, childCell.DesiredSize.Height));
          }

          y += (float)(childCell.DesiredSize.Width + table.CellSpacing);
          currentGridColumnIndex += childCell.AssociatedTableCell.ColumnSpan;
        }
      }
      return finalSize;
    }

    public override Telerik.WinForms.Documents.PositionHandler GetPositionHandler()
    {
      return new TableRowPositionHandler(this);
    }
  }
}
