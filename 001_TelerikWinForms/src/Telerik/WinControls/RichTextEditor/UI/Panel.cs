/*
 * A FrameworkElement subclass that adds no members of its own.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public class Panel : FrameworkElement
    {
        public Panel()
        { 
        }
    }
}
