/*
 * Holds a tab stop and the width of the tab that ends at it, as built by
 * TabStopCollection.GetTabStopLayoutInfoByTabPosition; both values are fixed at construction.
 */
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    class TabStopLayoutInfo
    {
        private readonly TabStop tabStop;
        public TabStop TabStop
        {
            get
            {
                return this.tabStop;
            }
        }

        /// <summary>
        /// Distance back to the previous stop; for a position of 50 with stops at 48 and 96, the
        /// stop is 96 and the width is 48.
        /// </summary>
        private readonly double width;
        public double Width
        {
            get
            {
                return this.width;
            }
        }

        public TabStopLayoutInfo(TabStop tabStop, double width)
        {
            Guard.ThrowExceptionIfNull(tabStop, "tabStop");
            Guard.ThrowExceptionIfLessThan(0d, width, "width");

            this.tabStop = tabStop;
            this.width = width;
        }


    }
}
