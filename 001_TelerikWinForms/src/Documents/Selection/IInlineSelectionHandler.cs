/*
 * Shows or hides a selection marker on a single inline, with a read-only flag, and exposes the UI
 * element that draws it.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Selection
{
    public interface IInlineSelectionHandler
    {
        UIElement GetUIElement();

        void ShowInlineSelection(Inline inline, bool readOnly);
        void HideSelection();
    }
}
