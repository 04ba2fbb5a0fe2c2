/*
 * Provider for no underline: CreateDecorationUI returns null, so callers get no element to draw.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders
{
    /// <summary>
    /// Do not decorate line provider
    /// </summary>
    public class NoneLineDecoration : IUnderlineUIDecorationProvider
    {
        public UIElement CreateDecorationUI(RectangleF currentRectangle, Color color)
        {
            return null;
        }
    }
}
