/*
 * Typed row view over a document element collection, passed unchanged to the base.
 */
namespace Telerik.WinForms.Documents.Model
{
    public class TableRowCollection : SpecializedDocumentElementCollection<TableRow>
    {
        public TableRowCollection(DocumentElementCollection toWrap):base(toWrap)
        {
        }
    }    
}
