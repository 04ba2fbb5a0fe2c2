/*
 * Four settings for how a scroll bar is shown.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public enum ScrollBarVisibility
    {
        Disabled,
        Auto,
        Hidden,
        Visible
    }
}
