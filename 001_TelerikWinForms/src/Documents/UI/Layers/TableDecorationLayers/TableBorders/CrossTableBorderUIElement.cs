/*
 * Border element for the cross points of a table's border grid, placed at the highest of the three
 * border z-indexes. The typed accessor hard-casts the base grid item, so any other kind of item
 * throws. Changing either row-box flag re-runs UpdateUIOverride.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders
{
    public class CrossTableBorderUIElement : TableBorderUIElement
    {
        internal CrossBorderGridItem AssociatedCrossBorderGridItem
        {
            get { return (CrossBorderGridItem)base.AssociatedBorderGridItem; }
        }
        private bool isOnFirstRowBox;
        internal bool IsOnFirstRowBox
        {
            get { return this.isOnFirstRowBox; }
            set
            {
                // The equality check skips the UpdateUIOverride call when a flag is set to the
                // value it already has.
                if (value != this.isOnFirstRowBox)
                {
                    this.isOnFirstRowBox = value;
                    this.UpdateUIOverride();
                }
            }
        }

        private bool isOnLastRowBox;
        internal bool IsOnLastRowBox
        {
            get { return this.isOnLastRowBox; }
            set
            {
                if (value != this.isOnLastRowBox)
                {
                    this.isOnLastRowBox = value;
                    this.UpdateUIOverride();
                }
            }
        }
        public CrossTableBorderUIElement()
        {
            Canvas.SetZIndex(this, TableBorderUIElement.CrossBorderZIndex);
        }
    }
}
