namespace Telerik.WinForms.Documents.Layout
{
    public enum RadVerticalAlignment
    {
        Top,
        Center,
        Bottom,
    }
}
