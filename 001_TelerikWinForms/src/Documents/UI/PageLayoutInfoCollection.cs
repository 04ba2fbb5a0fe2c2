/*
 * Keeps the on-screen page layout as rows of pages, each page holding its scaled view bounds, plus
 * a lookup from section box to page. A layout pass calls Clear, then AddRow, then
 * AppendPageToCurrentRow for each page in that row, then FinishRow before starting the next row.
 * FinishRow centres the row's pages in place. Hit testing, visibility filtering and the per-page
 * viewport update all read this same row list.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using System.Linq;

namespace Telerik.WinForms.Documents.UI
{
    internal class PageLayoutInfoCollection
    {
        /// <summary>
        /// One entry per appended page, keyed by its section box. Adding the same section box twice
        /// throws, because Dictionary.Add rejects duplicate keys.
        /// </summary>
        private readonly Dictionary<SectionLayoutBox, PageLayoutInfo> sectionsToPageLayoutInfos;
        /// <summary>
        /// Rows in the order AddRow was called. The backward scans below only find the right row if
        /// the rows were added in rising RowTop order.
        /// </summary>
        private readonly List<PageLayoutRowInfo> rowInfos;

        public PageLayoutInfoCollection()
        {
            this.rowInfos = new List<PageLayoutRowInfo>();
            this.sectionsToPageLayoutInfos = new Dictionary<SectionLayoutBox, PageLayoutInfo>();
        }

        public void AddRow(double rowTop)
        {
            this.rowInfos.Add(new PageLayoutRowInfo(rowTop));
        }

        public void AppendPageToCurrentRow(PageLayoutInfo info)
        {
            // Last() throws if AddRow has not been called since the last Clear.
            this.rowInfos.Last().Add(info);
            this.sectionsToPageLayoutInfos.Add(info.SectionBox, info);
        }

        public void Clear()
        {
            this.sectionsToPageLayoutInfos.Clear();
            this.rowInfos.Clear();
        }

        /// <summary>
        /// Returns the page whose row and column come nearest to the point, for hit testing.
        /// Example: with rows at tops 20 and 540, Y = 300 picks the row at 20. Then, with pages
        /// starting at X = 180 and 600, X = 500 picks the page at 180. A point above every row or
        /// left of every page falls back to the first row or page. If there are no rows, First()
        /// throws.
        /// </summary>
        public PageLayoutInfo GetNearestPageLayoutInfo(Point point)
        {
            PageLayoutRowInfo nearestRow = null;
            // Walks from the bottom row, so the first row found is the lowest one starting
            // strictly above the point.
            for (int i = this.rowInfos.Count - 1; i >= 0; i--)
            {
                if (this.rowInfos[i].RowTop < point.Y)
                {
                    nearestRow = this.rowInfos[i];
                    break;
                }
            }

            if (nearestRow == null)
            {
                nearestRow = this.rowInfos.First();
            }

            PageLayoutInfo nearestInfo = null;
            // Relies on each row's pages being stored left to right, as AppendPageToCurrentRow
            // adds them.
            for (int i = nearestRow.PageLayoutInfos.Count - 1; i >= 0; i--)
            {
                Rect sectionBounds = nearestRow.PageLayoutInfos[i].SectionViewBounds;
                if (sectionBounds.Left < point.X)
                {
                    nearestInfo = nearestRow.PageLayoutInfos[i];
                    break;
                }
            }

            if (nearestInfo == null)
            {
                nearestInfo = nearestRow.PageLayoutInfos.First();
            }

            return nearestInfo;
        }

        /// <summary>
        /// Runs lazily, so the intersection test uses the bounds as they are when the caller
        /// enumerates, not when the method is called.
        /// </summary>
        public IEnumerable<PageLayoutInfo> GetVisiblePageLayoutInfos(Rect viewPort)
        {
            foreach (PageLayoutRowInfo rowInfo in this.rowInfos)
            {
                foreach (PageLayoutInfo info in rowInfo.PageLayoutInfos)
                {
                    Rect pageBounds = info.SectionViewBounds;
                    if (!pageBounds.IntersectsWith(viewPort))
                    {
                        continue;
                    }
                    yield return info;
                }
            }
        }

        /// <summary>
        /// Stores, for each page, the visible part of the page in the page's own unscaled
        /// coordinates. The page bounds are intersected with the visible rect, moved so the page's
        /// top-left is the origin, then divided by the scale. Example: a 300x400 page at (100,50)
        /// that is fully visible at scale 2 gets (0,0,150,200).
        /// </summary>
        public void UpdateViewPortRectangles(RectangleF lastVisibleDocumentRect, Telerik.WinControls.RichTextEditor.UI.Size scaleFactor)
        {
            foreach (PageLayoutRowInfo rowInfo in this.rowInfos)
            {
                foreach (PageLayoutInfo info in rowInfo.PageLayoutInfos)
                {
                    Rect pageViewBounds = info.SectionViewBounds;
                    Rect viewportInPage = RectangleF.Intersect(pageViewBounds.ToRectangleF(), lastVisibleDocumentRect).ToRect();
                    viewportInPage.X -= pageViewBounds.Left;
                    viewportInPage.Y -= pageViewBounds.Top;
                    viewportInPage.X /= scaleFactor.Width;
                    viewportInPage.Y /= scaleFactor.Height;
                    viewportInPage.Width /= scaleFactor.Width;
                    viewportInPage.Height /= scaleFactor.Height;
                    info.ViewportRectangle = viewportInPage;
                }
            }
        }

        public PageLayoutInfo GetPageLayoutInfoFromSectionBox(SectionLayoutBox sectionBox)
        {
            // PagesLayoutManager treats a null result as a section with no page in the current
            // layout.
            return this.sectionsToPageLayoutInfos.GetValueOrNull(sectionBox);
        }

        /// <summary>
        /// Centres the last row horizontally in the viewport and each of its pages vertically
        /// within the row height. Example: viewport width 1000, first page left 20 and last page
        /// right 620 give a row width of 600 and padding of 200, so every page shifts right by 180.
        /// If the row is wider than the viewport, deltaX is clamped to 0, so pages never move left.
        /// An empty row is left untouched.
        /// </summary>
        internal void FinishRow(Telerik.WinControls.RichTextEditor.UI.Size viewportSize, double currentRowY, double currentRowHeight)
        {
            PageLayoutRowInfo rowInfo = this.rowInfos.Last();
            PageLayoutInfo first = rowInfo.PageLayoutInfos.FirstOrDefault();
            PageLayoutInfo last = rowInfo.PageLayoutInfos.LastOrDefault();
            if (first == null)
            {
                return;
            }

            double effectiveWidth = viewportSize.Width;
            double rowWidth = last.SectionViewBounds.Right - first.SectionViewBounds.Left;
            double leftPadding = (effectiveWidth - rowWidth) / 2;
            double deltaX = leftPadding - first.SectionViewBounds.Left;
            deltaX = Math.Max(0, deltaX);

            foreach (PageLayoutInfo info in rowInfo.PageLayoutInfos)
            {
                PageLayoutInfo layoutInfo = info;
                double left = info.SectionViewBounds.Left + deltaX;
                // Replaces the Y set during placement. The tallest page in the row lands exactly
                // at currentRowY.
                double top = currentRowY + (currentRowHeight - info.SectionViewBounds.Height) / 2;
                double width = info.SectionViewBounds.Width;
                double height = info.SectionViewBounds.Height;
                layoutInfo.SectionViewBounds = new Rect(left, top, width, height);
            }
        }

        /// <summary>
        /// One row of pages: its top in view coordinates and its pages in append order.
        /// </summary>
        private class PageLayoutRowInfo
        {
            public PageLayoutRowInfo(double rowTop)
            {
                this.PageLayoutInfos = new List<PageLayoutInfo>();
                this.RowTop = rowTop;
            }

            public List<PageLayoutInfo> PageLayoutInfos { get; private set; }
            public double RowTop { get; private set; }

            public void Add(PageLayoutInfo info)
            {
                this.PageLayoutInfos.Add(info);
            }
        }
    }
}
