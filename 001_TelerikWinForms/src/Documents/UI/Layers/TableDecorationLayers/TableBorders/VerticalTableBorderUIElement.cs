/*
 * Vertical border element: exposes its grid item as a VerticalBorderGridItem through a hard cast
 * and sits at z-index 0, below horizontal and cross borders.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders
{
    public class VerticalTableBorderUIElement : TableBorderUIElement
    {
        internal VerticalBorderGridItem AssociatedVerticalBorderGridItem
        {
            get { return (VerticalBorderGridItem)base.AssociatedBorderGridItem; }
        }

        public VerticalTableBorderUIElement()
        {
            Canvas.SetZIndex(this, TableBorderUIElement.VerticalBorderZIndex);
        }
    }
}
