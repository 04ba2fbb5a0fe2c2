using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>Selection checks of the table context commands.</summary>
    internal static class TableContextSelectionHelper
    {
        /// <summary>
        /// Whether everything selected lies in table cells: every range starts and ends inside a
        /// table and every selected paragraph belongs to a cell.
        /// </summary>
        public static bool SelectionContainsOnlyCells(DocumentSelection selection)
        {
            foreach (SelectionRange range in selection.Ranges)
            {
                if (!range.StartPosition.IsPositionInsideTable || !range.EndPosition.IsPositionInsideTable)
                {
                    return false;
                }
            }

            return selection.GetSelectedParagraphs().All(p => p.Parent is TableCell);
        }
    }
}
