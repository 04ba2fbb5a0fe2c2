/*
 * Builds, on demand, the lists of layout boxes a UI layer needs during one update: every box whose
 * absolute bounds intersect the view port, a filtered set of text spans, and the floating blocks
 * either near the view port or across the current section. Absolute bounds come from adding each
 * box's local rectangle to its parent's absolute origin during a recursive walk from the
 * document's root layout box. Both lists are built on first request and then cached for the life
 * of the context, so a context describes one snapshot of layout and view state.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class UILayerUpdateContext
    {
        /// <summary>
        /// Span boxes for these symbols are dropped by GetVisibleTextLayoutBoxes, so paragraph
        /// ends, line breaks and page breaks are not handed out as text.
        /// </summary>
        internal static readonly HashSet<FormattingSymbols> FORMATTING_SYMBOLS_TO_SKIP = new HashSet<FormattingSymbols>()
        {
            FormattingSymbols.Enter,
            FormattingSymbols.LineBreak,
            FormattingSymbols.PageBreak
        };

        /// <summary>
        /// Null until GetVisibleLayoutBoxes first runs; afterwards reused, so later layout changes
        /// are not reflected in this context.
        /// </summary>
        List<LayoutBox> visibleBoxes;
        /// <summary>
        /// Null until GetVisibleFloatingBlocks first runs; the mode chosen by
        /// FilterFloatingBlocksWithViewPort at that moment is baked into the cached list.
        /// </summary>
        List<FloatingBlockLayoutBox> floatingBlockBoxes;

        /// <summary>
        /// presenter.Owner is dereferenced here, so presenter and its owner must be non-null.
        /// </summary>
        public UILayerUpdateContext(PointF? viewOffset, RectangleF viewPort, IUILayerContainer presenter, SectionLayoutBox currentSection)
        {
            if (viewOffset.HasValue)
            {
                this.ViewOffset = viewOffset.Value;
            }
            else
            {
                // Without an explicit offset the view port's top-left corner serves as the offset.
                this.ViewOffset = viewPort.Location;
            }

            this.ViewPort = viewPort;
            this.Presenter = presenter;
            this.UIRegistry = presenter.Owner.GetUIProviderRegistry();
            this.ObjectPool = this.UIRegistry.ObjectPool;
            this.CurrentSectionBox = currentSection;
        }

        public PointF ViewOffset { get; private set; }
        public RectangleF ViewPort { get; private set; }
        public IUILayerContainer Presenter { get; private set; }
        internal ObjectPool ObjectPool { get; private set; }
        internal UIProviderRegistry UIRegistry { get; private set; }

        public SectionLayoutBox CurrentSectionBox { get; private set; }

        /// <summary>
        /// Should the floating blocks UI be filtered with the view port.
        /// </summary>
        public bool FilterFloatingBlocksWithViewPort { get; set; }

        /// <summary>
        /// The result is listed in depth-first, parent-before-child order of the layout tree.
        /// </summary>
        public IEnumerable<LayoutBox> GetVisibleLayoutBoxes()
        {
            if (this.visibleBoxes == null)
            {
                this.visibleBoxes = new List<LayoutBox>();
                // RectangleF.Empty gives a (0,0) origin, so the root's local rectangle is taken as
                // its absolute position.
                this.CollectVisibleBoxes(this.Presenter.Owner.Document.DocumentLayoutBox, RectangleF.Empty);
            }

            return this.visibleBoxes;
        }

        public IEnumerable<T> GetVisibleLayoutBoxes<T>()
            where T : LayoutBox
        {
            return this.GetVisibleLayoutBoxes().Where(box => box is T).Select(box => (T)box);
        }

        /// <summary>
        /// The cast is checked with "is" before filter runs, so filter only ever sees boxes of type
        /// T.
        /// </summary>
        public IEnumerable<T> GetVisibleLayoutBoxes<T>(Predicate<T> filter)
            where T : LayoutBox
        {
            return this.GetVisibleLayoutBoxes().Where(box => box is T && filter((T)box)).Select(box => (T)box);
        }

        public IEnumerable<SpanLayoutBox> GetVisibleTextLayoutBoxes()
        {
            return this.GetVisibleLayoutBoxes<SpanLayoutBox>(this.SpanBoxFormattingSymbolsFilter);
        }

        /// <summary>
        /// Non-symbol spans always pass; symbol spans pass unless their symbol is in
        /// FORMATTING_SYMBOLS_TO_SKIP.
        /// </summary>
        bool SpanBoxFormattingSymbolsFilter(SpanLayoutBox box)
        {
            FormattingSymbolLayoutBox symbolSpan = box as FormattingSymbolLayoutBox;
            if (symbolSpan != null)
            {
                return !FORMATTING_SYMBOLS_TO_SKIP.Contains(symbolSpan.FormattingSymbol);
            }

            return true;
        }

        void CollectVisibleBoxes(LayoutBox layoutBox, RectangleF parentBounds)
        {
            RectangleF localBounds = layoutBox.LocalBoundingRectangle;
            // Example: a parent at absolute (10,20) with a child whose local rectangle starts at
            // (5,5) gives the child an absolute origin of (15,25), keeping its own size.
            PointF position = new PointF(parentBounds.Left + localBounds.Left, parentBounds.Top + localBounds.Top);
            RectangleF globalBounds = new RectangleF(position, localBounds.Size);

            bool isVisible = globalBounds.IntersectsWith(this.ViewPort);
            if (isVisible)
            {
                this.visibleBoxes.Add(layoutBox);
            }

            // A box that bounds its children and is off-screen cannot contain visible children, so
            // its subtree is skipped; boxes that don't bound children are always descended,
            // because their children may lie outside them.
            if (!layoutBox.BoundsChildBoxes || isVisible)
            {
                foreach (LayoutBox child in layoutBox.ChildLayoutBoxes)
                {
                    this.CollectVisibleBoxes(child, globalBounds);
                }
            }
        }

        public IEnumerable<FloatingBlockLayoutBox> GetVisibleFloatingBlocks()
        {
            if (this.floatingBlockBoxes == null)
            {
                this.floatingBlockBoxes = new List<FloatingBlockLayoutBox>();
                this.CollectFloatingBlocksBoxes();
            }

            return this.floatingBlockBoxes;
        }

        /// <summary>
        /// Set FilterFloatingBlocksWithViewPort before the first call to GetVisibleFloatingBlocks,
        /// since the result is cached.
        /// </summary>
        void CollectFloatingBlocksBoxes()
        {
            if (this.FilterFloatingBlocksWithViewPort)
            {
                CollectVisibleFloatingBlocksBoxes(this.Presenter.Owner.Document.DocumentLayoutBox, RectangleF.Empty);
            }
            else
            {
                // Collects every floating block in the current section regardless of the view
                // port; a null section yields an empty list.
                this.CollectSectionFloatingBlocksBoxes(this.CurrentSectionBox);
            }
        }

        /// <summary>
        /// Same absolute-bounds walk and pruning as CollectVisibleBoxes, but only floating blocks
        /// are kept.
        /// </summary>
        void CollectVisibleFloatingBlocksBoxes(LayoutBox layoutBox, RectangleF parentBounds)
        {
            RectangleF localBounds = layoutBox.LocalBoundingRectangle;
            PointF position = new PointF(parentBounds.Left + localBounds.Left, parentBounds.Top + localBounds.Top);
            RectangleF globalBounds = new RectangleF(position, localBounds.Size);

            bool isVisible = globalBounds.IntersectsWith(this.ViewPort);
            if (isVisible && layoutBox is FloatingBlockLayoutBox)
            {
                this.floatingBlockBoxes.Add((FloatingBlockLayoutBox)layoutBox);
            }

            if (!layoutBox.BoundsChildBoxes || isVisible)
            {
                foreach (LayoutBox child in layoutBox.ChildLayoutBoxes)
                {
                    this.CollectVisibleFloatingBlocksBoxes(child, globalBounds);
                }
            }
        }

        void CollectSectionFloatingBlocksBoxes(LayoutBox layoutBox)
        {
            if (layoutBox == null)
            {
                return;
            }
            
            if (layoutBox is FloatingBlockLayoutBox)
            {
                this.floatingBlockBoxes.Add((FloatingBlockLayoutBox)layoutBox);
            }

            foreach (LayoutBox child in layoutBox.ChildLayoutBoxes)
            {
                this.CollectSectionFloatingBlocksBoxes(child);
            }
        }
    }
}
