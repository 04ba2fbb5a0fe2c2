/*
 * Read-only table view exposing borders, flow direction, row and column counts, and rows whose
 * cells carry positions, spans and borders.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    internal interface IVisualTable
    {
        bool HasCellSpacing { get; }
        FlowDirection FlowDirection { get; }
        TableBorders Borders { get; }
        int RowsCount { get; }

        int ColumnsCount { get; }

        IEnumerable<IVisualTableRow> Rows { get; }
    }
}
