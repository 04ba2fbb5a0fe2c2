/*
 * Builds a Table model from a w:tbl element, reading row by row and cell by cell. It keeps an
 * occupancy grid that maps each (row, column) slot to the cell covering it. Table-level properties
 * from w:tblPr and w:tblGrid go into one Style, which is applied after the end tag; then rows left
 * empty by vertical merging are removed. Merges are resolved against the grid: a continuing cell
 * is dropped, and the cell it continues gets a larger RowSpan or ColumnSpan. Each nested table
 * gets its own importer, so each grid belongs to one table.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    /// <summary>
    /// Class that imports information for a table from the document.xml part of a Docx document.
    /// </summary>
    internal class TableImporter : DocumentElementImporter<Table>
    {
        /// <summary>
        /// Passed on to every paragraph importer and nested table importer created for this table's
        /// cells.
        /// </summary>
        public DocumentWatermarkSettings WatermarkSettings { get; set; }
        RadDocument associatedDocument;
        /// <summary>
        /// Occupancy grid indexed [row][column], where each slot holds the cell covering it, so a
        /// cell spanning two columns appears in two slots; slots not yet filled are null, and the
        /// grid only grows through the indexer.
        /// </summary>
        List<List<TableCell>> grid;

        /// <summary>
        /// Index of the row being imported; it is incremented once at the end of each w:tr and
        /// never reset, so it counts across the whole table.
        /// </summary>
        int currentRow;
        /// <summary>
        /// Grid column for the next cell of the current row; it is reset to 0 for each row and
        /// advanced by AddCellsToGrid by each cell's grid span.
        /// </summary>
        int currentColumn;

        public TableImporter(DocxImporter reader, RadDocument associatedDocument)
            : base(reader)
        {
            this.associatedDocument = associatedDocument;
            this.grid = new List<List<TableCell>>();
        }

        /// <summary>
        /// Both get and set extend the grid on demand, adding empty rows and padding short rows
        /// with null, so an unknown slot reads as null instead of throwing. Reading therefore also
        /// mutates the grid: this[2, 3] on an empty grid leaves three rows, the third holding four
        /// nulls.
        /// </summary>
        TableCell this[int y, int x]
        {
            get
            {
                while (y >= grid.Count)
                {
                    grid.Add(new List<TableCell>());
                }
                while (x >= grid[y].Count)
                {
                    grid[y].Add(null);
                }

                return grid[y][x];
            }

            set
            {
                while (y >= grid.Count)
                {
                    grid.Add(new List<TableCell>());
                }
                while (x >= grid[y].Count)
                {
                    grid[y].Add(null);
                }

                grid[y][x] = value;
            }
        }

        public override Table Import(Style parentStyle)
        {
            Style style = new Style();
            style.StyleType = StyleType.Table;

            this.Reader.EnsureStartElementWithName("w:tbl");

            Table table = new Table();

            while (Reader.Read())
            {
                if (Reader.IsEndElementWithName("w:tbl"))
                {
                    break;
                }
                else if (Reader.IsElementWithName("w:tr"))
                {
                    // The table-level style is handed to each row and from there to every cell,
                    // where it becomes the parent style of the cell's paragraphs.
                    TableRow row = ImportTableRow(style);
                    table.Rows.Add(row);
                }
                else if (Reader.IsElementWithName("w:tblPr"))
                {
                    TableStyleImporter tableStyleImporter = new TableStyleImporter(Reader);
                    tableStyleImporter.ReadStyle(style);
                }
                else if (Reader.IsElementWithName("w:tblGrid"))
                {
                    this.ImportTableGrid(style);
                }
            }

            this.ApplyStyle(table, style, parentStyle);
            // Runs only after all rows exist, because the row spans it corrects were raised while
            // later rows were being imported.
            this.FixTableEmptyRows(table);

            return table;
        }

        /// <summary>
        /// Collects each w:gridCol width, in document order, into one list under
        /// TableGridColumnWidth: the first width creates the list and later widths are appended. A
        /// self-closing w:tblGrid adds nothing.
        /// </summary>
        private void ImportTableGrid(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:tblGrid");

            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:tblGrid"))
                {
                    return;
                }
                else if (this.Reader.IsElementWithName("w:gridCol") &&
                    this.Reader.HasAttribute("w:w"))
                {
                    string widthString = this.Reader.GetStringAttribute("w:w");
                    // float.Parse throws if the attribute is not a number, and the exception
                    // propagates out of the table import.
                    float width = Telerik.WinForms.Documents.Model.Unit.TwipToDipF(float.Parse(widthString));
                    List<float> existingValue;
                    if (style.TryGetPropertyValue(StylePropertyKeys.TableGridColumnWidth, out existingValue))
                    {
                        existingValue.Add(width);
                    }
                    else
                    {
                        List<float> widthOfColumns = new List<float>();
                        widthOfColumns.Add(width);
                        style.AddProperty(StylePropertyKeys.TableGridColumnWidth, widthOfColumns);
                    }
                }

                // The revision's previous grid is read through to its end tag, so the w:gridCol
                // widths inside it are never added to the list.
                if (this.Reader.IsStartElementWithName("w:tblGridChange"))
                {
                    while (!Reader.IsEndElementWithName("w:tblGridChange"))
                    {
                        Reader.Read();
                    }
                }
            }
        }

        /// <summary>
        /// Walks rows from last to first and removes each row that received no cells, which happens
        /// when every cell in it continued a vertical merge. Example: a cell spans rows 0 to 2 and
        /// row 2 holds only continuing cells; row 2 is removed and the cell's RowSpan drops from 3
        /// to 2.
        /// </summary>
        private void FixTableEmptyRows(Table table)
        {
            table.RecalculateGridIndexes();
            table.UpdateChildIndexes();
            TableRow currentRow = table.Rows.Last;

            while (currentRow != null)
            {
                if (currentRow.Cells.Count == 0)
                {
                    // The rows span is decremented. This will remove all empty rows which are
                    // the result of vertical span.
                    foreach (TableCell cell in table.GetCellsIntersectingWithRow(currentRow))
                    {
                        cell.RowSpan--;
                    }

                    // The previous sibling is taken before the row is removed, so the walk can
                    // continue from it.
                    TableRow prev = (TableRow)currentRow.PreviousSibling;
                    table.Rows.Remove(currentRow);
                    currentRow = prev;
                }
                else
                {
                    currentRow = (TableRow)currentRow.PreviousSibling;
                }
            }
        }

        /// <summary>
        /// Copies the collected properties onto the model: style name first; look, width, layout
        /// mode and flow direction only when present; then the remaining table properties in one
        /// call.
        /// </summary>
        private void ApplyStyle(Table table, Style style, Style parentStyle)
        {
            table.StyleName = GetStyleId(style);

            style.AssignValueIfPresent<TableLook>(StylePropertyKeys.TableLook, (tableLook) =>
            {
                table.TableLook.CopyPropertiesFrom(tableLook);
            });

            style.AssignValueIfPresent<TableWidthUnit>(StylePropertyKeys.TableWidth, (tableWidth) =>
                {
                    table.PreferredWidth = tableWidth;
                });

            style.AssignValueIfPresent<TableLayoutMode>(StylePropertyKeys.TableLayoutMode, (layoutMode) =>
            {
                table.LayoutMode = layoutMode;
            });

            style.AssignValueIfPresent<FlowDirection>(StylePropertyKeys.TableFlowDirection, (flowDirection) =>
            {
                table.FlowDirection = flowDirection;
            });

            style.ApplyTableProperties((TableProperties)table.Properties);

            // When a w:tblPrChange was read, the pre-change properties and style name are rebuilt
            // into OriginalProperties; if they equal the current ones, the revision records no
            // change and is cleared.
            if (style.RevisionInfo != null)
            {
                table.RevisionInfo = style.RevisionInfo;
                table.OriginalProperties = new TableProperties();
                TableProperties properties = (TableProperties)table.OriginalProperties;
                properties.StyleName = style.OriginalStyle.StyleID;
                style.OriginalStyle.ApplyTableProperties(properties);
                if (table.Properties.HasSameLocalValues(table.OriginalProperties) && table.StyleName == table.OriginalProperties.StyleName)
                {
                    table.ClearRevisionInfo();
                }
            }

            // One TableGridColumn is appended per recorded gridCol width, in order; without
            // gridCol widths the grid columns are left as they are here.
            List<float> widthOfColumns;
            style.TryGetPropertyValue<List<float>>(StylePropertyKeys.TableGridColumnWidth, out widthOfColumns);
            if (widthOfColumns != null)
            {
                // Ensure columns widths if gridCol[.w] attribute is present
                foreach (var item in widthOfColumns)
                {
                    table.Grid.Columns.Add(new TableGridColumn() { PreferredWidth = new TableWidthUnit(item) });
                }
            }
        }

        /// <summary>
        /// Reads one w:tr. Row properties are applied as soon as w:trPr is read, and each w:tc is
        /// placed at the first free grid slot of the current row. Cells returned as null are
        /// continuing merges and stay out of the row. The row counter advances once, after the end
        /// tag.
        /// </summary>
        private TableRow ImportTableRow(Style parentStyle)
        {
            this.Reader.EnsureStartElementWithName("w:tr");
            Style rowStyle = new Style();
            rowStyle.StyleType = StyleType.Table;
            this.currentColumn = 0;

            TableRow row = new TableRow();

            while (Reader.Read())
            {
                if (Reader.IsEndElementWithName("w:tr"))
                {
                    break;
                }
                else if (Reader.IsElementWithName("w:trPr"))
                {
                    this.ImportTableRowProperties(rowStyle);
                    this.ApplyRowStyle(row, rowStyle);
                }
                else if (Reader.IsElementWithName("w:tc"))
                {
                    // Skips slots of the current row that are already taken. AddCellsToGrid moves
                    // currentColumn past every slot it fills, so this loop usually stops at once.
                    while (this[this.currentRow, this.currentColumn] != null)
                    {
                        this.currentColumn++;
                    }

                    TableCell cell = this.ImportTableCell(parentStyle);

                    // cell can be null, if it's a continuing merged cell
                    if (cell != null)
                    {
                        row.Cells.Add(cell);
                    }
                }
            }

            this.currentRow++;
            return row;
        }

        /// <summary>
        /// Reads w:trPr into the given style: a positive height becomes TableRowHeight, and w:del
        /// or w:ins marks the row as deleted or inserted. A w:trPrChange records revision info and
        /// reads the previous properties recursively into OriginalStyle. An empty w:trPr leaves the
        /// style unchanged.
        /// </summary>
        private void ImportTableRowProperties(Style style)
        {
            this.Reader.EnsureStartElementWithName("w:trPr");

            if (this.Reader.IsEmptyElement())
            {
                return;
            }

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:trPr"))
                {
                    return;
                }
                else if (this.Reader.IsElementWithName("w:trHeight"))
                {
                    double height = this.Reader.GetTwipToDipAttribute("w:val", 0);
                    // A zero or missing height reads as 0 and adds no property.
                    if (height > 0)
                    {
                        style.AddProperty(StylePropertyKeys.TableRowHeight, height);
                    }
                }
                else if (this.Reader.IsElementWithName("w:del"))
                {
                    RevisionInfo info = OpenXmlHelper.ReadRevisionInfo(this.Reader);
                    style.ElementRevisionInfo = new DocumentElementRevisionInfo(info);
                    style.ElementRevisionInfo.IsDeleted = true;
                }
                else if (this.Reader.IsElementWithName("w:ins"))
                {
                    RevisionInfo info = OpenXmlHelper.ReadRevisionInfo(this.Reader);
                    style.ElementRevisionInfo = new DocumentElementRevisionInfo(info);
                    style.ElementRevisionInfo.IsInserted = true;
                }
                else if (this.Reader.IsStartElementWithName("w:trPrChange"))
                {
                    //The property, delete, insert element were used to change the properties and then the change is needed to be accepted or it might be undone.
                    //https://msdn.microsoft.com/en-us/library/ff481632(v=office.12).aspx#Anchor_10
                    style.RevisionInfo = OpenXmlHelper.ReadRevisionInfo(this.Reader);
                    style.OriginalStyle = new Style();
                    // Read steps into the change element so the recursive call starts on its
                    // nested w:trPr; the recursion returns at that nested end tag, and this loop
                    // then continues to the outer one.
                    this.Reader.Read();
                    this.ImportTableRowProperties(style.OriginalStyle);
                }
            }
        }

        /// <summary>
        /// Applies row properties and revision marks; as with tables, a property change whose
        /// original values equal the current ones is cleared.
        /// </summary>
        private void ApplyRowStyle(TableRow row, Style style)
        {
            style.ApplyTableRowProperties((TableRowProperties)row.Properties);
            if (style.ElementRevisionInfo != null)
            {
                row.ElementRevisionInfo = style.ElementRevisionInfo;
            }
            if (style.RevisionInfo != null)
            {
                row.RevisionInfo = style.RevisionInfo;
                row.OriginalProperties = new TableRowProperties();
                style.OriginalStyle.ApplyTableRowProperties((TableRowProperties)row.OriginalProperties);
                if (row.Properties.HasSameLocalValues(row.OriginalProperties))
                {
                    row.ClearRevisionInfo();
                }
            }
        }

        /// <summary>
        /// Reads one w:tc: paragraphs and nested tables become the cell's blocks, bookmark
        /// boundaries go to the reader's hanging lists rather than into the cell, and w:tcPr fills
        /// the cell style. It returns null when ApplyCellStyle reports a continuing merged cell, so
        /// that cell's content is dropped.
        /// </summary>
        private TableCell ImportTableCell(Style parentStyle)
        {
            this.Reader.EnsureStartElementWithName("w:tc");

            Style tcStyle = new Style();
            tcStyle.StyleType = StyleType.Table;
            bool skip = false;
            TableCell tableCell = new TableCell();

            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName("w:tc"))
                {
                    break;
                }
                else if (this.Reader.IsElementWithName("w:p"))
                {
                    ParagraphImporter importer = new ParagraphImporter(this.Reader, this.associatedDocument);
                    importer.WatermarkSettings = this.WatermarkSettings;
                    Paragraph paragraph = importer.Import(parentStyle);
                    if (this.Reader.ShouldAddParagraphToDocument(paragraph))
                    {
                        tableCell.Blocks.Add(paragraph);
                    }

                }
                else if (this.Reader.IsElementWithName("w:bookmarkStart"))
                {
                    this.Reader.HangingBookmarkStarts.Add(ParagraphImporter.ReadBookmarkRangeStart(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:bookmarkEnd"))
                {
                    this.Reader.HangingBookmarkEnds.Add(ParagraphImporter.ReadBookmarkRangeEnd(this.Reader));
                }
                else if (this.Reader.IsElementWithName("w:tbl"))
                {
                    // A new importer keeps the nested table's grid and row counter apart from this
                    // table's; the nested table gets no parent style.
                    TableImporter importer = new TableImporter(this.Reader, this.associatedDocument);
                    importer.WatermarkSettings = this.WatermarkSettings;
                    tableCell.Blocks.Add(importer.Import(null));
                }
                else if (this.Reader.IsElementWithName("w:tcPr"))
                {
                    TableCellStyleImporter tableCellStyleImporter = new TableCellStyleImporter(this.Reader);
                    tableCellStyleImporter.ReadStyle(tcStyle);
                }
            }

            this.ApplyCellStyle(tableCell, tcStyle, parentStyle, out skip);
            if (skip)
            {
                return null;
            }
            return tableCell;
        }

        /// <summary>
        /// Applies cell properties, then resolves merges against the grid and advances
        /// currentColumn past the slots the cell covers. Cases are tried in this order: a vertical
        /// continuation with a cell above in this column; a grid span above 1; a horizontal
        /// continuation with a cell to the left; a plain cell. skipCell is true only in the two
        /// continuation cases.
        /// </summary>
        private void ApplyCellStyle(TableCell tableCell, Style style, Style parentStyle, out bool skipCell)
        {
            tableCell.StyleName = style.StyleID;
            style.ApplyTableCellProperties((TableCellProperties)tableCell.Properties);

            if (style.RevisionInfo != null)
            {
                tableCell.RevisionInfo = style.RevisionInfo;
                tableCell.OriginalProperties = new TableCellProperties();
                style.OriginalStyle.ApplyTableCellProperties((TableCellProperties)tableCell.OriginalProperties);
                if (tableCell.Properties.HasSameLocalValues(tableCell.OriginalProperties))
                {
                    tableCell.ClearRevisionInfo();
                }
            }

            // Auto is the default, and a w:tcW width replaces it when present.
            tableCell.PreferredWidth = new TableWidthUnit(TableWidthUnitType.Auto);

            style.AssignValueIfPresent<TableWidthUnit>(StylePropertyKeys.TableCellWidth, p => tableCell.PreferredWidth = p);

            skipCell = false;

            int gridSpan = 1;
            string vMerge = null;
            string hMerge = null;

            style.AssignValueIfPresent<int>(StylePropertyKeys.TableCellGridSpan, p => gridSpan = p);
            style.AssignValueIfPresent<string>(StylePropertyKeys.TableCellVMerge, p => vMerge = p);
            style.AssignValueIfPresent<string>(StylePropertyKeys.TableCellHMerge, p => hMerge = p);

            // Example: at row 1, column 0, with vMerge continue, gridSpan 2 and cell A at row 0,
            // column 0, slots [1,0] and [1,1] get A and currentColumn becomes 2; A's RowSpan then
            // grows if it is still below its limit.
            if (vMerge == "continue" && this.currentRow > 0 && this[this.currentRow - 1, this.currentColumn] != null)
            {
                TableCell cellAbove = this[this.currentRow - 1, this.currentColumn];

                this.AddCellsToGrid(gridSpan, cellAbove);

                int maxRowSPan = this.GetMaxRowSpanForCell(cellAbove, gridSpan);

                // The cap keeps RowSpan within the rows from the cell's first row through the
                // current one. Example: if A starts in row 0 and the current row is 2, the grid
                // has 3 rows and RowSpan stops at 3.
                if (cellAbove.RowSpan < maxRowSPan)
                {
                    cellAbove.RowSpan++;
                }

                skipCell = true;
            }
            else if (gridSpan > 1)
            {
                // A cell spanning several grid columns fills that many slots: gridSpan 3 at column
                // 1 fills columns 1 to 3 and leaves currentColumn at 4.
                this.AddCellsToGrid(gridSpan, tableCell);
                tableCell.ColumnSpan = gridSpan;
            }
            else if (hMerge == "continue" && this.currentColumn > 0 && this[this.currentRow, this.currentColumn - 1] != null)
            {
                // The continuing cell's single slot is given to the cell on its left, which grows
                // by one column.
                TableCell cell = this[this.currentRow, this.currentColumn - 1];

                this.AddCellsToGrid(gridSpan, cell);
                cell.ColumnSpan++;

                skipCell = true;
            }
            else
            {
                this.AddCellsToGrid(gridSpan, tableCell);
                tableCell.ColumnSpan = gridSpan;
            }
        }

        /// <summary>
        /// Finds the first grid row whose slot at the cell's starting column holds cellAbove. The
        /// caller has already advanced currentColumn by gridSpan, so currentColumn - gridSpan is
        /// that starting column. The result counts rows from there through the last grid row, which
        /// is the current one. Guard throws if the cell is not found.
        /// </summary>
        int GetMaxRowSpanForCell(TableCell cellAbove, int gridSpan)
        {
            bool foundCell = false;
            int rowStartIndex = 0;
            for (int rowIndex = 0; rowIndex < this.grid.Count; rowIndex++)
            {
                if (this[rowIndex, this.currentColumn - gridSpan] == cellAbove)
                {
                    foundCell = true;
                    rowStartIndex = rowIndex;
                    break;
                }
            }

            Guard.ThrowExceptionIfFalse(foundCell, "The start index of the cell could not miss.");

            int maxRowSPan = this.grid.Count - rowStartIndex;

            return maxRowSPan;
        }

        /// <summary>
        /// Writes the cell into gridSpan consecutive slots of the current row, starting at
        /// currentColumn, and leaves currentColumn just past them.
        /// </summary>
        private void AddCellsToGrid(int gridSpan, TableCell tableCell)
        {
            int endColumnIndex = this.currentColumn + gridSpan;
            while (this.currentColumn < endColumnIndex)
            {
                this[this.currentRow, this.currentColumn] = tableCell;
                this.currentColumn++;
            }
        }
    }
}
