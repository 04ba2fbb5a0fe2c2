using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using System;

namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders
{
    /// <summary>
    /// Base class for table border elements. Each subclass sets its z-index in its constructor, and
    /// a change of grid item redraws the element.
    /// </summary>
    public class TableBorderUIElement : FrameworkElement
    {
        BorderGridItemBase associatedBorderGridItem;

        /// <summary>
        /// The Cross Border Z-Index should be the largest of the border Z-Index values since the Cross Borders should always visible 
		/// because they are resposible for the Table Column, Row and Table Autofit.
        /// </summary>
        public static readonly int VerticalBorderZIndex = 0;
        /// <summary>
        /// Drawing order: vertical borders are lowest, horizontal borders sit above them, and cross
        /// borders are on top.
        /// </summary>
        public static readonly int HorizontalBorderZIndex = 1000;
        public static readonly int CrossBorderZIndex = 2000;

        /// <summary>
        /// This flag should determine if this border is valid for the specified settings
        /// </summary>
        public bool IsValid { get; set; }

        internal BorderGridItemBase AssociatedBorderGridItem
        {
            get { return this.associatedBorderGridItem; }
            set
            {
                // Refreshing only when the value changes means that setting the same item again
                // does not redraw.
                if (value != this.associatedBorderGridItem)
                {
                    this.associatedBorderGridItem = value;
                    this.UpdateUIOverride();
                }
            }
        }

        protected virtual void UpdateUIOverride()
        {
        }

        public virtual void UpdateSize(float width, float height)
        {
            this.Width = width;
            this.Height = height;
        }
    }
}
