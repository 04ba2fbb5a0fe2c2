/*
 * Draws the leader glyph for a tab formatting symbol and tells the UI layer when it must be
 * redrawn. On the first GetUIElements call it caches the span, the paragraph and the tab stop's
 * leader, position and width, then takes a tab text block from UIHelper. IsInvalidated compares
 * those cached values with the live layout box. Arrange places the block at the box's top-left
 * corner, shifted by the view offset. ReleaseElements returns the block to the context's object
 * pool, so GetUIElements must run first to set CurrentUpdateContext.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.TextBlocks;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
    public class TabLeaderSymbolUIProvider : FormattingSymbolUIProviderBase
    {
        /// <summary>
        /// Any change since the cached values were taken makes the provider stale: a changed span
        /// or parent paragraph, a toggled formatting-symbols setting, a different leader, position
        /// or box width. A missing tab stop skips only the leader and position checks; the width is
        /// still compared.
        /// </summary>
        public override bool IsInvalidated
        {
            get
            {
                var tabLeaderSymbol = this.FormattingSymbolBox.AssociatedSpan;
                if (base.IsInvalidatedFlag)
                {
                    return true;
                }
                if (tabLeaderSymbol != this.AssociatedSpan || 
                    tabLeaderSymbol.Parent != this.AssociatedParagraph)
                {
                    return true;
                }
                if (this.CurrentUpdateContext.Presenter.Owner.Document.ShowFormattingSymbols != this.ShowFormattingSymbolsLastEvaluatedValue)
                {
                    return true;
                }
                if (this.FormattingSymbolBox.TabStop != null && this.FormattingSymbolBox.TabStop.TabStopLeader != this.TabStopLeaderLastEvaluatedValue)
                {
                    return true;
                }
                if (this.FormattingSymbolBox.TabStop != null && this.FormattingSymbolBox.TabStop.Position != this.TabStopPositionLastEvaluatedValue)
                {
                    return true;
                }
                if (this.TabStopWidthLastEvaluatedValue != this.FormattingSymbolBox.BoundingRectangle.Width)
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Pooled block that draws the leader; null until GetUIElements creates it and again after
        /// ReleaseElements.
        /// </summary>
        public IRadTextBlock TabSymbolTextBlock { get; private set; }

        public bool ShowFormattingSymbolsLastEvaluatedValue { get; private set; }

        public TabStopLeader TabStopLeaderLastEvaluatedValue { get; private set; }

        public double TabStopPositionLastEvaluatedValue { get; private set; }

        public double TabStopWidthLastEvaluatedValue { get; private set; }

        public TabLeaderSymbolUIProvider(FormattingSymbolLayoutBox formattingSymbolLayoutBox)
        {
            this.FormattingSymbolBox = formattingSymbolLayoutBox;
        }

        public override IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
        {
            this.CurrentUpdateContext = context;

            // The block is created once; later calls just yield the cached element until
            // ReleaseElements clears it.
            if (this.TabSymbolTextBlock == null)
            {
                this.AssociatedSpan = this.FormattingSymbolBox.AssociatedSpan;
                this.AssociatedParagraph = this.AssociatedSpan.Parent as Paragraph;

                // A block is only built for a real tab symbol whose tab stop is among the
                // paragraph's actual tab stops, queried with float.MaxValue as the width.
                // Otherwise no block is made and nothing is yielded.
                if (this.FormattingSymbolBox.FormattingSymbol == FormattingSymbols.Tab
                        && this.AssociatedParagraph != null && this.AssociatedParagraph.GetActualTabStops().GetTabStopsByWidth(float.MaxValue).Contains(this.FormattingSymbolBox.TabStop))
                {
                    // These snapshots are what IsInvalidated later compares against the live tab
                    // stop and box.
                    this.TabStopLeaderLastEvaluatedValue = this.FormattingSymbolBox.TabStop.TabStopLeader;
                    this.TabStopPositionLastEvaluatedValue = this.FormattingSymbolBox.TabStop.Position;
                    this.TabStopWidthLastEvaluatedValue = this.FormattingSymbolBox.BoundingRectangle.Width;
                    
                    if (this.TabSymbolTextBlock == null)
                    {
                        this.TabSymbolTextBlock = UIHelper.CreateTabRun(this.FormattingSymbolBox, context);                        
                    }
                }

                if (UIHelper.ShouldOverrideHyperlinkStyle(this.AssociatedSpan))
                {
                    UIHelper.OverrideHyperlinkStyle(this.AssociatedSpan, this.TabSymbolTextBlock);
                }
            }
           
            if (this.TabSymbolTextBlock != null) yield return this.TabSymbolTextBlock.GetUIElement();
        }

        /// <summary>
        /// Clears the span and paragraph links so IsInvalidated reports a mismatch until the next
        /// GetUIElements call rebuilds them.
        /// </summary>
        public override void ReleaseElements()
        {
            this.AssociatedSpan = null;
            this.AssociatedParagraph = null;
            if (this.TabSymbolTextBlock != null)
            {
                this.CurrentUpdateContext.ObjectPool.ReleaseObject(this.TabSymbolTextBlock, ObjectPool.PoolId.GeneralPool);
                this.TabSymbolTextBlock = null;
            }
        }

        public override void Arrange(UILayerUpdateContext uILayerUpdateContext)
        {
            // Nothing is positioned unless a block exists, the symbol is a tab and a paragraph was
            // found.
            if (this.TabSymbolTextBlock != null && this.FormattingSymbolBox.FormattingSymbol == FormattingSymbols.Tab && this.AssociatedParagraph != null)
            {
                // Passing true skips the vertical centering branch, so the block sits at the box's
                // top-left corner.
                Point offset = this.CalculateOffset(uILayerUpdateContext, true);
                UIHelper.SetTextBlockPosition(this.TabSymbolTextBlock, offset.X, offset.Y);
            }
        }

        /// <summary>
        /// Converts the box's control coordinates to view coordinates. For example, Left 120 with
        /// ViewOffset.X 20 gives X 100.
        /// </summary>
        private Point CalculateOffset(UILayerUpdateContext uILayerUpdateContext, bool isTabSymbol = false)
        {
            Point offset = new Point();
            offset.X = this.FormattingSymbolBox.ControlBoundingRectangle.Left - uILayerUpdateContext.ViewOffset.X;
            offset.Y = this.FormattingSymbolBox.ControlBoundingRectangle.Top - uILayerUpdateContext.ViewOffset.Y;

            Point result = offset;

            // When not drawing the tab symbol itself, the fixed-size tab glyph is right-aligned
            // inside the box's desired width. It is centred vertically between the line top and
            // its baseline offset.
            if (this.FormattingSymbolBox.FormattingSymbol == FormattingSymbols.Tab && !isTabSymbol)
            {
                SizeF desiredSize = this.FormattingSymbolBox.DesiredSize;
                Size size = UIHelper.TabTextBlockSize;

                result.X += desiredSize.Width - size.Width;
                result.Y = DocumentPositionLocationHelper.GetLineY(this.FormattingSymbolBox) - uILayerUpdateContext.ViewOffset.Y + (this.FormattingSymbolBox.LineInfo.BaselineOffset - size.Height) / 2.0;
            }

            return result;
        }
    }
}
