/*
 * Typed wrapper that views an existing document element collection as a collection of paragraphs.
 */
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model
{
	public class ParagraphCollection : SpecializedDocumentElementCollection<Paragraph>
	{
	    public ParagraphCollection(DocumentElementCollection toWrap) : base(toWrap)
	    {
	    }
    }
}
