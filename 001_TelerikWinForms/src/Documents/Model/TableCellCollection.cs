/*
 * Typed cell view over a document element collection, passed unchanged to the base.
 */
namespace Telerik.WinForms.Documents.Model
{
    public class TableCellCollection : SpecializedDocumentElementCollection<TableCell>
    {
        public TableCellCollection(DocumentElementCollection toWrap):base(toWrap)
        {
        }
    }    
}
