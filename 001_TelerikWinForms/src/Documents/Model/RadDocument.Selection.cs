using System.Collections.Generic;
using Telerik.WinForms.Documents.Commands;

namespace Telerik.WinForms.Documents.Model
{
	public partial class RadDocument
	{
		/// <summary>
		/// The paragraphs of the selection, or the caret's paragraph when nothing is selected.
		/// </summary>
		public IEnumerable<Paragraph> GetSelectedParagraphs()
		{
			return CommandHelper.GetSelectedParagraphs(this);
		}

		public IEnumerable<Table> GetSelectedTables()
		{
			return CommandHelper.GetSelectedTables(this);
		}

		public IEnumerable<TableCell> GetSelectedTableCells()
		{
			return CommandHelper.GetSelectedTableCells(this);
		}
	}
}
