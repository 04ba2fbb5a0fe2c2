/*
 * Arranges one page per section layout box into rows that wrap at the viewport width and stores
 * each page's scaled view bounds in a PageLayoutInfoCollection. It also converts between view
 * points and document points. The conversions and visibility queries read ContentSize and the
 * stored bounds, so they give results only after UpdateLayout has run. Every size and offset is
 * scaled by the owner's ScaleFactor. The view-to-document and document-to-view paths undo each
 * other's steps.
 */
namespace Telerik.WinForms.Documents.UI
{
    using System;
    using System.Linq;
    using System.Collections;
    using System.Collections.Generic;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;

    using Size = Telerik.WinControls.RichTextEditor.UI.Size;
    using Point = Telerik.WinControls.RichTextEditor.UI.Point;
    using Rect = Telerik.WinControls.RichTextEditor.UI.Rect;

    internal class PagesLayoutManager
    {
        private readonly PageLayoutInfoCollection pageLayoutInfos;

        public PagesLayoutManager(DocumentPrintLayoutPresenter owner)
        {
            this.Owner = owner;
            this.pageLayoutInfos = new PageLayoutInfoCollection();
        }

        public DocumentPrintLayoutPresenter Owner { get; private set; }
        public Size ContentSize { get; private set; }

        public SizeF PagePresentersMargin
        {
            get
            {
                return this.pagePresentersMargin;
            }

            set
            {
                this.pagePresentersMargin = value;
            }
        }

        /// <summary>
        /// Gap around each page in view units. Its width is also the left margin of every row.
        /// </summary>
        SizeF pagePresentersMargin = new SizeF(20, 20);

        private RadDocument Document
        {
            get
            {
                return this.Owner.Owner.Document;
            }
        }

        /// <summary>
        /// Refreshed from pagePresentersMargin.Width at the start of each UpdateLayout pass.
        /// </summary>
        double presentersLeftMargin = 20;

        /// <summary>
        /// Lays out all pages and returns the content size, which is also stored in ContentSize.
        /// The early return for zero pages leaves ContentSize as it was.
        /// </summary>
        public Size UpdateLayout(Size viewportSize)
        {
            int rowsCount = 0;
            int pagesInCurrentRow = 0;
            this.pageLayoutInfos.Clear();
            int pagesCount = this.GetPageCount();
            if (pagesCount == 0)
            {
                return Size.Empty;
            }

            this.presentersLeftMargin = pagePresentersMargin.Width;

            List<SectionLayoutBox> sectionBoxes = new List<SectionLayoutBox>();
            foreach (SectionLayoutBox sectionBox in this.Document.DocumentLayoutBox.ChildLayoutBoxes)
            {
                sectionBoxes.Add(sectionBox);
            }

            double currentX = this.presentersLeftMargin;
            double currentY = this.pagePresentersMargin.Height;
            double totalWidth = 0;
            double rowHeight = 0;
            this.pageLayoutInfos.AddRow(this.pagePresentersMargin.Height);

            // The index advances only when a page is placed. A page that does not fit closes the
            // row and is then tried again on the new row.
            for (int i = 0; i < sectionBoxes.Count; )
            {
                SectionLayoutBox current = sectionBoxes[i];
                Size scaledPageSize = this.GetScaledPageSize(current);
                Size scaledPageWrapperSize = new Size(scaledPageSize.Width + this.pagePresentersMargin.Width, scaledPageSize.Height + this.pagePresentersMargin.Height);

                Rect item = new Rect();
                item.X = currentX;
                item.Width = scaledPageSize.Width;
                item.Height = scaledPageSize.Height;

                // The pagesInCurrentRow guard lets a page wider than the viewport sit alone on its
                // row instead of wrapping forever. Example: viewport 1000, margin 20, pages 400
                // wide. Page 1 goes at X 20 and page 2 at X 440. Page 3 at X 860 needs 860 + 400 +
                // 20 = 1280, more than 1000, so it wraps.
                if (pagesInCurrentRow > 0 && item.X + item.Width + this.presentersLeftMargin > viewportSize.Width)
                {
                    pagesInCurrentRow = 0;
                    // rowHeight includes the margin below each page, so the margin is taken off
                    // before FinishRow centres pages vertically.
                    this.pageLayoutInfos.FinishRow(viewportSize, currentY, rowHeight - this.pagePresentersMargin.Height);
                    rowsCount++;
                    // currentX is the right edge of the row plus one margin, so the widest row
                    // sets the content width.
                    totalWidth = Math.Max(totalWidth, currentX);
                    currentX = this.presentersLeftMargin;
                    pagesInCurrentRow = 0;
                    currentY += rowHeight;
                    rowHeight = 0;
                    this.pageLayoutInfos.AddRow(currentY);
                }
                else
                {
                    currentX += scaledPageWrapperSize.Width;
                    rowHeight = Math.Max(rowHeight, scaledPageWrapperSize.Height);
                    pagesInCurrentRow++;
                    item.Y = currentY + this.pagePresentersMargin.Height;
                    this.pageLayoutInfos.AppendPageToCurrentRow(new PageLayoutInfo(current, item));
                    i++;
                }
            }

            // Closes the last row, which the loop never wraps itself.
            this.pageLayoutInfos.FinishRow(viewportSize, currentY, rowHeight - this.pagePresentersMargin.Height);
            totalWidth = Math.Max(totalWidth, currentX);
            currentY += rowHeight;
            this.ContentSize = new Size(totalWidth, currentY);
            // Runs after ContentSize holds the new extent.
            this.Owner.AdjustScrollOffsets();
            return this.ContentSize;
        }

        /// <summary>
        /// Maps a view point to document coordinates on the nearest page. Returns false while there
        /// are no pages or no laid-out width. Pass addScrollOffsets when the point is relative to
        /// the visible viewport rather than the whole content.
        /// </summary>
        public bool GetDocumentPointFromViewPoint(Point point, out PointF positionInDocument, bool addScrollOffsets = false)
        {
            positionInDocument = PointF.Empty;
            int pagesCount = this.GetPageCount();
            if (pagesCount == 0)
            {
                return false;
            }

            Size totalSize = this.ContentSize;
            double totalSurfaceWidth = totalSize.Width;
            if (totalSurfaceWidth == 0)
            {
                return false;
            }

            if (addScrollOffsets)
            {
                Point offsets = this.Owner.GetCurrentScrollOffsets();
                point.X += offsets.X;
                point.Y += offsets.Y;
            }

            PageLayoutInfo info = this.pageLayoutInfos.GetNearestPageLayoutInfo(point);
            // The offset into the page is clamped to the page's view bounds, so points in the gaps
            // between pages snap to the nearest page edge.
            double maxX = Math.Max(0, point.X - info.SectionViewBounds.X);
            double widthInPage = Math.Min(maxX, info.SectionViewBounds.Width);
            var horizontalScale = this.Owner.ScaleFactor;
            widthInPage /= horizontalScale.Width;
            double maxY = Math.Max(0, point.Y - info.SectionViewBounds.Y);
            double heightInPage = Math.Min(maxY, info.SectionViewBounds.Height);
            var verticalScale = this.Owner.ScaleFactor;
            // Dividing by the scale turns view units into document units. Example: a page at view
            // X 180, scale 2 and point X 380 give 100 document units past the section's left edge.
            heightInPage /= verticalScale.Height;
            positionInDocument.X = (float)(info.SectionBox.ControlBoundingRectangle.Left + widthInPage);
            positionInDocument.Y = (float)(info.SectionBox.ControlBoundingRectangle.Top + heightInPage);
            return true;
        }

        /// <summary>
        /// Finds the section that contains the position, turns its location into an offset from
        /// that section's origin, and passes the offset on for scaling and placement.
        /// </summary>
        public bool GetViewPointFromDocumentPoint(DocumentPosition position, out Point positionInView, bool substractScrollOffsets)
        {
            positionInView = new Point(0, 0);
            SectionLayoutBox sectionLayoutBox = position.GetCurrentSectionBox();
            if (sectionLayoutBox == null)
            {
                return false;
            }

            PointF document = position.Location;
            Point location = new Point(document.X - sectionLayoutBox.ControlBoundingRectangle.Left, document.Y - sectionLayoutBox.ControlBoundingRectangle.Top);
            return this.GetViewPointFromPointInSection(location, sectionLayoutBox, substractScrollOffsets, out positionInView);
        }

        /// <summary>
        /// Inverse of GetDocumentPointFromViewPoint: scales a section-relative offset and adds the
        /// page's view origin. Example: offset (100,50), scale 1.5 and page at (180,40) give
        /// (330,115). Returns false if the section has no page in the current layout. With
        /// substractScrollOffsets the result is relative to the visible viewport.
        /// </summary>
        internal bool GetViewPointFromPointInSection(Point locationOffsetInPage, SectionLayoutBox sectionLayoutBox, bool substractScrollOffsets, out Point positionInView)
        {
            positionInView = new Point(0, 0);
            if (sectionLayoutBox == null)
            {
                return false;
            }

            int pagesCount = this.GetPageCount();
            if (pagesCount == 0)
            {
                return false;
            }

            Size totalSize = this.ContentSize;
            double totalSurfaceWidth = totalSize.Width;
            if (totalSurfaceWidth == 0)
            {
                return false;
            }

            PageLayoutInfo pageLayout = this.pageLayoutInfos.GetPageLayoutInfoFromSectionBox(sectionLayoutBox);
            if (pageLayout == null)
            {
                return false;
            }

            double y = pageLayout.SectionViewBounds.Y;
            double x = pageLayout.SectionViewBounds.X;
            if (substractScrollOffsets)
            {
                Point offset = this.Owner.GetCurrentScrollOffsets();
                x -= offset.X;
                y -= offset.Y;
            }

            ScaleTransform transform = new ScaleTransform();
            var horizontalScale = this.Owner.ScaleFactor;
            transform.ScaleX = horizontalScale.Width;
            var verticalScale = this.Owner.ScaleFactor;
            transform.ScaleY = verticalScale.Height;
            locationOffsetInPage = transform.Transform(locationOffsetInPage);
            positionInView = new Point(x + locationOffsetInPage.X, y + locationOffsetInPage.Y);
            return true;
        }

        /// <summary>
        /// Derives the count from the last section's ChildIndex, which assumes section indexes run
        /// from 0 without gaps.
        /// </summary>
        private int GetPageCount()
        {
            LayoutBox lastSectionLayoutBox = this.Document.DocumentLayoutBox.ChildLayoutBoxes.Last;
            if (lastSectionLayoutBox != null)
            {
                int result = lastSectionLayoutBox.ChildIndex + 1;
                return result;
            }

            return 0;
        }

        /// <summary>
        /// Returns the page's view size at the current scale. An empty section rectangle stays
        /// Size.Empty. Otherwise the width is first replaced by CalculatePageRectangleWidth, which
        /// is given the comment pane minimum width and the ShowComments flag.
        /// </summary>
        private Size GetScaledPageSize(SectionLayoutBox sectionBox)
        {
            SizeF size = sectionBox.ControlBoundingRectangle.Size;
            if (size == SizeF.Empty)
            {
                return Size.Empty;
            }

            size.Width = DocumentPrintLayoutPresenter.CalculatePageRectangleWidth(this.Document, sectionBox, size.Width, (float)this.Owner.Owner.CommentPaneMinWidth, this.Owner.Owner.ShowComments);
            double width = size.Width * this.Owner.ScaleFactor.Width;
            double height = size.Height * this.Owner.ScaleFactor.Height;
            Size imageSize = new Size(width, height);
            return imageSize;
        }

        /// <summary>
        /// The viewport rectangles are updated before the pages are filtered, so every page
        /// returned carries its own visible region in unscaled page coordinates. The filtering
        /// happens lazily.
        /// </summary>
        public IEnumerable<PageLayoutInfo> GetVisiblePageInfos(RectangleF viewport)
        {
            this.pageLayoutInfos.UpdateViewPortRectangles(viewport, this.Owner.ScaleFactor);
            return this.pageLayoutInfos.GetVisiblePageLayoutInfos(viewport.ToRect());
        }
    }
}
