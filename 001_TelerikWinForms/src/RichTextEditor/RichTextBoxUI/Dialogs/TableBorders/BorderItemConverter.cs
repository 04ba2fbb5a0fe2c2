/*
 * Builds the preview element for a horizontal border item in the table borders dialog, sized 120
 * wide by the border's thickness, centered, and taking no mouse input.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableBorders
{
    class BorderItemConverter
    {
        internal static HorizontalTableBorderUIElement GetBorderElement(HorizontalBorderGridItem item)
        {
            // Each element gets a fresh object pool; the cast on return throws if the factory
            // gives anything other than a HorizontalTableBorderUIElement for this item.
            TableBorderUIElement element = TableBorderFactory.CreateElement(item, new ObjectPool());
            element.AssociatedBorderGridItem = item;
            element.UpdateSize(120, item.Border.Thickness);

            element.Margin = (System.Windows.Forms.Padding)new Thickness(0);
            element.HorizontalAlignment = HorizontalAlignment.Center;
            element.VerticalAlignment = VerticalAlignment.Center;
            element.ShouldHandleMouseInput = false;
            element.Alignment = System.Drawing.ContentAlignment.MiddleCenter;
            element.StretchVertically = false;

            return (HorizontalTableBorderUIElement)element;
        }
    }
}
