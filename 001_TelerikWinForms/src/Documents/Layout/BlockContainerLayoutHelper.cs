/*
 * Keeps the floating-block bookkeeping for one block container while its children are measured.
 * Positions live in the shared measure context: BlocksPositions maps child boxes to points and
 * FloatingBoxesPositions maps floating boxes to points. ProcessChildFloatingBlocks runs for each
 * child in turn. It places floats that have not been seen before, and returns true when earlier
 * blocks must be laid out again. CheckAllFloatingBlocksAreIncluded runs after the pass: it drops
 * recorded floats that no child paragraph still owns and re-measures with the positions frozen.
 * ProcessChildWithValidMeasure handles footnotes for children whose measure is still valid, and
 * invalidates a child that no longer fits.
 */
using Telerik.WinControls.RichTextEditor.UI;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    internal class BlockContainerLayoutHelper
    {
        private readonly LayoutBox associatedBox;
        private readonly BlockContainerLayoutBoxMeasureContext measureContext;
        private readonly IBlockContainerLayoutBox blockContainerLayoutBox;

        /// <summary>
        /// The box must implement IBlockContainerLayoutBox, or the cast throws
        /// InvalidCastException; the same object is then held under both types.
        /// </summary>
        public BlockContainerLayoutHelper(LayoutBox box, BlockContainerLayoutBoxMeasureContext measureContext)
        {
            this.associatedBox = box;
            this.blockContainerLayoutBox = (IBlockContainerLayoutBox)box;
            this.measureContext = measureContext;
        }

        /// <summary>
        /// Returns the float's rectangle relative to its paragraph. For example, a paragraph at
        /// (10,100) and a float at (50,130) of size 80x40 give (40,30,80,40). Both boxes must
        /// already have positions, or the dictionary indexer throws KeyNotFoundException.
        /// </summary>
        public RectangleF GetFloatingBoxLayoutRect(FloatingBlockLayoutBox floatingBox, ParagraphLayoutBox paragraphBox)
        {
            PointF paragraphPos = this.measureContext.BlocksPositions[paragraphBox];
            PointF floatingBlockPos = this.measureContext.FloatingBoxesPositions[floatingBox];

            RectangleF layoutRect
                = new RectangleF(floatingBlockPos.X - paragraphPos.X,
                                 floatingBlockPos.Y - paragraphPos.Y,
                                 floatingBox.DesiredSize.Width,
                                 floatingBox.DesiredSize.Height);

            return layoutRect;
        }

        public IEnumerable<FloatingBlockLayoutBox> GetFloatingBlocks()
        {
            // This is the live key view, so later changes to the dictionary show through, and
            // changing it during enumeration throws.
            return this.measureContext.FloatingBoxesPositions.Keys;
        }

        public IEnumerable<FloatingBlockLayoutBox> GetFloatingBlocksAffectingLayout(LayoutBox containerBox)
        {
            // The container's position is read now, but the Where below runs lazily, against the
            // dictionary as it stands when the result is enumerated.
            PointF containerPos = this.measureContext.BlocksPositions[containerBox];

            IEnumerable<FloatingBlockLayoutBox> floatingBoxes
                = this.measureContext.FloatingBoxesPositions
                      .Where(pair =>
                                 {
                                     if (pair.Key.AssociatedFloatingBlock.AffectsLayout)
                                     {
                                         // Only the bottom edge is tested, including the bottom
                                         // margin, so floats placed lower down also pass. For
                                         // example, Y=200, height 50 and margin 10 give 260: a
                                         // container at Y=255 is included, one at Y=261 is not.
                                         return pair.Value.Y + pair.Key.DesiredSize.Height + pair.Key.AssociatedFloatingBlock.Margin.Bottom >= containerPos.Y;
                                     }
                                     return false;
                                 })
                      .Select(p => p.Key);
            return floatingBoxes;
        }

        public void CheckAllFloatingBlocksAreIncluded(SizeF availableSize)
        {
            this.measureContext.IsFragmentationSuspended = true;
            // Copied into a list so that removing keys from the dictionary below does not disturb
            // this enumeration.
            List<FloatingBlockLayoutBox> floatingBoxes = new List<FloatingBlockLayoutBox>(this.measureContext.FloatingBoxesPositions.Keys);
            // Only direct child paragraphs are searched; after the loop, the list holds floats
            // that have a position but no owner.
            foreach (LayoutBox boxInBlock in this.associatedBox.ChildLayoutBoxes)
            {
                ParagraphLayoutBox paragraphBox = boxInBlock as ParagraphLayoutBox;
                if (paragraphBox != null)
                {
                    foreach (FloatingBlockLayoutBox floatingBox in paragraphBox.GetChildFloatingBoxes())
                    {
                        floatingBoxes.Remove(floatingBox);
                    }
                }
            }
            if (floatingBoxes.Count > 0)
            {
                this.InvalidateAllChildren();
                floatingBoxes.ForEach(boxToRemove =>
                                          {
                                              this.measureContext.FloatingBoxesPositions.Remove(boxToRemove);
                                          });
                // Freezing the floats makes ProcessChildFloatingBlocksInternal return false during
                // the re-measure, so no new positions are computed while the children reflow
                // around the remaining floats.
                this.measureContext.AreFloatingBlocksFixed = true;
                this.measureContext.MeasureCompleted = false;
                this.blockContainerLayoutBox.CallMeasureOverrideInternal(availableSize);
            }
            this.measureContext.IsFragmentationSuspended = false;
        }

        /// <summary>
        /// Returns true only when a newly placed, layout-affecting float starts above this box in
        /// paged mode. In that case the earlier boxes have already been invalidated and the caller
        /// must start another pass.
        /// </summary>
        public bool ProcessChildFloatingBlocks(LayoutBox currentBox)
        {
            if (this.ProcessChildFloatingBlocksInternal(currentBox))
            {
                if (!this.measureContext.HasFloatingBlocks)
                {
                    this.measureContext.FloatingBoxesPositions.Clear();
                    this.measureContext.BlocksPositions.Clear();
                }

                // LastBoxes holds every float of the paragraph that triggered the new pass, not
                // just the new ones.
                if (this.HasFloatingBoxAffectingLayoutOfPreviousBlocks(currentBox, this.measureContext.LastBoxes))
                {
                    this.InvalidatePreviousBoxes(currentBox);
                    return true;
                }
                // Records the latest child whose new floats did not need earlier blocks to be
                // redone.
                this.measureContext.LastBlockWithFloatingBoxesIndex = currentBox.ChildIndex;
            }
            // Even without a new pass, the box is re-measured when a layout-affecting float
            // reaches down to it, or when its lines were previously wrapped around floats, so it
            // reflows against the current set.
            bool hasChildFloatingBoxes = this.GetFloatingBlocksAffectingLayout(currentBox).Any();
            ParagraphLayoutBox paragraphBox = currentBox as ParagraphLayoutBox;

            if (hasChildFloatingBoxes ||
               (!hasChildFloatingBoxes && paragraphBox != null && paragraphBox.IsLayoutAffectedByFloatingBlocks))
            {
                currentBox.InvalidateMeasure();
            }
            return false;
        }

        /// <summary>
        /// The check applies only in paged layout; a box with no root document is still checked.
        /// </summary>
        private bool HasFloatingBoxAffectingLayoutOfPreviousBlocks(LayoutBox containerBox, IEnumerable<FloatingBlockLayoutBox> flaotingBoxes)
        {
            var document = this.associatedBox.GetRootDocument();
            if (document != null)
            {
                if (document.LayoutMode != DocumentLayoutMode.Paged)
                {
                    return false;
                }
            }

            PointF containerPos = this.measureContext.BlocksPositions[containerBox];
            foreach (FloatingBlockLayoutBox floatingBox in flaotingBoxes)
            {
                if (floatingBox.AssociatedFloatingBlock.AffectsLayout)
                {
                    PointF floatinBoxPos = this.measureContext.FloatingBoxesPositions[floatingBox];
                    // The float's top edge includes its top margin. For example, Y=120 with a
                    // margin of 30 gives 90, which is above a container at Y=100, so the result is
                    // true.
                    float boxYBeginning = floatinBoxPos.Y - (float)floatingBox.AssociatedFloatingBlock.Margin.Top;
                    if (boxYBeginning < containerPos.Y)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        private bool ProcessChildFloatingBlocksInternal(LayoutBox currentBox)
        {
            // Once CheckAllFloatingBlocksAreIncluded has frozen the floats, no positions are added
            // or changed.
            if (this.measureContext.AreFloatingBlocksFixed)
            {
                return false;
            }
            bool shouldCauseNewLayoutPass = false;
            ParagraphLayoutBox paragraphBox = currentBox as ParagraphLayoutBox;

            if (paragraphBox == null)
            {
                return false;
            }

            // A snapshot, because this same list may be stored in LastBoxes below.
            var childFloatingBoxes = paragraphBox.GetChildFloatingBoxes().ToList();

            foreach (FloatingBlockLayoutBox floatingBlockBox in childFloatingBoxes)
            {
                // Every child float is re-measured with an unbounded size on each call, but only
                // floats not yet in the dictionary get a position, so already placed floats keep
                // theirs.
                floatingBlockBox.Measure(RadDocument.MAX_DOCUMENT_SIZE);
                if (!this.measureContext.FloatingBoxesPositions.ContainsKey(floatingBlockBox))
                {
                    PointF floatingBoxPosition = FloatingBlockPositionCalculator.CalculateFloatingBlockPosition(floatingBlockBox, this.measureContext.BlocksPositions[paragraphBox], this.associatedBox, this.measureContext);
                    this.measureContext.FloatingBoxesPositions[floatingBlockBox] = floatingBoxPosition;
                    if (!shouldCauseNewLayoutPass)
                    {
                        // Once one new float affects layout the flag stays set, and later floats
                        // are only positioned.
                        shouldCauseNewLayoutPass = this.ShouldCauseNewLayoutPass(floatingBlockBox);
                    }
                }
            }
            if (shouldCauseNewLayoutPass)
            {
                this.measureContext.LastBoxes = childFloatingBoxes;
            }
            return shouldCauseNewLayoutPass;
        }

        private bool ShouldCauseNewLayoutPass(FloatingBlockLayoutBox floatingBlockBox)
        {
            return floatingBlockBox.AssociatedFloatingBlock.AffectsLayout;
        }

        private void InvalidateAllChildren()
        {
            foreach (LayoutBox childBox in this.associatedBox.ChildLayoutBoxes)
            {
                childBox.InvalidateMeasure();
            }
        }

        public void InvalidateAffectedChildren(List<FloatingBlockLayoutBox> list)
        {
            foreach (LayoutBox childBox in this.associatedBox.ChildLayoutBoxes)
            {
                childBox.InvalidateMeasure();
            }
        }

        private void InvalidatePreviousBoxes(LayoutBox currentBox)
        {
            PointF boxPosition = this.measureContext.BlocksPositions[currentBox];
            float boxPositionY = boxPosition.Y;
            foreach (KeyValuePair<LayoutBox, PointF> child in this.measureContext.BlocksPositions)
            {
                PointF position = child.Value;
                // A strict comparison, so the current box and any box at the same Y are left
                // valid.
                if (position.Y < boxPositionY)
                {
                    child.Key.InvalidateMeasure();
                }
            }
        }

        /// <summary>
        /// Footnote boxes are registered before the growth check, so the check runs with them
        /// registered. If the child does not fit, the same notes are unregistered, so notes stay
        /// registered only for a child that fits. Only paragraphs and tables contribute notes.
        /// </summary>
        public void ProcessChildWithValidMeasure(LayoutBox currentBox, bool shouldProcessNotes = true)
        {
            if (shouldProcessNotes)
            {
                SectionLayoutBox parentSection = associatedBox.GetCurrentSectionBox();
                IEnumerable<NoteStartMarkerLayoutBox> noteBoxes = Enumerable.Empty<NoteStartMarkerLayoutBox>();
                if (currentBox is ParagraphLayoutBox)
                {
                    noteBoxes = (currentBox as ParagraphLayoutBox).GetChildNoteBoxes();
                }
                else if (currentBox is TableLayoutBox)
                {
                    noteBoxes = (currentBox as TableLayoutBox).GetChildNoteBoxes();
                }

                foreach (var noteBox in noteBoxes)
                {
                    parentSection.RegisterFootnoteBox(noteBox);
                }

                // Any result other than true, not only false, invalidates the child so that it is
                // measured again.
                if (this.blockContainerLayoutBox.CanGrowVertically(currentBox.DesiredSize.Height) != true)
                {
                    currentBox.InvalidateMeasure();
                    foreach (var noteBox in noteBoxes)
                    {
                        parentSection.UnregisterFootnoteBox(noteBox);
                    }
                }
            }
            else
            {
                if (this.blockContainerLayoutBox.CanGrowVertically(currentBox.DesiredSize.Height) != true)
                {
                    currentBox.InvalidateMeasure();
                }
            }
        }
    }
}
