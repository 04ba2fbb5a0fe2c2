/*
 * Moves across the cells of a table row. childPosition is a TableCellLayoutBox, stepping uses the
 * cell's NextBox and PreviousBox, and the first and last cells come from the row model's Cells.
 * Each move goes through UpdateChildPosition, which also resets Box to the new cell's ValidParent.
 * Box, Location and equality therefore follow the cell and may change between moves.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
    public class TableRowPositionHandler : ContainerPositionHandler
    {
        public TableRowPositionHandler(LayoutBox box)
            : base(box)
        {

        }

        /// <summary>
        /// Stores the child as given, without moving it to a valid position as SetChildPosition
        /// would.
        /// </summary>
        public TableRowPositionHandler(LayoutBox box, LayoutBox childBox)
            : this(box)
        {
            this.childPosition = childBox;
        }

        public override bool CanMoveToNext
        {
            get
            {
                return GetNextCellLayoutBox() != null;
            }
        }

        public override bool CanMoveToPrevious
        {
            get
            {
                return GetPreviousCellLayoutBox() != null;
            }
        }

        /// <summary>
        /// Box is replaced along with the child, so later MoveToFirst and MoveToLast read the row
        /// model from the new cell's ValidParent.
        /// </summary>
        void UpdateChildPosition(LayoutBox newPosition)
        {
            this.childPosition = newPosition;
            this.Box = newPosition.ValidParent;
        }

        public override PositionHandler Clone()
        {
            TableRowPositionHandler clone = new TableRowPositionHandler(this.Box, this.childPosition);
            return clone;
        }

        public override void MoveToNext()
        {
            LayoutBox nextCell = this.GetNextCellLayoutBox();
            UpdateChildPosition(DocumentPosition.GetNextValidPosition(nextCell));
        }

        public override void MoveToPrevious()
        {
            LayoutBox previousCell = this.GetPreviousCellLayoutBox();
            UpdateChildPosition(DocumentPosition.GetNextValidPosition(previousCell));
        }

        LayoutBox GetNextCellLayoutBox()
        {
            if (this.childPosition == null)
            {
                return null;
            }

            // childPosition must be a TableCellLayoutBox; anything else throws
            // InvalidCastException.
            var cell = (TableCellLayoutBox)this.childPosition;
            return cell.NextBox;
        }

        LayoutBox GetPreviousCellLayoutBox()
        {
            if (this.childPosition == null)
            {
                return null;
            }

            var cell = (TableCellLayoutBox)this.childPosition;
            return cell.PreviousBox;
        }

        /// <summary>
        /// Uses the first layout box of the first cell as it is; a row without cells leaves the
        /// handler unchanged.
        /// </summary>
        public override void MoveToFirst()
        {
            Model.TableRow row = (Model.TableRow)this.Box.AssociatedDocumentElement;
            if (row.Cells.First != null)
            {
                UpdateChildPosition(row.Cells.First.FirstLayoutBox);
            }
        }

        /// <summary>
        /// A cell may have several layout boxes linked by NextAssociatedBox, and the walk stops
        /// before the first invalid one. Example: boxes A, B valid, C invalid, D valid end on B.
        /// </summary>
        public override void MoveToLast()
        {
            Model.TableRow row = (Model.TableRow)this.Box.AssociatedDocumentElement;
            Model.TableCell lastCell = row.Cells.Last;
            if (lastCell != null)
            {
                var cell = (TableCellLayoutBox)row.Cells.Last.FirstLayoutBox;
                TableCellLayoutBox nextBox = (TableCellLayoutBox)cell.NextAssociatedBox;
                while (nextBox != null && nextBox.IsValidPosition)
                {
                    cell = nextBox;
                    nextBox = (TableCellLayoutBox)cell.NextAssociatedBox;
                }
                UpdateChildPosition(cell);
            }
        }
    }
}
