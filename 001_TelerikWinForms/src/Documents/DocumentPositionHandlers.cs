/*
 * Navigates a cursor through the layout box tree one level at a time. PositionHandler holds the
 * box being navigated and defines the movement contract. It compares handlers by that box alone,
 * so two handlers on the same box with different child positions are equal.
 * ContainerPositionHandler adds childPosition, the current child of Box. It moves that child by
 * asking DocumentStructureCollection for a sibling or end child, then asking DocumentPosition for
 * the nearest valid position in the same direction. GetParentHandler and GetChildPositionHandler
 * build handlers one level up or down, pointing the parent at this box or the child at its first
 * or last position, so callers can climb and descend the tree.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
    public abstract class PositionHandler
    {
        LayoutBox box;

        public PositionHandler(LayoutBox box)
        {
            this.box = box;
        }

        public LayoutBox Box
        {
            get { return this.box; }
            protected set { this.box = value; }
        }

        public abstract bool CanMoveToNext { get; }
        public abstract bool CanMoveToPrevious { get; }

        public abstract PointF Location { get; }

        /// <summary>
        /// Only the box is compared; ContainerPositionHandler.childPosition plays no part, which
        /// matches GetHashCode.
        /// </summary>
        public override bool Equals(object obj)
        {
            var handler = obj as PositionHandler;
            if (handler == null)
                return false;

            if (handler.box == this.box)
                return true;
            return false;
        }

        public override int GetHashCode()
        {
            return box.GetHashCode();
        }

        public abstract PositionHandler Clone();
        public abstract void MoveToNext();
        public abstract void MoveToPrevious();

        public abstract void MoveToFirst();
        public abstract void MoveToLast();

        public abstract PositionHandler GetParentHandler();
    }

    public class ContainerPositionHandler : PositionHandler
    {
        /// <summary>
        /// The child of Box the cursor rests on; null before MoveToFirst or MoveToLast, and null
        /// after a move that finds no valid child in its direction.
        /// </summary>
        protected LayoutBox childPosition;

        public ContainerPositionHandler(LayoutBox box)
            : base(box)
        {
        }

        public ContainerPositionHandler(LayoutBox box, LayoutBox childBox)
            : base(box)
        {
            this.childPosition = childBox;
        }

        /// <summary>
        /// Runs the same sibling-then-valid lookup as MoveToNext without moving, so it is false
        /// exactly when MoveToNext would leave childPosition null, and also when there is no child
        /// position yet.
        /// </summary>
        public override bool CanMoveToNext
        {
            get
            {
                if (this.childPosition != null)
                {
                    return DocumentPosition.GetNextValidPosition(DocumentStructureCollection.GetNextSibling(this.childPosition)) != null;
                }
                return false;
            }
        }

        public override bool CanMoveToPrevious
        {
            get
            {
                if (this.childPosition != null)
                {
                    return DocumentPosition.GetPreviousValidPosition(DocumentStructureCollection.GetPreviousSibling(this.childPosition)) != null;
                }
                return false;
            }
        }

        public override PointF Location
        {
            get
            {
                RectangleF boundingRectangle = this.Box.ControlBoundingRectangle;
                return boundingRectangle.Location;
            }
        }

        public override PositionHandler Clone()
        {
            ContainerPositionHandler clone = new ContainerPositionHandler(this.Box, this.childPosition);
            return clone;
        }

        /// <summary>
        /// Two steps: take the raw next sibling, then let GetNextValidPosition settle on a valid
        /// position from there, because the sibling itself need not be a valid position.
        /// </summary>
        public override void MoveToNext()
        {
            this.childPosition = DocumentStructureCollection.GetNextSibling(this.childPosition);
            this.childPosition = DocumentPosition.GetNextValidPosition(childPosition);
        }

        public override void MoveToPrevious()
        {
            this.childPosition = DocumentStructureCollection.GetPreviousSibling(this.childPosition);
            this.childPosition = DocumentPosition.GetPreviousValidPosition(childPosition);
        }

        /// <summary>
        /// Invalid positions are moved forward, never backward, so a box the caret cannot rest on
        /// resolves to the next valid one after it.
        /// </summary>
        public void SetChildPosition(LayoutBox position)
        {
            if (!position.IsValidPosition)
                position = DocumentPosition.GetNextValidPosition(position);

            this.childPosition = position;
        }

        public override void MoveToFirst()
        {
            this.childPosition = DocumentStructureCollection.GetFirstChild(this.Box);
            this.childPosition = DocumentPosition.GetNextValidPosition(this.childPosition);
        }

        /// <summary>
        /// Starts from the last child and searches backward, mirroring MoveToFirst, which searches
        /// forward from the first child.
        /// </summary>
        public override void MoveToLast()
        {
            this.childPosition = DocumentStructureCollection.GetLastChild(this.Box);
            this.childPosition = DocumentPosition.GetPreviousValidPosition(this.childPosition);
        }

        /// <summary>
        /// Returns null at the top of the tree. A container parent is pointed at this box through
        /// SetChildPosition, so moving that parent handler steps to the siblings of this box.
        /// </summary>
        public override PositionHandler GetParentHandler()
        {
            PositionHandler result = null;

            var parent = this.Box.ValidParent;
            if (parent != null)
            {
                PositionHandler parentHandler = parent.GetPositionHandler();
                if (parentHandler is ContainerPositionHandler)
                    ((ContainerPositionHandler)parentHandler).SetChildPosition(this.Box);
                result = parentHandler;
            }

            return result;
        }

        /// <summary>
        /// With a child position set, returns that child's handler, moved to its last position when
        /// first is false and left as GetPositionHandler made it otherwise. Without one, this
        /// handler is itself moved to its first or last child before the child handler is built, so
        /// the call can change this handler's state; the result is null when there is no valid
        /// child.
        /// </summary>
        public virtual PositionHandler GetChildPositionHandler(bool first)
        {
            if (this.childPosition != null)
            {
                PositionHandler clone = this.childPosition.GetPositionHandler();
                if (clone != null)
                {
                    if (!first)
                    {
                        clone.MoveToLast();
                    }
                }
                return clone;
            }

            if (first)
            {
                this.MoveToFirst();
                if (this.childPosition != null)
                {
                    return this.childPosition.GetPositionHandler();
                }
            }
            else
            {
                this.MoveToLast();
                if (this.childPosition != null)
                {
                    var result = this.childPosition.GetPositionHandler();
                    result.MoveToLast();
                    return result;
                }
            }
            return null;
        }
    }
}
