/*
 * A table row seen as a sequence of visual cells.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model
{
    internal interface IVisualTableRow
    {
        IEnumerable<IVisualTableCell> Cells { get; }
    }
}
