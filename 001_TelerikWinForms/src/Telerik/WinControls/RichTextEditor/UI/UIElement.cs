namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The base of the editor's own UI elements (pages, text blocks, adorners, layers): a core element with the
    /// WPF-like members the editor's code uses.
    /// </summary>
    public class UIElement : RadElement
    {
    }
}
