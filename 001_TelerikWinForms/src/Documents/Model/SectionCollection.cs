/*
 * Section-typed collection that wraps an existing document element collection, passing it to the
 * base.
 */
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents.Model
{
    public class SectionCollection : SpecializedDocumentElementCollection<Section>
    {
        public SectionCollection(DocumentElementCollection toWrap)
            : base(toWrap)
        {
        }
    }
}
