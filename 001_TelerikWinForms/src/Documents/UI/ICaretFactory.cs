/*
 * Factory that creates the Caret instances an editor displays.
 */
namespace Telerik.WinForms.Documents.UI
{
    using Telerik.WinControls.RichTextEditor.UI;

    public interface ICaretFactory
    {
        Caret CreateCaret();
    }
}
