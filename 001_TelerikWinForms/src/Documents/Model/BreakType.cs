namespace Telerik.WinForms.Documents.Model
{
    public enum BreakType
    {
        LineBreak,
        PageBreak,
        ColumnBreak,
        SectionBreak,
    }
}
