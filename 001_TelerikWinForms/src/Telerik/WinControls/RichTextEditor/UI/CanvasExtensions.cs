namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>Positioning of elements on a canvas.</summary>
    public static class CanvasExtensions
    {
        /// <summary>Places the element at the given left and top offsets of its canvas.</summary>
        public static void SetCanvasPosition(this UIElement element, double left, double top)
        {
            Canvas.SetLeft(element, left);
            Canvas.SetTop(element, top);
        }
    }
}
