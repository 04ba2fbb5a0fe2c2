namespace Telerik.WinForms.Documents.Model
{
    public enum BaselineAlignment
    {
        Baseline,
        Subscript,
        Superscript,
        Normal = Baseline,
    }
}
