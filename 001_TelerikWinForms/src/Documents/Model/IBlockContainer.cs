namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// An element that holds blocks (a section, a table cell).
    /// </summary>
    public interface IBlockContainer
    {
        BlockCollection Blocks { get; }
    }
}
