/*
 * Shows a rich text document as pages, keeping a DocumentPagePresenter on a canvas only for the
 * pages that overlap the current viewport. MeasureOverride drives each pass: it measures and
 * arranges the document for its layout mode, records the viewport size, and asks the
 * PagesLayoutManager for the page layout and the visible page infos. It then adds or removes page
 * presenters to match those infos, and ArrangeOverride sets the scroll bars from the layout
 * manager's content size. Caret, focus and proofing calls go to the presenter whose
 * SectionBoxIndex matches the caret's section box. Document events are subscribed in
 * DoOnDocumentChanged and removed in DoOnDocumentChanging; they trigger relayout and scrolling to
 * the caret.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinControls;
using Telerik.WinControls.ElementTree;
using Telerik.WinControls.UI;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /* Render only pages that are shown in the current view
     * 
     */

    public class DocumentPrintLayoutPresenter : DocumentPresenterBase
    {
        private static readonly string DropPositionMarkerName = "DropPositionMarker";

        /// <summary>
        /// Places the pages. It supplies the content size and page margins, lists the visible page
        /// infos, and converts between view and document coordinates. It is created with this
        /// presenter in the constructor.
        /// </summary>
        private PagesLayoutManager pagesLayoutManager;
        /// <summary>
        /// Set from the available size in MeasureOverride. GetViewport and the layout updates read
        /// it.
        /// </summary>
        private Size viewportSize;

        /// <summary>
        /// Holds one DocumentPagePresenter per visible page. Each one is placed at its page's view
        /// bounds minus the current scroll offsets. This canvas is the presenter's Content.
        /// </summary>
        private Canvas editorCanvas;
        /// <summary>
        /// Added to this presenter's own Children rather than to editorCanvas, so clearing the
        /// canvas in CleanUI does not remove it. It starts collapsed.
        /// </summary>
        private DropPositionMarker dropPositionMarker;

        /// <summary>
        /// The scrollable extent is the whole laid-out content height from the layout manager, not
        /// the viewport height.
        /// </summary>
        public override double ScrollableHeight
        {
            get
            {
                return this.pagesLayoutManager.ContentSize.Height;
            }
        }

        public override double ScrollableWidth
        {
            get
            {
                return this.pagesLayoutManager.ContentSize.Width;
            }
        }

        /// <summary>
        /// The getter reads only the first page presenter and returns true when the canvas has no
        /// children. The setter pushes the value to the presenters that exist now; presenters
        /// created later take Owner.IsFocusable in InitPagePresenter instead.
        /// </summary>
        public override bool IsFocusable
        {
            get
            {
                foreach (DocumentPagePresenter presenter in this.editorCanvas.Children)
                {
                    return presenter.IsFocusable;
                }

                return true;
            }

            set
            {
                foreach (DocumentPagePresenter presenter in this.editorCanvas.Children)
                {
                    presenter.IsFocusable = value;
                }
            }
        }

        /// <summary>
        /// Setting the margin forces a full layout update, because page positions and content size
        /// depend on it.
        /// </summary>
        public SizeF PagePresentersMargin
        {
            get
            {
                return this.pagesLayoutManager.PagePresentersMargin;
            }
            set
            {
                this.pagesLayoutManager.PagePresentersMargin = value;
                this.InvalidateAndUpdateLayout(true);
            }
        }

        public override bool IsFocused
        {
            get
            {
                // A presenter taken out of its editor's element tree (its caret update was
                // deferred past that) has no focus.
                if (this.ElementTree == null)
                {
                    return false;
                }

                // Focus counts only when the tree's focused element is the caret UI of the page
                // holding the caret. Focus on any other page or element reads as not focused.
                object focusedElement = this.ElementTree.ComponentTreeHandler.Behavior.FocusedElement;
                DocumentPagePresenter presenter = this.GetFocusedPresenter();
                if (presenter != null && focusedElement == (object)presenter.GetCaretUI())
                {
                    return true;
                }

                return false;
            }
        }

        internal TableAdornerInfo TableAdornerInfo { get; private set; }

        /// <summary>
        /// Enumerates lazily over the live canvas children and skips any child that is not a page
        /// presenter. Callers that add or remove canvas children must first collect what they need,
        /// as UpdateVisiblePagePresenters does.
        /// </summary>
        internal IEnumerable<DocumentPagePresenter> VisiblePages
        {
            get
            {
                foreach (UIElement child in this.editorCanvas.Children)
                {
                    var documentPagePresenter = child as DocumentPagePresenter;
                    if (documentPagePresenter != null)
                    {
                        yield return documentPagePresenter;
                    }
                }
            }
        }

        internal Size ViewportSize
        {
            get
            {
                return this.viewportSize;
            }
            set
            {
                // Assigns only when width or height differs, so setting an equal size leaves the
                // field as it is.
                if ((this.viewportSize.Width != value.Width) || (this.viewportSize.Height != value.Height))
                {
                    this.viewportSize = value;
                }
            }
        }

        public DocumentPrintLayoutPresenter()
        {
            // The canvas exists and is set as Content before the layout manager is built around
            // this presenter and before any page presenter is added to it.
            this.editorCanvas = new Canvas();
            this.Content = this.editorCanvas;
            this.HorizontalAlignment = Telerik.WinControls.RichTextEditor.UI.HorizontalAlignment.Center;
            this.pagesLayoutManager = new PagesLayoutManager(this);

            this.TableAdornerInfo = new TableAdornerInfo();
            this.dropPositionMarker = new DropPositionMarker();
            this.dropPositionMarker.Visibility = ElementVisibility.Collapsed;
            this.Children.Add(this.dropPositionMarker);
        }

        /// <summary>
        /// Any caret move runs the full refresh: layout, scroll to the caret, current styles, caret
        /// focus and caret size.
        /// </summary>
        void CarretPosition_LocationChanged(object sender, EventArgs e)
        {
            this.DoOnCaretLocationChanged();
        }

        void Document_PresentationChanged(object sender, EventArgs e)
        {
            // Invalidating measure makes MeasureOverride run again, and that pass re-lays out the
            // document and rebuilds the set of visible page presenters.
            this.InvalidateMeasure();
            this.InvalidateArrange();
        }

        void Document_Arranged(object sender, EventArgs e)
        {
            // After every document arrange, the caret is resized on its page and hidden on all
            // other pages.
            this.UpdateCaretSize();
        }

        public override void HandlePageUp()
        {
            Size scaledPageSize = this.GetScaledPageSize();
            // The step is one viewport height less a scaled 16-pixel overlap, but never more than
            // one scaled page. For example, ActualHeight 600, scale 1 and page height 1056 give
            // min(584, 1056) = 584.
            float offset = (float)Math.Min(this.ActualHeight - 16 * ScaleFactor.Height, scaledPageSize.Height);
            Point positionInView;
            DocumentPosition position;
            // The caret's view point is moved up by the step and converted back into a document
            // point before any scrolling happens. If either conversion fails, nothing changes.
            if (!this.GetViewPointFromDocumentPoint(this.Owner.Document.CaretPosition.Location, out positionInView, out position))
            {
                return;
            }
            positionInView.Y -= offset;

            Telerik.WinForms.Documents.Model.PointF locationInDocument;
            if (!this.pagesLayoutManager.GetDocumentPointFromViewPoint(positionInView, out locationInDocument, false))
            {
                return;
            }

            Size contentSize = this.pagesLayoutManager.ContentSize;
            // When all content fits in the view there is nothing to scroll, so the caret is also
            // left where it was.
            if (contentSize.Height <= this.ActualHeight)
            {
                return;
            }

            this.VerticalScrollOffset -= offset;
            // The offset is clamped at the top, and the scroll bar is set to match before the
            // layout is updated and the caret is moved to the new point.
            this.VerticalScrollOffset = Math.Max(this.VerticalScrollOffset, 0);
            this.Owner.VerticalScrollBar.Value = (int)this.VerticalScrollOffset;

            this.InvalidateAndUpdateLayout(false);

            this.Owner.Document.CaretPosition.SetPosition(locationInDocument);
        }

        public override void HandlePageDown()
        {
            Size scaledPageSize = this.GetScaledPageSize();
            // Uses the same step as HandlePageUp: a viewport less a scaled 16-pixel overlap,
            // capped at one scaled page.
            float offset = (float)Math.Min(this.ActualHeight - 16 * ScaleFactor.Height, scaledPageSize.Height);
            Point positionInView;
            DocumentPosition position;
            if (!this.GetViewPointFromDocumentPoint(this.Owner.Document.CaretPosition.Location, out positionInView, out position))
            {
                return;
            }
            positionInView.Y += offset;

            Telerik.WinForms.Documents.Model.PointF locationInDocument;
            if (!this.pagesLayoutManager.GetDocumentPointFromViewPoint(positionInView, out locationInDocument, false))
            {
                return;
            }

            Size contentSize = this.pagesLayoutManager.ContentSize;
            if (contentSize.Height <= this.ActualHeight)
            {
                return;
            }

            // A copy is moved to the new point, so the real caret is changed only once, after
            // scrolling.
            DocumentPosition caretPosition = new DocumentPosition(this.Owner.Document.CaretPosition);
            caretPosition.SetPosition(locationInDocument);

            // If the computed point lands on the caret's current position, the caret could not
            // advance. When its paragraph ends in a section or page break symbol, the copy is
            // moved just past that break, so Page Down crosses onto the next page.
            if (this.Owner.Document.CaretPosition == caretPosition)
            {
                var children = caretPosition.GetCurrentParagraphBox().Children;
                FormattingSymbolLayoutBox symbol = children.ElementAt(children.Count - 1) as FormattingSymbolLayoutBox;
                if (symbol != null)
                {
                    if (symbol.IsSectionBreak || symbol.IsPageBreak)
                    {
                        caretPosition.MoveToInline(symbol, 0);
                        caretPosition.MoveToNext();
                    }
                }
            }

            this.VerticalScrollOffset += offset;
            // Clamped so the view's bottom does not pass the content's end. For example, content
            // 3000, ActualHeight 600 and offset 2200 + 584 give min(2784, 2400) = 2400.
            this.VerticalScrollOffset = Math.Min(this.VerticalScrollOffset, this.pagesLayoutManager.ContentSize.Height - this.ActualHeight);
            this.Owner.VerticalScrollBar.Value = (int)this.VerticalScrollOffset;

            this.InvalidateAndUpdateLayout(false);

            this.Owner.Document.CaretPosition.SetPosition(caretPosition.Location);
        }

        public override void UpdateProofingTextDecoration()
        {
            // Only pages that currently have a presenter are refreshed.
            foreach (DocumentPagePresenter presenter in this.VisiblePages)
            {
                presenter.UpdateProofingTextDecoration();
            }
        }

        public override void RecreateUI()
        {
            // Discards every page presenter and then has the owner update its layout. Page
            // presenters are only created in UpdateVisiblePagePresenters during MeasureOverride.
            this.CleanUI();
            this.Owner.UpdateEditorLayout();
        }

        #region Events

        public override void DoOnDocumentChanging()
        {
            base.DoOnDocumentChanging();

            // Handlers are detached from the outgoing document before it is replaced, so its later
            // events no longer reach this presenter. The presenters built from its layout are then
            // cleared.
            if (this.Owner.Document != null)
            {
                this.Owner.Document.PresentationChanged -= Document_PresentationChanged;
                this.Owner.Document.DocumentArranged -= Document_Arranged;
                this.Owner.Document.CaretPosition.LocationChanged -= CarretPosition_LocationChanged;
            }

            this.CleanUI();
        }

        public override void DoOnDocumentChanged()
        {
            base.DoOnDocumentChanged();

            if (this.Owner.Document == null)
            {
                return;
            }

            // These three subscriptions are the ones DoOnDocumentChanging removes; the two lists
            // must stay in step.
            this.Owner.Document.PresentationChanged += Document_PresentationChanged;
            this.Owner.Document.DocumentArranged += Document_Arranged;
            this.Owner.Document.CaretPosition.LocationChanged += CarretPosition_LocationChanged;

            // Forces a layout pass for the new document so its pages and presenters exist before
            // the caret is handled.
            this.Owner.InvalidateMeasure(true);
            this.Owner.UpdateLayout();

            if (this.Owner.Document != null)
            {
                // The caret refresh is queued on the dispatcher. When it runs, the owner and
                // document are checked again because either may have changed by then.
                this.Owner.Dispatcher.BeginInvoke(new Action(() =>
                {
                    if (this.Owner != null && this.Owner.Document != null)
                    {
                        DoOnCaretLocationChanged();
                    }
                }));
            }
        }

        #endregion

        public Caret Caret
        {
            get
            {
                // Null when the caret's page has no presenter, for example when that page is
                // scrolled out of view.
                DocumentPagePresenter presenter = this.GetFocusedPresenter();
                if (presenter != null)
                {
                    return presenter.Caret;
                }

                return null;
            }
        }

        public override void ShowCaret()
        {
            // Does nothing when the caret's page has no presenter.
            DocumentPagePresenter presenter = this.GetFocusedPresenter();
            if (presenter != null)
            {
                presenter.ShowCaret();
            }
        }

        public override void HideCaret()
        {
            DocumentPagePresenter presenter = this.GetFocusedPresenter();
            if (presenter != null)
            {
                presenter.HideCaret();
            }
        }

        /// <summary>
        /// Returns a 1-based page number. It keeps the lowest visible SectionBoxIndex, unless a
        /// visible page holds the caret, in which case that page wins. For visible pages 3, 4 and 5
        /// with the caret on 4, it returns 5; with the caret on page 9, it returns 4.
        /// </summary>
        public override int GetCurrentPage()
        {
            int currentPage = int.MaxValue;
            foreach (DocumentPagePresenter presenter in this.VisiblePages)
            {
                if (this.Owner.Document.CaretPosition.GetCurrentSectionBox() == null)
                {
                    continue;
                }
                currentPage = Math.Min(currentPage, presenter.SectionBoxIndex);

                if (presenter.SectionBoxIndex == this.Owner.Document.CaretPosition.GetCurrentSectionBox().ChildIndex)
                {
                    currentPage = presenter.SectionBoxIndex;
                    break;
                }
            }

            return currentPage + 1;
        }

        public override DocumentPosition GetDocumentPositionFromViewPoint(Point viewPoint)
        {
            // If the view point cannot be converted, the position stays wherever a new
            // DocumentPosition starts in this document.
            DocumentPosition result = new DocumentPosition(this.Owner.Document);
            Telerik.WinForms.Documents.Model.PointF locationInSection;
            if (this.pagesLayoutManager.GetDocumentPointFromViewPoint(viewPoint, out locationInSection, true))
            {
                result.SetPosition(locationInSection);
            }

            return result;
        }

        public override Point GetDocumentPointFromViewPoint(Point viewPoint)
        {
            Telerik.WinForms.Documents.Model.PointF locationInSection;
            // The success flag is ignored, so the caller gets whatever point the layout manager
            // wrote out.
            this.pagesLayoutManager.GetDocumentPointFromViewPoint(viewPoint, out locationInSection, true);

            return locationInSection.ToPoint();
        }

        public override Point GetViewPointFromDocumentPosition(DocumentPosition position)
        {
            Point viewPoint;
            // The success flag is ignored here as well, and the out value is returned as written.
            this.pagesLayoutManager.GetViewPointFromDocumentPoint(position, out viewPoint, true);

            return viewPoint;
        }

        /// <summary>
        /// Widens a page so a comments column fits in its right margin, but only when comments are
        /// shown. For example, with width 816, a paged right margin of 96 and a minimum column of
        /// 300: 816 + (300 − 96) = 1020. A margin of 400 adds nothing. Outside Paged mode the
        /// margin counts as 0, so the full minimum width is added.
        /// </summary>
        internal static float CalculatePageRectangleWidth(RadDocument document, SectionLayoutBox sectionBox, float currentWidth,
           float commentsColumnMinWidth, bool showComments)
        {
            if (!showComments)
            {
                return currentWidth;
            }

            float result = currentWidth;
            float sectionRight = 0;

            if (document.LayoutMode == DocumentLayoutMode.Paged)
            {
                Telerik.WinForms.Documents.Layout.Padding pageMargin = sectionBox.AssociatedSection.PageMargin;
                sectionRight = pageMargin.Right;
            }

            float right = Math.Max(sectionRight, commentsColumnMinWidth);
            result += right - sectionRight;

            return result;
        }

        /// <summary>
        /// Returns null for a note whose range end or start is missing, or whose start is neither
        /// an endnote start nor a footnote start.
        /// </summary>
        private NoteLayoutInfo GetNoteLayoutInfo(Note note)
        {
            if (note == null || note.AssociatedRangeEnd == null || note.AssociatedRangeEnd.Start == null)
            {
                return null;
            }

            EndnoteRangeStart endnoteStart = note.AssociatedRangeEnd.Start as EndnoteRangeStart;
            FootnoteRangeStart footnoteStart = note.AssociatedRangeEnd.Start as FootnoteRangeStart;

            NoteLayoutInfo info = null;
            if (endnoteStart != null)
            {
                // Searches every layout box of every section and takes the first one that has
                // layout info for this note start.
                info = Owner.Document.Sections.SelectMany(s => s.GetAssociatedLayoutBoxes()).Select(sb => ((SectionLayoutBox)sb).GetEndnoteLayoutInfo(endnoteStart)).FirstOrDefault(f => f != null);
            }
            else if (footnoteStart != null)
            {
                info = Owner.Document.Sections.SelectMany(s => s.GetAssociatedLayoutBoxes()).Select(sb => ((SectionLayoutBox)sb).GetFootnoteLayoutInfo(footnoteStart)).FirstOrDefault(f => f != null);
            }

            return info;
        }

        public override void ScrollToNote(Note note)
        {
            NoteLayoutInfo info = this.GetNoteLayoutInfo(note);
            if (info == null)
            {
                return;
            }

            Point positionInView;
            // The note's bounding rectangle is mapped from its containing section box into view
            // coordinates. The note body's desired height serves as the line height, so the whole
            // note is brought into view.
            if (this.pagesLayoutManager.GetViewPointFromPointInSection(info.BoundingRectangle.Location.ToPoint(), info.ContainingSectionBox, false, out positionInView))
            {
                float lineHeight = note.Body.DesiredSize.Height;
                this.ScrollToPointInView(positionInView, lineHeight);
            }
        }

        public override void UpdateScrollOffsetFromDocumentPosition(DocumentPosition documentPosition)
        {
            // While a note is selected, caret movement does not scroll the view.
            if (this.Owner.SelectedNote != null)
            {
                return;
            }

            Point positionInView;
            if (!this.pagesLayoutManager.GetViewPointFromDocumentPoint(documentPosition, out positionInView, false))
            {
                return;
            }

            this.UpdateScrollOffsetFromPositionInView(documentPosition, positionInView);
        }

        private Rect GetViewport()
        {
            // The viewport is in content coordinates: its origin is the current scroll offsets,
            // and its size is the one recorded in MeasureOverride.
            return new Rect(new Point(this.HorizontalScrollOffset, this.VerticalScrollOffset), this.ViewportSize);
        }

        private void UpdateVisiblePagePresenters()
        {
            Telerik.WinForms.Documents.Model.RectangleF viewport = (Telerik.WinForms.Documents.Model.RectangleF)GetViewport();

            // Presenters for pages that have left the viewport are gathered into a list first,
            // because VisiblePages enumerates the canvas children live and removing during that
            // enumeration would change the collection.
            List<DocumentPagePresenter> unusedPagePresenters = new List<DocumentPagePresenter>();
            IEnumerable<PageLayoutInfo> pageInfos = this.pagesLayoutManager.GetVisiblePageInfos(viewport);
            foreach (var presenter in this.VisiblePages)
            {
                if (!pageInfos.Any(info => info.PageIndex == presenter.SectionBoxIndex))
                {
                    unusedPagePresenters.Add(presenter);
                }
            }

            foreach (var presenter in unusedPagePresenters)
            {
                this.RemovePresenter(presenter);
            }

            // A single scale transform is built and shared by every visible presenter on this
            // pass.
            ScaleTransform renderTransform = new ScaleTransform();
            renderTransform.ScaleX = this.ScaleFactor.Width;
            renderTransform.ScaleY = this.ScaleFactor.Height;

            foreach (var info in pageInfos)
            {
                // A page keeps its existing presenter when one has a matching SectionBoxIndex.
                // Otherwise a new presenter is created for it.
                DocumentPagePresenter presenter = this.VisiblePages.FirstOrDefault(p => (p.SectionBoxIndex == info.PageIndex));
                if (presenter == null)
                {
                    presenter = this.InitPagePresenter(info.SectionBox);
                }

                presenter.RenderTransform = renderTransform;
                presenter.InvalidateMeasure();
                presenter.InvalidateArrange();

                // Page bounds are in content coordinates, so the scroll offsets are subtracted to
                // get canvas coordinates. For example, a page top of 1200 with
                // VerticalScrollOffset 1000 is placed at canvas top 200.
                UIHelper.SetCanvasPosition(presenter, info.SectionViewBounds.Left - this.HorizontalScrollOffset, info.SectionViewBounds.Top - this.VerticalScrollOffset);
                presenter.ViewportRectangle = (Telerik.WinForms.Documents.Model.RectangleF)info.ViewportRectangle;
            }
        }

        private bool UpdateScrollOffsetFromPositionInView(DocumentPosition position, Point positionInView)
        {
            // In header/footer editing, or right after a header/footer click, the view is not
            // scrolled. The last-click flag is cleared so the next caret move scrolls normally.
            if (this.Owner.IsInHeaderFooterEditMode || ((IDocumentEditorPresenterContainer)this.Owner).HeaderFooterUIContext.IsHeaderFooterLastClickSource)
            {
                ((IDocumentEditorPresenterContainer)this.Owner).HeaderFooterUIContext.SetLastClickSource(false);
                return false;
            }
            // 16 is the fallback line height when the caret has no inline box or line info.
            float lineHeight = 16;
            InlineLayoutBox currentBox = position.GetCurrentInlineBox();
			if (currentBox != null && currentBox.LineInfo != null)
			{
				lineHeight = currentBox.LineInfo.Height;
				// Shifts the point by the gap between the box's baseline offset and its line's
				// baseline offset, scaled. For example, 10 against 14 at scale 1 moves it up by 4.
				positionInView.Y += (currentBox.BaselineOffset - currentBox.LineInfo.BaselineOffset) * ScaleFactor.Height;
			}
            
            return this.ScrollToPointInView(positionInView, lineHeight);
        }

        /// <summary>
        /// Returns false without scrolling when both the point and the point one scaled line lower
        /// lie inside the viewport. Otherwise it scrolls by the least amount that brings both into
        /// view and returns true.
        /// </summary>
        private bool ScrollToPointInView(Point positionInView, float lineHeight)
        {
            float height = (float)(lineHeight * ScaleFactor.Height);
            Point pointInFinalLine = new Point(positionInView.X, positionInView.Y + height);
            // This viewport is built from ActualWidth and ActualHeight, not from the ViewportSize
            // recorded in MeasureOverride.
            Rect viewport = new Rect(this.HorizontalScrollOffset, this.VerticalScrollOffset, this.ActualWidth, this.ActualHeight);
            if (viewport.Contains(positionInView) && viewport.Contains(pointInFinalLine))
            {
                return false;
            }

            this.VerticalScrollOffset = Math.Min(this.VerticalScrollOffset, positionInView.Y);
            // The two clamps pull the offset up to the top point or down to the bottom point. For
            // example, offset 1000, height 600 and a line from 1700 to 1720 give max(min(1000,
            // 1700), 1720 − 600) = 1120.
            this.VerticalScrollOffset = Math.Max(this.VerticalScrollOffset, pointInFinalLine.Y - viewport.Height);

            this.HorizontalScrollOffset = Math.Min(this.HorizontalScrollOffset, positionInView.X);
            // Horizontal scrolling leaves a scaled 8-pixel margin at the right edge of the
            // viewport.
            this.HorizontalScrollOffset = Math.Max(this.HorizontalScrollOffset, positionInView.X - viewport.Width + 8 * ScaleFactor.Width);

            // Only finite offsets are written to the scroll bars, which take integer values.
            if (!double.IsInfinity(this.VerticalScrollOffset))
            {
                Owner.VerticalScrollBar.Value = (int)this.VerticalScrollOffset;
            }

            if (!double.IsInfinity(this.HorizontalScrollOffset))
            {
                Owner.HorizontalScrollBar.Value = (int)this.HorizontalScrollOffset;
            }

            Owner.UpdateEditorLayout();

            return true;
        }

        private bool GetViewPointFromDocumentPoint(Telerik.WinForms.Documents.Model.PointF location, out Point positionInView, out DocumentPosition position)
        {
            // A fresh position is built at the location so the real caret is not moved by the
            // lookup.
            position = new DocumentPosition(this.Owner.Document);
            position.SetPosition(location);

            return this.pagesLayoutManager.GetViewPointFromDocumentPoint(position, out positionInView, false);
        }

        private void RemovePresenter(DocumentPagePresenter child)
        {
            // When the removed page holds the caret focus, focus moves to this presenter first.
            // The page is then cleared, detached from the owner and taken off the canvas.
            if (child.CaretIsFocused())
            {
                this.Focus();
            }
            child.ClearLayers();
            child.Owner = null;
            this.editorCanvas.Children.Remove(child);
        }

        private DocumentPagePresenter InitPagePresenter(Telerik.WinForms.Documents.Layout.SectionLayoutBox sectionBox)
        {
            DocumentPagePresenter result = new DocumentPagePresenter();
            result.IsFocusable = this.Owner.IsFocusable;
            // The presenter is added to the canvas before its index and owner are set.
            // SectionBoxIndex is the key that page infos, caret lookups and GetCurrentPage match
            // against.
            this.editorCanvas.Children.Add(result);
            result.SectionBoxIndex = sectionBox.ChildIndex;
            result.Owner = this.Owner;
            // Every page shares this presenter's mouse and keyboard selection handlers.
            result.SetMouseSelectionHandler(this.MouseSelectionHandler);
            result.SetKeyboardSelectionHandler(this.KeyboardSelectionHandler);

            return result;
        }

        private void DoOnCaretLocationChanged()
        {
            // The refresh is skipped during a mouse drag selection, and also before the canvas has
            // any height, which means no layout has run yet.
            if (this.MouseSelectionHandler.IsDragging)
            {
                return;
            }

            if (this.editorCanvas.ActualHeight == 0)
            {
                return;
            }

            // The layout is updated with the current viewport before scrolling, so the caret's
            // view point is computed against current page positions.
            this.pagesLayoutManager.UpdateLayout(this.ViewportSize);
            this.UpdateScrollOffsetFromDocumentPosition(this.CaretPosition);
            this.Owner.UpdateCurrentStyles();

            if (this.IsFocused)
            {
                // The caret is refocused without forcing it, and only if the view already had
                // focus.
                this.FocusCaret(false);
            }

            this.UpdateCaretSize();
        }

        private void CleanUI()
        {
            // Does nothing when there is no owner. Each page presenter cleans up its own UI before
            // the canvas is emptied.
            if (this.Owner == null)
            {
                return;
            }

            foreach (DocumentPagePresenter presenter in this.VisiblePages)
            {
                presenter.CleanUI();
            }

            this.editorCanvas.Children.Clear();
        }

        /// <summary>
        /// Always sizes from the document's first section box, whichever page holds the caret. It
        /// returns an empty size when that box has empty bounds. The width is widened for the
        /// comments column, and both dimensions are multiplied by ScaleFactor.
        /// </summary>
        private Size GetScaledPageSize()
        {
            var sectionBox = (Telerik.WinForms.Documents.Layout.SectionLayoutBox)Owner.Document.DocumentLayoutBox.ChildLayoutBoxes.First;
            var bounds = Owner.Document.DocumentLayoutBox.ChildLayoutBoxes.First.ControlBoundingRectangle;

            Telerik.WinForms.Documents.Model.SizeF resultSize = bounds.Size;
            if (resultSize == SizeF.Empty)
            {
                return (Size)System.Drawing.SizeF.Empty;
            }

            float resultWidth = CalculatePageRectangleWidth(this.Owner.Document, sectionBox, resultSize.Width,
                (float)Owner.CommentPaneMinWidth, Owner.ShowComments);
            resultSize.Width = resultWidth;

            Size pageSize = resultSize.ToSize();
            Size result = new Size(pageSize.Width * ScaleFactor.Width, pageSize.Height * ScaleFactor.Height);
            return result;
        }

        internal Point GetCurrentScrollOffsets()
        {
            return new Point(this.HorizontalScrollOffset, this.VerticalScrollOffset);
        }

        internal void AdjustScrollOffsets()
        {
            // A WinForms scroll bar's largest reachable Value is Maximum - LargeChange + 1. The
            // offsets are kept inside that range; where the content is smaller than the view,
            // Minimum wins.
            this.HorizontalScrollOffset = Math.Min(this.HorizontalScrollOffset, this.Owner.HorizontalScrollBar.Maximum - this.Owner.HorizontalScrollBar.LargeChange + 1);
            this.HorizontalScrollOffset = Math.Max(this.HorizontalScrollOffset, this.Owner.HorizontalScrollBar.Minimum);
            this.VerticalScrollOffset = Math.Min(this.VerticalScrollOffset, this.Owner.VerticalScrollBar.Maximum - this.Owner.VerticalScrollBar.LargeChange + 1);
            this.VerticalScrollOffset = Math.Max(this.VerticalScrollOffset, this.Owner.VerticalScrollBar.Minimum);
            this.Owner.HorizontalScrollBar.Value = (int)this.HorizontalScrollOffset;
            this.Owner.VerticalScrollBar.Value = (int)this.VerticalScrollOffset;
        }

        internal void FocusCaret(bool forceFocus)
        {
            // When the caret's page has no presenter, the view is scrolled to the caret and laid
            // out so that page's presenter can be created. The lookup is then tried again.
            DocumentPagePresenter presenter = this.GetFocusedPresenter();
            if (presenter == null)
            {
                this.UpdateScrollOffsetFromDocumentPosition(CaretPosition);
                this.UpdateLayout();
                presenter = this.GetFocusedPresenter();
            }

            if (presenter != null)
            {
                presenter.FocusCaret(forceFocus);
            }
        }

        public override void FocusCaret()
        {
            this.FocusCaret(true);
        }

        public override void UpdateCaretSize()
        {
            // Only the caret's page shows a sized caret; every other visible page hides its caret,
            // so one caret appears across all pages.
            DocumentPagePresenter focusedPresenter = this.GetFocusedPresenter();
            if (focusedPresenter != null)
            {
                focusedPresenter.UpdateCaretSize();
            }

            foreach (DocumentPagePresenter pp in this.VisiblePages)
            {
                if (pp != focusedPresenter)
                {
                    pp.HideCaret();
                }
            }
        }

        /// <summary>
        /// Lookup order: the caret's section box first, then the first selection range's start,
        /// then its end. Returns null when there is no owner, no caret section box, or none of
        /// these pages is visible.
        /// </summary>
        public DocumentPagePresenter GetFocusedPresenter()
        {
            if (this.Owner == null)
            {
                return null;
            }

            SectionLayoutBox currentSectionBox = this.Owner.Document.CaretPosition.GetCurrentSectionBox();
            if (currentSectionBox == null)
            {
                return null;
            }

            foreach (DocumentPagePresenter presenter in this.VisiblePages)
            {
                if (presenter.SectionBoxIndex == currentSectionBox.ChildIndex)
                {
                    return presenter;
                }
            }

            if (this.Owner.Document.Selection.Ranges.Count > 0)
            {
                currentSectionBox = this.Owner.Document.Selection.Ranges.First.StartPosition.GetCurrentSectionBox();
                foreach (DocumentPagePresenter presenter in this.VisiblePages)
                {
                    if (presenter.SectionBoxIndex == currentSectionBox.ChildIndex)
                    {
                        return presenter;
                    }
                }

                currentSectionBox = this.Owner.Document.Selection.Ranges.First.EndPosition.GetCurrentSectionBox();
                foreach (DocumentPagePresenter presenter in this.VisiblePages)
                {
                    if (presenter.SectionBoxIndex == currentSectionBox.ChildIndex)
                    {
                        return presenter;
                    }
                }
            }

            return null;
        }

        protected override void OnOwnerChanging()
        {
            // Presenters built for the outgoing owner are cleared before the owner changes.
            base.OnOwnerChanging();

            if (this.Owner == null)
            {
                return;
            }

            this.CleanUI();
        }

        protected override void SetCaretBlinking(bool isBlinking)
        {
            // Blinking changes only while the view holds focus, and it goes to the caret's page.
            if (this.IsFocused)
            {
                DocumentPagePresenter presenter = this.GetFocusedPresenter();
                if (presenter != null)
                {
                    presenter.SetCaretBlinking(isBlinking);
                }
            }
        }

        protected override void InvalidatePresenterMeasureOverride()
        {
            // Iterates over a copied list, so changes to the canvas children during invalidation
            // do not affect the loop.
            foreach (UIElement child in this.editorCanvas.Children.Cast<UIElement>().ToList())
            {
                DocumentPagePresenter presenter = child as DocumentPagePresenter;
                if (presenter != null)
                {
                    presenter.InvalidatePresenterMeasure();
                }
            }
        }

        protected override void InvalidatePresenterArrangeOverride()
        {
            foreach (UIElement child in this.editorCanvas.Children)
            {
                DocumentPagePresenter presenter = child as DocumentPagePresenter;
                if (presenter != null)
                {
                    presenter.InvalidatePresenterArrange();
                }
            }
        }

        /// <summary>
        /// Returns an empty Rect when the caret's page has no visible presenter. Otherwise the
        /// location comes from that page canvas's bounding rectangle, and the size from the
        /// section's ActualPageSize.
        /// </summary>
        protected override Rect GetCurrentSectionBoundsInViewOverride()
        {
            Panel pageContent = null;
            SectionLayoutBox sectionBox = null;

            SectionLayoutBox caretSection = this.Owner.Document.CaretPosition.GetCurrentSectionBox();
            foreach (DocumentPagePresenter presenter in this.VisiblePages)
            {
                if (presenter.SectionBoxIndex == caretSection.ChildIndex)
                {
                    pageContent = presenter.PageCanvas;
                    sectionBox = caretSection;
                    break;
                }
            }

            if (pageContent == null)
            {
                return new Rect();
            }

            var rect = pageContent.ControlBoundingRectangle;
            System.Drawing.Point location = rect.Location;
            SizeF size = sectionBox.AssociatedSection.ActualPageSize;

            return new Rect(location.X, location.Y, size.Width, size.Height);
        }

        protected override DropPositionMarker GetDropPositionMarker()
        {
            return this.dropPositionMarker;
        }

        protected override System.Drawing.SizeF MeasureOverride(System.Drawing.SizeF availableSize)
        {
            // Flow wraps text to the available width and has unlimited height. FlowNoWrap and
            // Paged measure against the maximum document size in both directions.
            switch (this.Owner.Document.LayoutMode)
            {
                case DocumentLayoutMode.Flow:
                    this.Owner.Document.Measure(new SizeF(availableSize.Width, RadDocument.MAX_DOCUMENT_SIZE.Height));
                    break;
                case DocumentLayoutMode.FlowNoWrap:
                case DocumentLayoutMode.Paged:
                    this.Owner.Document.Measure(RadDocument.MAX_DOCUMENT_SIZE);
                    break;
            }

            // The document is arranged at its own desired size, which gives the content size the
            // layout manager builds on.
            this.Owner.Document.Arrange(new RectangleF(PointF.Empty, this.Owner.Document.DesiredSize));

            System.Drawing.SizeF documentRenderSize = (System.Drawing.SizeF)this.Owner.Document.DesiredSize;

            // An infinite available size is replaced by the document's size rounded up. For
            // example, a height of 1234.2 becomes 1235.
            if (double.IsPositiveInfinity(availableSize.Height))
            {
                availableSize.Height = (float)Math.Ceiling(documentRenderSize.Height);
            }

            if (double.IsPositiveInfinity(availableSize.Width))
            {
                availableSize.Width = (float)Math.Ceiling(documentRenderSize.Width);
            }

            this.ViewportSize = (Size)availableSize;
            this.pagesLayoutManager.UpdateLayout(this.ViewportSize);

            // The visible presenters are synced only after the layout manager has the new
            // viewport, since the visible page infos depend on it.
            this.UpdateVisiblePagePresenters();

            this.UpdateCurrentVisiblePage(this.GetCurrentPage());
            
            editorCanvas.VerticalAlignment  = RichTextEditor.UI.VerticalAlignment.Top;
            editorCanvas.HorizontalAlignment = RichTextEditor.UI.HorizontalAlignment.Left;
            // The canvas is pinned to the top-left at the available size and clipped to that
            // rectangle, so pages that are only partly in view do not draw outside it.
            editorCanvas.Width = availableSize.Width;
            editorCanvas.Height = availableSize.Height;
            editorCanvas.Clip = new RectangleGeometry { Rect = (System.Drawing.RectangleF)new Rect(new Point(), new Point(availableSize.Width, availableSize.Height)) };

			base.MeasureOverride(new System.Drawing.SizeF(availableSize.Width, availableSize.Height));

            return availableSize;
        }

        protected override System.Drawing.SizeF ArrangeOverride(System.Drawing.SizeF finalSize)
        {
            finalSize = base.ArrangeOverride(finalSize);

            // Each scroll bar compares the arranged size with the content size from the layout
            // manager, under the owner's visibility setting for that bar.
            UpdateScrollBar(finalSize.Height, this.pagesLayoutManager.ContentSize.Height, Owner.VerticalScrollBar, this.Owner.VerticalScrollBarVisibility);
            UpdateScrollBar(finalSize.Width, this.pagesLayoutManager.ContentSize.Width, Owner.HorizontalScrollBar, this.Owner.HorizontalScrollBarVisibility);

            return finalSize;
        }
    }
}
