namespace Telerik.WinForms.Documents.Model
{
    public enum DocumentLayoutMode
    {
        Paged,
        Flow,
        FlowNoWrap,
    }
}
