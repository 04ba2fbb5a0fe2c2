namespace Telerik.WinForms.Documents.Layout
{
    public enum RadHorizontalAlignment
    {
        Left,
        Center,
        Right,
    }
}
