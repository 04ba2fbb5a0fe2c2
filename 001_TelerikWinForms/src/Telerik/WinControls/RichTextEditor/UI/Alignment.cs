namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// How an element is placed across the width its parent gives it.
    /// </summary>
    public enum HorizontalAlignment
    {
        Left,
        Center,
        Right,
        Stretch,
    }

    /// <summary>
    /// How an element is placed along the height its parent gives it.
    /// </summary>
    public enum VerticalAlignment
    {
        Top,
        Center,
        Bottom,
        Stretch,
    }
}
