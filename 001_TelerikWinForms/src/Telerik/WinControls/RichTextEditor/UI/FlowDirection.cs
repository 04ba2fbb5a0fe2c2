/*
 * Which way text and the ruler's markers run: left to right or right to left.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    public enum FlowDirection
    {
        LeftToRight,
        RightToLeft
    }
}
