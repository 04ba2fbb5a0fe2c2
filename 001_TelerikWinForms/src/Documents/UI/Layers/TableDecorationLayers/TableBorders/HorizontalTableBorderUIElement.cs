/*
 * Horizontal border element: exposes its grid item as a HorizontalBorderGridItem through a hard
 * cast and sits at z-index 1000, above vertical borders and below cross borders.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders
{
    public class HorizontalTableBorderUIElement : TableBorderUIElement
    {
        internal HorizontalBorderGridItem AssociatedHorizontalBorderGridItem
        {
            get { return (HorizontalBorderGridItem)base.AssociatedBorderGridItem; }
        }

        public HorizontalTableBorderUIElement()
        {
            Canvas.SetZIndex(this, TableBorderUIElement.HorizontalBorderZIndex);
        }
    }
}
