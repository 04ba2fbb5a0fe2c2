namespace Telerik.WinForms.Documents.Layout
{
    public enum RadTextAlignment
    {
        Left,
        Center,
        Right,
        Justify,
        Distribute,
    }
}
