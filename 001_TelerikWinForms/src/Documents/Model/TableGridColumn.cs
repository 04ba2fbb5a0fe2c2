/*
 * Stores one grid column's sizes: an assigned width, a preferred width kept in a backing field,
 * and internal minimum, maximum and maximum-content widths. ResetColumnMinMaxWidths zeroes only
 * the minimum and maximum, leaving Width, PreferredWidth and MaxContentWidth as they were.
 */
namespace Telerik.WinForms.Documents.Model
{
    public class TableGridColumn
    {
        private TableWidthUnit preferredWidth;

        public float Width
        {
            get;
            set;
        }

        public TableWidthUnit PreferredWidth
        {
            get
            {
                return this.preferredWidth;
            }

            set
            {
                this.preferredWidth = value;
            }
        }

        internal float MinWidth
        {
            get;
            set;
        }

        internal float MaxWidth
        {
            get;
            set;
        }

        internal float MaxContentWidth
        {
            get;
            set;
        }

        public TableGridColumn() { }

        internal void ResetColumnMinMaxWidths()
        {
            this.MinWidth = 0;
            this.MaxWidth = 0;
        }
    }
}
