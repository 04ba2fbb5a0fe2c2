using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders
{
    /// <summary>
    /// Draws one kind of underline (single, double, thick, wave ...) under a piece of text.
    /// </summary>
    public interface IUnderlineUIDecorationProvider
    {
        UIElement CreateDecorationUI(RectangleF currentRectangle, Color color);
    }
}
