namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>Where the lines of a text element sit horizontally in its box.</summary>
    public enum TextAlignment
    {
        Left,
        Right,
        Center,
        Justify,
    }
}
