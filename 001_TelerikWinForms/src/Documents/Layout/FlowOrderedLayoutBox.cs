using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// Represents a class that allows the manual iteration through the layout boxes.
    /// </summary>
    public abstract class FlowOrderedLayoutBox : LayoutBox
    {
        /// <summary>
        /// Gets the immediate preceding flow ordered box in the <see cref="LayoutBoxTree"/>.
        /// </summary>
        public FlowOrderedLayoutBox PreviousBox { get; internal set; }

        /// <summary>
        /// Gets the immediate following flow ordered box in the <see cref="LayoutBoxTree"/>.
        /// </summary>
        public FlowOrderedLayoutBox NextBox { get; internal set; }

        /// <summary>
        /// Gets the immediate preceding box with the same <see cref="LayoutBox.AssociatedDocumentElement"/> in the <see cref="LayoutBoxTree"/>.
        /// </summary>
        public FlowOrderedLayoutBox PreviousAssociatedBox
        {
            get
            {
                if (this.PreviousBox == null || PreviousBox.AssociatedDocumentElement != this.AssociatedDocumentElement)
                {
                    return null;
                }
                return this.PreviousBox;
            }
        }

        /// <summary>
        /// Gets the immediate following box with the same <see cref="LayoutBox.AssociatedDocumentElement"/> in the <see cref="LayoutBoxTree"/>.
        /// </summary>
        public FlowOrderedLayoutBox NextAssociatedBox
        {
            get
            {
                if (this.NextBox == null || NextBox.AssociatedDocumentElement != this.AssociatedDocumentElement)
                {
                    return null;
                }
                return this.NextBox;
            }
        }

        public override bool IsLastBox
        {
            get
            {
                return this.NextAssociatedBox == null;
            }
        }

        public FlowOrderedLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection, bool isFragment)
            : base(associatedDocumentElement, collection, isFragment)
        {
        }

        public FlowOrderedLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection)
            : this(associatedDocumentElement, collection, false)
        {
        }

        public FlowOrderedLayoutBox(DocumentElement associatedDocumentElement)
            : this(associatedDocumentElement, null)
        {
        }

        /// <summary>
        /// Joins the neighbours to each other and then clears both of this box's links, so the box
        /// can be linked again later.
        /// </summary>
        public void Unlink()
        {
            if (this.PreviousBox != null)
            {
                this.PreviousBox.NextBox = this.NextBox;
            }

            if (this.NextBox != null)
            {
                this.NextBox.PreviousBox = this.PreviousBox;
            }

            this.NextBox = null;
            this.PreviousBox = null;
        }

        /// <summary>
        /// Inserts this box between the given box and whatever followed it. This box's own old
        /// neighbours are not unlinked, so call Unlink first if it was in a chain.
        /// </summary>
        public void LinkAfter(FlowOrderedLayoutBox existingBox)
        {
            this.NextBox = existingBox.NextBox;
            if (this.NextBox != null)
            {
                this.NextBox.PreviousBox = this;

            }
            existingBox.NextBox = this;
            this.PreviousBox = existingBox;
        }

        /// <summary>
        /// Links the two boxes in one direction each. Either side may be null, which marks the
        /// start or the end of the chain.
        /// </summary>
        public static void Pair(FlowOrderedLayoutBox firstBox, FlowOrderedLayoutBox secondBox)
        {
            if (firstBox != null)
            {
                firstBox.NextBox = secondBox;
            }
            if (secondBox != null)
            {
                secondBox.PreviousBox = firstBox;
            }
        }
    }
}
