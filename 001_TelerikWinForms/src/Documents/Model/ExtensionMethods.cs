using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Extension forms of the static accessors of what a UI element is associated with (its inline UI
    /// container, layout box, table borders provider).
    /// </summary>
    public static class ExtensionMethods
    {
        public static InlineUIContainer GetAssociatedInlineUIContainer(this UIElement thisElement)
        {
            return InlineUIContainer.GetAssociatedInlineUIContainer(thisElement);
        }

        internal static void SetAssociatedInlineUIContainer(this UIElement thisElement, InlineUIContainer inlineUIContainer)
        {
            InlineUIContainer.SetAssociatedInlineUIContainer(thisElement, inlineUIContainer);
        }
    
        public static LayoutBox GetAssociatedLayoutBox(this UIElement thisElement)
        {
            return LayoutBox.GetAssociatedLayoutBox(thisElement);
        }

        public static void SetAssociatedLayoutBox(this UIElement thisElement, LayoutBox layoutBox)
        {
            LayoutBox.SetAssociatedLayoutBox(thisElement, layoutBox);
        }

        /// <summary>
        /// The annotation marker box the element was made for (its associated layout box), or null.
        /// </summary>
        public static AnnotationMarkerLayoutBox GetAssociatedAnnotationMarker(this UIElement thisElement)
        {
            return LayoutBox.GetAssociatedLayoutBox(thisElement) as AnnotationMarkerLayoutBox;
        }

        internal static TableBordersUIProvider GetAssociatedTableBordersUIProvider(this TableBorderUIElement thisElement)
        {
            return TableBordersUIProvider.GetAssociatedTableBordersUIProvider(thisElement);
        }

        internal static void SetAssociatedTableBordersUIProvider(this TableBorderUIElement thisElement, TableBordersUIProvider provider)
        {
            TableBordersUIProvider.SetAssociatedTableBordersUIProvider(thisElement, provider);
        }
    }
}
