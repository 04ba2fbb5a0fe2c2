using Telerik.WinForms.Documents.Layout;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Commands
{
	/// <summary>
	/// What the commands act on: the elements of the selection, or of the caret when nothing is
	/// selected, and copies of the selection kept for undo.
	/// </summary>
	internal static class CommandHelper
	{
		public static IEnumerable<Paragraph> GetSelectedParagraphs(RadDocument document)
		{
			if (document.Selection.IsEmpty)
			{
				// A document that is not laid out yet has no box under the caret, so nothing is selected.
				ParagraphLayoutBox paragraphBox = document.CaretPosition.GetCurrentParagraphBox();
				return paragraphBox != null ? new Paragraph[] { paragraphBox.AssociatedParagraph } : new Paragraph[0];
			}

			return document.Selection.GetSelectedParagraphs();
		}

		public static IEnumerable<Section> GetSelectedSections(RadDocument document)
		{
			if (document.Selection.IsEmpty)
			{
				SectionLayoutBox sectionBox = document.CaretPosition.GetCurrentSectionBox();
				return sectionBox != null ? new Section[] { sectionBox.AssociatedSection } : new Section[0];
			}

			return document.GetSelectedSections();
		}

		/// <summary>
		/// The innermost tables that hold a selected paragraph, each once.
		/// </summary>
		public static IEnumerable<Table> GetSelectedTables(RadDocument document)
		{
			return GetSelectedParagraphs(document).Select(p => FindAncestor<Table>(p)).Where(t => t != null).Distinct();
		}

		public static IEnumerable<TableCell> GetSelectedTableCells(RadDocument document)
		{
			return GetSelectedParagraphs(document).Select(p => FindAncestor<TableCell>(p)).Where(c => c != null).Distinct();
		}

		/// <summary>
		/// A section break can go only into the body of a main document: not into a table, nor into a note's
		/// or header's own document.
		/// </summary>
		public static bool CanExecuteInsertSectionBreak(DocumentPosition position)
		{
			if (position.IsPositionInsideTable)
			{
				return false;
			}

			Layout.SectionLayoutBox sectionBox = position.GetCurrentSectionBox();
			RadDocument document = sectionBox == null ? null : sectionBox.AssociatedSection.GetRootDocument();
			return document != null && document.MainDocument == null;
		}

		/// <summary>
		/// True when a selected cell spans more than one column or row.
		/// </summary>
		public static bool CanExecuteUnmergeTableCells(RadDocument document)
		{
			return GetSelectedTableCells(document).Any(cell => cell.ColumnSpan > 1 || cell.RowSpan > 1);
		}

		/// <summary>
		/// The inline at the caret, or where the selection starts when there is one (the inline a command on
		/// "the current annotation" looks around).
		/// </summary>
		public static Inline GetInlineFromCaretPositionOrSelection(RadDocument document)
		{
			DocumentPosition position = document.Selection.IsEmpty ? document.CaretPosition : document.Selection.Ranges.First.StartPosition;
			return position.GetCurrentInline();
		}

		/// <summary>
		/// A copy of the document's selection, or null when nothing is selected.
		/// </summary>
		public static DocumentSelection SaveSelection(RadDocument document)
		{
			if (document.Selection.IsEmpty)
			{
				return null;
			}

			DocumentSelection copy = new DocumentSelection(document);
			foreach (SelectionRange range in document.Selection.Ranges)
			{
				copy.AddSelectionStart(new DocumentPosition(range.StartPosition));
				copy.AddSelectionEnd(new DocumentPosition(range.EndPosition));
			}

			return copy;
		}

		/// <summary>
		/// Makes the saved ranges the document's selection again (none when the copy is null).
		/// </summary>
		public static void RestoreSelection(RadDocument document, DocumentSelection selection)
		{
			document.Selection.Clear();
			if (selection == null)
			{
				return;
			}

			foreach (SelectionRange range in selection.Ranges)
			{
				document.Selection.AddSelectionStart(new DocumentPosition(range.StartPosition));
				document.Selection.AddSelectionEnd(new DocumentPosition(range.EndPosition));
			}
		}

		private static T FindAncestor<T>(DocumentElement element) where T : DocumentElement
		{
			for (DocumentElement parent = element.Parent; parent != null; parent = parent.Parent)
			{
				T match = parent as T;
				if (match != null)
				{
					return match;
				}
			}

			return null;
		}
	
		/// <summary>
		/// Cells can be merged when the selection holds whole cells (two or more) of one table that
		/// together make a rectangle of the grid.
		/// </summary>
		public static bool CanExecuteMergeCells(DocumentSelection selection)
		{
			List<TableCell> cells = SelectionRangeCollection.GetTransfromedSelectionElementsFromTableOrTableRowToTableCell(selection.Ranges)
				.Select(r => r.SelectedElement as TableCell).ToList();
			if (cells.Count < 2 || cells.Any(c => c == null) || cells.Select(c => c.Row.Table).Distinct().Count() != 1)
			{
				return false;
			}

			cells[0].Row.Table.RecalculateGridIndexes();
			int top = cells.Min(c => c.GridRowIndex), bottom = cells.Max(c => c.GridRowIndex + c.RowSpan);
			int left = cells.Min(c => c.GridColumnIndex), right = cells.Max(c => c.GridColumnIndex + c.ColumnSpan);
			int area = cells.Sum(c => c.RowSpan * c.ColumnSpan);
			return area == (bottom - top) * (right - left);
		}

		/// <summary>
		/// The cell that replaces merged cells: it spans their rows and columns, has the formatting
		/// of the first and the content of all of them (each non-empty cell's blocks in order).
		/// </summary>
		public static TableCell CreateMergedCell(int rowSpan, int columnSpan, List<TableCell> cells)
		{
			TableCell merged = (TableCell)cells[0].CreateShallowCopy();
			merged.RowSpan = rowSpan;
			merged.ColumnSpan = columnSpan;
			foreach (TableCell cell in cells)
			{
				bool isEmpty = cell.Blocks.Count == 1 && cell.Blocks.First() is Paragraph && ((Paragraph)cell.Blocks.First()).Inlines.Count == 0;
				if (isEmpty && merged.Blocks.Count > 0)
				{
					continue;
				}

				foreach (Block block in cell.Blocks)
				{
					merged.Blocks.Add((Block)block.CreateDeepCopy());
				}
			}

			if (merged.Blocks.Count == 0)
			{
				merged.Blocks.Add(new Paragraph());
			}

			return merged;
		}

		/// <summary>A selection can be moved to a position outside it (into no table cell of the selection itself).</summary>
		public static bool CanExecuteMoveSelection(RadDocument document, DocumentPosition position)
		{
			if (document.Selection.IsEmpty || position == null)
			{
				return false;
			}

			return !document.Selection.Ranges.Any(r => r.StartPosition <= position && position <= r.EndPosition);
		}

		/// <summary>Span styles can change when the selection or caret is in editable text.</summary>
		public static bool CanExecuteChangeSpanStyleCommand(RadDocument document)
		{
			return document != null && (document.Selection.IsEmpty ? document.CaretPosition.GetCurrentSpanBox() != null : document.Selection.GetSelectedBoxes<Layout.SpanLayoutBox>().Any());
		}
}
}
