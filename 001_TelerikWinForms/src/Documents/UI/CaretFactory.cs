/*
 * Creates carets on demand; each call returns a new Caret instance.
 */
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI
{
    internal class CaretFactory : ICaretFactory
    {
        public Caret CreateCaret()
        {
            return new Caret();
        }
    }
}
