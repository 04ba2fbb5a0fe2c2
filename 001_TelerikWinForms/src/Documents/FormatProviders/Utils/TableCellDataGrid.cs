/*
 * Builds a row-by-column grid of a table in which each slot records whether it holds a cell's own
 * position or is covered by a cell merged from above (VMerge) or from the left (HMerge). The
 * indexer grows rows and columns on demand, so an unfilled slot reads as Empty rather than
 * failing.
 */
using System.Linq;
using Telerik.WinForms.Documents.Model;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.Utils
{
	class TableCellData
	{
		public TableCellType Type { get; set; }

		public TableCell Cell { get; set; }

		public TableCellData()
		{
			this.Type = TableCellType.Empty;
		}

		public TableCellData(TableCellType type, TableCell cell)
		{
			this.Type = type;
			this.Cell = cell;
		}
	}

	class TableCellDataGrid
	{
		public List<List<TableCellData>> Data { get; private set; }

		/// <summary>
		/// Reading also extends the grid, so the constructor's probe for free slots allocates them.
		/// </summary>
		public TableCellData this[int y, int x]
		{
			get
			{
				while (y >= this.Data.Count)
				{
					this.Data.Add(new List<TableCellData>());
				}

				while (x >= this.Data[y].Count)
				{
					this.Data[y].Add(new TableCellData());
				}

				return this.Data[y][x];
			}
			set
			{
				while (y >= this.Data.Count)
				{
					this.Data.Add(new List<TableCellData>());
				}

				while (x >= this.Data[y].Count)
				{
					this.Data[y].Add(new TableCellData());
				}

				this.Data[y][x] = value;
			}
		}

		public TableCellDataGrid(Table table)
		{
			this.Data = new List<List<TableCellData>>();

			int rowIndex = 0;
			foreach (TableRow row in table.Rows)
			{
				int columnIndex = 0;
				foreach (TableCell cell in row.Cells)
				{
					// Skips slots already claimed by spans from earlier rows or cells; a cell with
					// RowSpan 2 at column 0 pushes the next row's first cell to column 1.
					while (this[rowIndex, columnIndex].Type != TableCellType.Empty)
					{
						columnIndex++;
					}

					this[rowIndex, columnIndex] = new TableCellData(TableCellType.Cell, cell);

					// A 2x2 cell at (0,0) marks (1,0) as VMerge here, then (0,1) and (1,1) as
					// HMerge in the loop below.
					for (int vMergeCellIndex = rowIndex + 1; vMergeCellIndex < rowIndex + cell.RowSpan; vMergeCellIndex++)
					{
						this[vMergeCellIndex, columnIndex] = new TableCellData(TableCellType.VMerge, cell);
					}

					for (int hmergeRowIndx = rowIndex; hmergeRowIndx < rowIndex + cell.RowSpan; hmergeRowIndx++)
					{
						for (int hMergeCellIndex = columnIndex + 1; hMergeCellIndex < columnIndex + cell.ColumnSpan; hMergeCellIndex++)
						{
							this[hmergeRowIndx, hMergeCellIndex] = new TableCellData(TableCellType.HMerge, cell);
						}
					}

					columnIndex++;
				}
				rowIndex++;
			}
		}
	}
}
