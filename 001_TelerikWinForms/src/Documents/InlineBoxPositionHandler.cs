/*
 * Leaf handler for a single inline box. It has no children to move through, so both CanMove checks
 * are false and MoveToNext, MoveToPrevious and MoveToFirst throw InvalidOperationException. Going
 * up yields a WordPositionHandler wrapping the same box, and Clone yields another handler on that
 * box.
 */
using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
    public class InlineBoxPositionHandler : PositionHandler
    {
        public InlineBoxPositionHandler(InlineLayoutBox box)
            : base(box)
        {
        }

        public InlineBoxPositionHandler(InlineBoxPositionHandler toCopy)
            : this(toCopy.CurrentInline)
        {
        }

        public InlineLayoutBox CurrentInline
        {
            get { return (InlineLayoutBox)this.Box; }
        }

        public override PointF Location
        {
            get
            {
                RectangleF boundingRectangle = this.Box.ControlBoundingRectangle;
                return new PointF(boundingRectangle.Left, boundingRectangle.Top);
            }
        }

        public override bool CanMoveToNext
        {
            get { return false; }
        }

        public override bool CanMoveToPrevious
        {
            get { return false; }
        }

        public override PositionHandler Clone()
        {
            InlineBoxPositionHandler clone = new InlineBoxPositionHandler(this);
            return clone;
        }

        public override void MoveToNext()
        {            
            throw new InvalidOperationException();
        }

        public override void MoveToPrevious()
        {
            throw new InvalidOperationException();
        }

        public override void MoveToFirst()
        {
            throw new InvalidOperationException();
        }

        /// <summary>
        /// Does nothing instead of throwing, so container code that moves a child handler to its
        /// last position, as GetChildPositionHandler does, can reach an inline leaf.
        /// </summary>
        public override void MoveToLast()
        { 

        }

        /// <summary>
        /// The new handler is built on this inline box itself, not on its parent box.
        /// </summary>
        public override PositionHandler GetParentHandler()
        {
            return new WordPositionHandler(Box);
        }

        public override string ToString()
        {
            if( CurrentInline != null )
            {
                return CurrentInline.AssociatedInline.ToString();
            }
            return base.ToString();
        }
    }
}
