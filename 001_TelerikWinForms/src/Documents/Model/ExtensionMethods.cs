using Telerik.WinControls.RichTextEditor.UI; 

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Extension forms of the InlineUIContainer static accessors for a UIElement's associated
    /// container.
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
    }
}
