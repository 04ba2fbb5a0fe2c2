/*
 * Holds the layout data for one page: its section layout box, the section's bounds in view
 * coordinates and the current viewport rectangle. The page index is read from the section box's
 * position among its parent's children, so it follows the layout rather than being stored.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.UI
{
    class PageLayoutInfo
    {
        public int PageIndex
        {
            get
            {
                return this.SectionBox.ChildIndex;
            }
        }

        public SectionLayoutBox SectionBox
        {
            get;
            private set;
        }

        public Rect SectionViewBounds
        {
            get;
            internal set;
        }

        public Rect ViewportRectangle
        {
            get;
            internal set;
        }

        public double RowBottom
        {
            get;
            private set;
        }

        public PageLayoutInfo(SectionLayoutBox sectionBox, Rect sectionViewBounds)
        {
            this.SectionBox = sectionBox;
            this.SectionViewBounds = sectionViewBounds;
        }
    }
}
