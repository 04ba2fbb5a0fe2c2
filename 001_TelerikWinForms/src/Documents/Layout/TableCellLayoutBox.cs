/*
 * Measures and arranges a table cell's blocks, stacked top to bottom inside the cell padding, and
 * splits the cell into fragment boxes when its content goes past the vertical height restriction.
 * MeasureOverride runs MeasureOverrideInternal until the shared measure context reports
 * completion. The context is shared with the layout helper, which records floating block positions
 * in it. When floating blocks reach past this box's children, one pass fixes the child count and
 * merges in the cell's next fragment, and the next pass completes. ArrangeOverride then places
 * each child at an offset that honors the cell's vertical alignment.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Layout
{
    public class TableCellLayoutBox : FlowOrderedLayoutBox, IBlockContainerLayoutBox
    {
        private bool isTopContainer = false;
        /// <summary>
        /// Null means no height limit; it is set only through SetIsTopContainer and read by
        /// CanGrowVerticallyOverride.
        /// </summary>
        private float? verticalHeightRestriction = null;
        private BlockContainerLayoutHelper layoutHelper;
        /// <summary>
        /// This is the same context instance given to layoutHelper in the constructor, so the
        /// helper and this box read and write one shared measure state.
        /// </summary>
        private BlockContainerLayoutBoxMeasureContext measureContext;

        public TableCell AssociatedTableCell
        {
            get
            {
                return (TableCell)this.AssociatedDocumentElement;
            }
        }

        internal override bool ClipChildren
        {
            get
            {
                return true;
            }
        }

        public override bool HasVisualRepresentation
        {
            get
            {
                // A fully transparent cell background (alpha 0) means the box has nothing of its
                // own to draw.
                return this.AssociatedTableCell.Background.A != 0;
            }
        }

        public override bool IsTopContainer
        {
            get
            {
                return this.isTopContainer;
            }
        }

        /// <summary>
        /// Sum of the children's desired heights, without padding, as of the last measure pass;
        /// CalculateVerticalOffset uses it to center or bottom-align the content.
        /// </summary>
        internal float ContentHeight
        {
            get;
            private set;
        }

        /// <summary>
        /// Set when the first child is too tall to fit under a limit it could fit on an empty box,
        /// so all of the content moves to a new fragment.
        /// </summary>
        internal bool ShouldMoveToNextPage
        {
            get;
            private set;
        }

        internal bool IsEmptyContainer
        {
            get
            {
                return this.Children.Count == 0;
            }
        }

        public TableCellLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection, bool isFragment)
            : base(associatedDocumentElement, collection, isFragment)
        {
            this.TreeLevel = 4;
            this.measureContext = new BlockContainerLayoutBoxMeasureContext();
            this.measureContext.Clear();
            this.layoutHelper = new BlockContainerLayoutHelper(this, this.measureContext);
        }

        public TableCellLayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection)
            : this(associatedDocumentElement, collection, false)
        {
        }

        public override LayoutElement CreateLayoutElement()
        {
            // The copy is built with isFragment true, for the same cell and structure collection.
            return new TableCellLayoutBox(this.AssociatedDocumentElement, this.DocumentCollection, true);
        }

        /// <summary>
        /// Each call replaces the restriction, so leaving out the second argument clears any
        /// earlier limit.
        /// </summary>
        internal void SetIsTopContainer(bool value, float? verticalHeightRestriction = null)
        {
            this.verticalHeightRestriction = verticalHeightRestriction;
            this.isTopContainer = value;
        }

        /// <summary>
        /// Returns null when nothing has been placed yet (currentY is 0) and the height alone
        /// exceeds the limit. Otherwise it compares floors, so an overflow of less than one unit is
        /// allowed: with limit 100 and currentY 10.4, a height of 90 gives floor(100.4) = 100
        /// (fits), but 90.6 gives 101 (does not fit).
        /// </summary>
        protected override bool? CanGrowVerticallyOverride(float desiredHeight)
        {
            if (this.verticalHeightRestriction.HasValue)
            {
                if (this.currentY == 0 && desiredHeight > this.verticalHeightRestriction.Value)
                {
                    return null;
                }

                return Math.Floor(this.currentY + desiredHeight) <= Math.Floor(this.verticalHeightRestriction.Value);
            }

            return true;
        }

        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            // The box stays on the enumeration stack for the whole measure, and the pop before
            // returning keeps the push and pop balanced.
            this.DocumentCollection.EnumerationStack.Push(this);

            this.measureContext.Clear();
            this.measureContext.AvailableSize = availableSize;
            // ContainerSize takes the desired size from the previous measure.
            this.measureContext.ContainerSize = this.DesiredSize;

            SizeF desiredSize;
            // A pass that fixes the child count because of floating blocks leaves MeasureCompleted
            // false, and the next pass sees the fixed count and marks the measure complete.
            do
            {
                desiredSize = this.MeasureOverrideInternal(availableSize);
            }
            while (!this.measureContext.MeasureCompleted);

            RadDocument rootDocument = this.GetRootDocument();
            if (rootDocument != null && rootDocument.LayoutMode == DocumentLayoutMode.Paged && this.measureContext.HasFloatingBlocks)
            {
                this.layoutHelper.CheckAllFloatingBlocksAreIncluded(availableSize);
            }

            this.DocumentCollection.EnumerationStack.Pop();

            return desiredSize;
        }

        protected SizeF MeasureOverrideInternal(SizeF availableSize)
        {
            // When this box is the cell's only box and its last child is not a paragraph, an empty
            // paragraph with the table's flow direction is added to the cell element in the
            // document model.
            if (this.IsFirstBox && this.IsLastBox && !(this.ChildLayoutBoxes.HasChildren && this.ChildLayoutBoxes.Last is ParagraphLayoutBox))
            {
                this.AssociatedDocumentElement.Children.Add(new Paragraph()
                {
                    FlowDirection = this.AssociatedTableCell.Row.Table.FlowDirection
                });
            }

            // Starting at the full vertical padding makes the height checks count both the top and
            // bottom padding as space already used.
            this.currentY = this.AssociatedTableCell.Padding.Vertical;
            this.ShouldMoveToNextPage = false;

            SizeF desiredSize = new SizeF();
            int blockIndex = 0;

            float blockContainerDesignedWidth = availableSize.Width;
            blockContainerDesignedWidth = blockContainerDesignedWidth - (this.AssociatedTableCell.Padding.Horizontal);
            // For example, an available width of 200 with horizontal padding 10 gives 190. The
            // clamp to 1 keeps wide padding from producing a zero or negative width, and the
            // height below is clamped the same way.
            blockContainerDesignedWidth = Math.Max(blockContainerDesignedWidth, 1);

            SizeF blockContainerDesignedSize = new SizeF(blockContainerDesignedWidth, Math.Max(availableSize.Height - this.AssociatedTableCell.Padding.Vertical, 1));

            foreach (LayoutBox child in this.ChildLayoutBoxes)
            {
                // On the pass after the child count was fixed, this child and every child after
                // it, from the last block with floating boxes on, go to a new fragment.
                if (this.measureContext.IsChildrenCountFixed && blockIndex >= this.measureContext.LastBlockWithFloatingBoxesIndex)
                {
                    this.CreateNewFragment(child);
                    break;
                }

                Block block = (Block)child.AssociatedDocumentElement;
                // Index and parent are reassigned on every pass, since earlier passes may have
                // moved children between fragments.
                child.ChildIndex = blockIndex++;
                child.SetParent(this);

                float designatedSectionWidthForBoxes = blockContainerDesignedSize.Width;
                designatedSectionWidthForBoxes = designatedSectionWidthForBoxes - (block.LeftMargin + block.RightMargin);

                if (child.IsMeasureValid)
                {
                    this.layoutHelper.ProcessChildWithValidMeasure(child, !this.IsTopContainer);
                }

                // Because currentY began at Padding.Vertical, subtracting Padding.Bottom puts the
                // first child at Padding.Top: with top 4 and bottom 6, currentY starts at 10 and
                // the first y is 4.
                this.measureContext.BlocksPositions[child] = new PointF(block.LeftMargin + this.AssociatedTableCell.Padding.Left, this.currentY - this.AssociatedTableCell.Padding.Bottom);

                // The helper can end this pass while it handles the child's floating blocks.
                if (this.layoutHelper.ProcessChildFloatingBlocks(child))
                {
                    break;
                }

                child.Measure(new SizeF(designatedSectionWidthForBoxes, blockContainerDesignedSize.Height));

                SizeF childDesiredSize = child.DesiredSize;
                // For the first child, a null result keeps it in this box and its height is still
                // counted. False moves all the content to a new fragment and sets
                // ShouldMoveToNextPage.
                bool? shouldCreateNewFragment = this.CanGrowVertically(childDesiredSize.Height);
                if (shouldCreateNewFragment == false || shouldCreateNewFragment == null)
                {
                    // A later child that does not fit moves, together with the blocks after it,
                    // to a new fragment.
                    if (child.ChildIndex > 0)
                    {
                        LayoutBox remainingBox = child;
                        if (remainingBox == null)
                        {
                            break;
                        }
                        else
                        {
                            this.CreateNewFragment(remainingBox);
                            break;
                        }
                    }
                    else if (shouldCreateNewFragment != null)
                    {
                        this.ShouldMoveToNextPage = true;
                        this.CreateNewFragment(child);
                        break;
                    }
                }

                this.currentY = this.currentY + child.DesiredSize.Height;
                desiredSize.Height = desiredSize.Height + child.DesiredSize.Height;
            }

            // ContentHeight leaves out padding, and padding is added only to the returned height.
            // currentY is reset so that the later checks measure the whole box from zero.
            this.ContentHeight = desiredSize.Height;
            desiredSize.Height += this.AssociatedTableCell.Padding.Vertical;            
            this.currentY = 0;

            // The cell's height comes from the table grid for its row and row span. If there is no
            // next fragment and the content fits but that grid height does not, an empty fragment
            // is created. Otherwise the box stretches to at least the grid height.
            if (!this.IsTopContainer && !this.ShouldMoveToNextPage)
            {
                int tableCellIndex = this.AssociatedTableCell.GridRowIndex;
                float calculatedCellHeight = this.AssociatedTableCell.Row.Table.CalculateCellHeight(tableCellIndex, this.AssociatedTableCell.RowSpan);

                bool hasNewFragment = this.HasNewFragment();
                if (!hasNewFragment && this.CanGrowVertically(desiredSize.Height) == true && this.CanGrowVertically(calculatedCellHeight) != true)
                {
                    this.CreateNewFragment(null);
                    hasNewFragment = true;
                }

                if (!hasNewFragment)
                {
                    desiredSize.Width = availableSize.Width;
                    desiredSize.Height = Math.Max(calculatedCellHeight, desiredSize.Height);
                }
            }

            desiredSize.Width = availableSize.Width;
            if (this.measureContext.IsChildrenCountFixed)
            {
                this.measureContext.MeasureCompleted = true;
            }
            else if (this.measureContext.HasFloatingBlocks && this.ChildLayoutBoxes.Count <= this.measureContext.LastBlockWithFloatingBoxesIndex)
            {
                this.measureContext.IsChildrenCountFixed = true;
                this.measureContext.LastBoxes.ForEach(box => this.measureContext.FloatingBoxesPositions.Remove(box));
                TableCellLayoutBox nextCellBox = DocumentStructureCollection.GetNextAssociatedLayoutBox(this, this.AssociatedTableCell) as TableCellLayoutBox;
                if(nextCellBox != null)
                {
                    this.DocumentCollection.MergeTwoLayoutBoxes(this, nextCellBox);
                }
                this.layoutHelper.InvalidateAffectedChildren(this.measureContext.LastBoxes);
            }
            else
            {
                this.measureContext.MeasureCompleted = true;
            }

            if (this.measureContext.HasFloatingBlocks)
            {
                // Floating boxes that affect layout can reach below the content. For example, one
                // at Y 50 with height 80 raises a desired height of 100 to 130, and with no such
                // boxes the maximum is 0.
                float maxElementBottom = this.measureContext.FloatingBoxesPositions
                                                          .Where(pair => pair.Key.AssociatedFloatingBlock.AffectsLayout)
                                                          .Select(pair => pair.Value.Y + pair.Key.DesiredSize.Height)
                                                          .DefaultIfEmpty(0)
                                                          .Max();
                desiredSize.Height = Math.Max(desiredSize.Height, maxElementBottom);
            }

            return desiredSize;
        }

        private bool HasNewFragment()
        {
            // A next sibling for the same cell means this cell already goes on in another
            // fragment.
            TableCellLayoutBox nextBox = DocumentStructureCollection.GetNextSibling(this) as TableCellLayoutBox;
            if (nextBox != null && nextBox.AssociatedTableCell == this.AssociatedTableCell)
            {
                return true;
            }

            return false;
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            // Children are stacked with no gaps from the aligned offset. Each x position is the
            // left padding plus the block's left margin plus the section helper's position within
            // the width left after margins and padding.
            float currentY = this.CalculateVerticalOffset();
            foreach (LayoutBox child in this.ChildLayoutBoxes)
            {
                Block currentBlock = (Block)child.AssociatedDocumentElement;
                float designatedSectionWidthForBoxes = finalSize.Width - (currentBlock.LeftMargin + currentBlock.RightMargin + this.AssociatedTableCell.Padding.Horizontal);

                float arrangedWidth;
                float designedPositionX
                    = this.AssociatedTableCell.Padding.Left +
                      currentBlock.LeftMargin +
                      SectionLayoutBox.GetBlockHorizontalPosition(child, designatedSectionWidthForBoxes, out arrangedWidth);

                child.Arrange(new RectangleF(designedPositionX, currentY, arrangedWidth, child.DesiredSize.Height));
                currentY = currentY + child.DesiredSize.Height;
            }

            // The size found during measure is returned, not finalSize.
            return this.DesiredSize;
        }

        /// <summary>
        /// Alignment applies only to the first box of a cell whose next fragment is missing or
        /// empty; other boxes start at the top padding. With DesiredSize.Height 100, vertical
        /// padding 10 (top 4) and content 50, Center gives 4 + 40/2 = 24 and Bottom gives 44. Any
        /// other alignment value stays at 4.
        /// </summary>
        private float CalculateVerticalOffset()
        {
            float currentY = this.AssociatedTableCell.Padding.Top;
            if (!this.IsFirstBox || (this.NextAssociatedBox != null && this.NextAssociatedBox.ChildLayoutBoxes.HasChildren))
            {
                return currentY;
            }

            switch (this.AssociatedTableCell.VerticalAlignment)
            {
                case RadVerticalAlignment.Top:
                    break;
                case RadVerticalAlignment.Center:
                    currentY = currentY + (this.DesiredSize.Height - this.AssociatedTableCell.Padding.Vertical - this.ContentHeight) / 2;
                    break;
                case RadVerticalAlignment.Bottom:
                    currentY = currentY + (this.DesiredSize.Height - this.AssociatedTableCell.Padding.Vertical - this.ContentHeight);
                    break;
            }

            return currentY;
        }

        #region IBlockContainerLayoutBox implementations

        IEnumerable<FloatingBlockLayoutBox> IBlockContainerLayoutBox.GetFloatingBlocks()
        {
            return this.layoutHelper.GetFloatingBlocks();
        }

        RectangleF IBlockContainerLayoutBox.GetFloatingBoxLayoutRect(FloatingBlockLayoutBox floatingBox, ParagraphLayoutBox paragraphBox)
        {
            return this.layoutHelper.GetFloatingBoxLayoutRect(floatingBox, paragraphBox);
        }

        /// <summary>
        /// Lets the layout helper run a single measure pass on this box without the loop or the
        /// enumeration-stack push done in MeasureOverride.
        /// </summary>
        SizeF IBlockContainerLayoutBox.CallMeasureOverrideInternal(SizeF availableSize)
        {
            return this.MeasureOverrideInternal(availableSize);
        }

        IEnumerable<FloatingBlockLayoutBox> IBlockContainerLayoutBox.GetFloatingBlocksAffectingLayout(LayoutBox containerBox)
        {
            return this.layoutHelper.GetFloatingBlocksAffectingLayout(containerBox);
        }

        bool IBlockContainerLayoutBox.IsFragmentationSuspended()
        {
            return this.measureContext.IsFragmentationSuspended;
        }

        bool? IBlockContainerLayoutBox.CanGrowVertically(float desiredHeight)
        {
            return this.CanGrowVertically(desiredHeight);
        }

        #endregion
    }
}
