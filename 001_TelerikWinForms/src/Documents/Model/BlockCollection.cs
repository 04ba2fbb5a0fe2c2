/*
 * Typed view of Block elements over a wrapped document element collection.
 */
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model
{
    public class BlockCollection : SpecializedDocumentElementCollection<Block>
	{
		public BlockCollection(DocumentElementCollection toWrap) : base(toWrap)
		{			
		}
	}
}
