namespace Telerik.WinForms.Documents.Selection
{
    /// <summary>
    /// Contains information about the selection range.
    /// </summary>
    public enum SelectionRangeType
    {
        /// <summary>
        /// The selection range is a composite of multiple type of objects, e.g. table rows, paragraphs, runs.
        /// </summary>
        Composite,
        /// <summary>
        /// The selection range is a table.
        /// </summary>
        Table,
        /// <summary>
        /// The selection range is a range of rows.
        /// </summary>
        TableRow,
        /// <summary>
        /// The selection range is a range of cells.
        /// </summary>
        TableCell,
        /// <summary>
        /// No range type: a range that is no selection block (the collection keeps such ranges as they are).
        /// </summary>
        None
    }
}
