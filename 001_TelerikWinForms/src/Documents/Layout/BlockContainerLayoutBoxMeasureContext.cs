/*
 * Holds the state of one measure pass over a block container. This state covers progress flags,
 * the available and resulting sizes, the chosen positions of floating boxes and ordinary blocks,
 * and the last floating boxes handled. Clear resets everything except AvailableSize, so a new pass
 * starts fresh while keeping its size constraint.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    class BlockContainerLayoutBoxMeasureContext
    {
        public bool MeasureCompleted { get; set; }
        public bool IsChildrenCountFixed { get; set; }
        public bool AreFloatingBlocksFixed { get; set; }
        public bool IsFragmentationSuspended { get; set; }
        /// <summary>
        /// Clear sets this to -1, but a newly constructed context starts at 0 until Clear is
        /// called.
        /// </summary>
        public int LastBlockWithFloatingBoxesIndex { get; set; }

        public SizeF AvailableSize { get; set; }
        public SizeF ContainerSize { get; set; }
       
        /// <summary>
        /// The setter is private, so the same dictionary instance is reused and is only emptied by
        /// Clear.
        /// </summary>
        public Dictionary<FloatingBlockLayoutBox, PointF> FloatingBoxesPositions { get; private set; }
        public Dictionary<LayoutBox, PointF> BlocksPositions { get; private set; }

        public List<FloatingBlockLayoutBox> LastBoxes { get; set; }

        /// <summary>
        /// True as soon as any floating box has a recorded position, whatever BlocksPositions
        /// holds.
        /// </summary>
        public bool HasFloatingBlocks
        {
            get { return FloatingBoxesPositions.Count > 0; }
        }

        public BlockContainerLayoutBoxMeasureContext()
        {
            FloatingBoxesPositions = new Dictionary<FloatingBlockLayoutBox, PointF>();
            BlocksPositions = new Dictionary<LayoutBox, PointF>();
        }

        /// <summary>
        /// AvailableSize is deliberately not reset here; ContainerSize goes back to SizeF.Empty.
        /// </summary>
        public virtual void Clear()
        {
            MeasureCompleted = false;
            IsChildrenCountFixed = false;
            LastBlockWithFloatingBoxesIndex = -1;
            AreFloatingBlocksFixed = false;
            IsFragmentationSuspended = false;
         
            FloatingBoxesPositions.Clear();
            BlocksPositions.Clear();
            ContainerSize = SizeF.Empty;
            
            LastBoxes = null;
        }
    }
}
