/*
 * Formatting handlers call AddText or AddInline, which fill a paragraph created on first use.
 * HandleParagraphEnd styles that paragraph and sends it through AddBlock, either to the current
 * section (level 0) or to the open cell of the table at the current nesting level.
 * EnsureTableLevel creates missing tables on demand, each placed as a block one level up.
 * HandleCellEnd and HandleRowEnd turn the collected blocks into cells and rows, and CloseTables
 * finishes tables that a shallower block or the end of a section leaves behind. FinishImport must
 * come last: it flushes all pending content and, in the root context only, updates the registered
 * fields.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import
{
	/// <summary>
	/// The state of one RTF import: the document being built, the tables read from the header, the
	/// formatting of the current group (a stack: each group starts with its parent's formatting),
	/// the paragraph being filled and the tables being built (one per nesting level).
	/// A child context (field instruction, header/footer, comment body, style sheet entry) shares
	/// the parent's tables and builds its own document.
	/// </summary>
	public class RtfImportContext
	{
		/// <summary>
		/// The bottom entry is never popped (see PopStyle), so CurrentStyle always has a value,
		/// even after unbalanced group ends.
		/// </summary>
		private readonly Stack<RtfImportStyle> styles = new Stack<RtfImportStyle>();
		/// <summary>
		/// Entry i holds the open table at nesting level i + 1. The count is the depth of tables
		/// still open, so level 2 means an inner table inside a cell of entry 0.
		/// </summary>
		private readonly List<TableBuildState> tables = new List<TableBuildState>();
		/// <summary>
		/// A child context gets the same list object, so fields registered while building a field
		/// result, header or comment are updated by the root's FinishImport.
		/// </summary>
		private readonly List<FieldRangeStart> fieldsToUpdate;
		/// <summary>
		/// Stays null until the first inline arrives. A null here with pending cell content tells
		/// HandleCellEnd that no paragraph is open.
		/// </summary>
		private Paragraph currentParagraph;

		/// <summary>
		/// Cells holds the finished cells of the row being read, each as its block list.
		/// CurrentCell collects blocks for the cell not yet ended by \cell. VerticalMergeStarts is
		/// indexed by cell position and remembers which earlier-row cell a vertical merge
		/// continues.
		/// </summary>
		private class TableBuildState
		{
			public Table Table;
			public readonly List<List<Block>> Cells = new List<List<Block>>();
			public List<Block> CurrentCell = new List<Block>();
			public readonly List<TableCell> VerticalMergeStarts = new List<TableCell>();
		}

		public RtfImportContext()
			: this(new RtfImportSettings())
		{
		}

		public RtfImportContext(RtfImportSettings settings)
		{
			this.Settings = settings;
			this.Document = new RadDocument();
			this.FontTable = new RtfFontTable();
			this.ColorTable = new RtfColorTable();
			this.ListTable = new RtfListTable();
			this.ListOverrideTable = new RtfListOverrideTable();
			this.StylesTable = new RtfStylesTable();
			this.DocumentInfo = new RtfDocumentInfo();
			this.ImageBuilder = new RtfImageBuilder(this);
			this.ShapeBuilder = new RtfShapeBuilder(this);
			this.Comments = new Dictionary<string, Comment>();
			this.AnnotationRangeStarts = new Dictionary<string, AnnotationRangeStart>();
			this.fieldsToUpdate = new List<FieldRangeStart>();
			// Pushed here so CurrentStyle is usable before the first group opens.
			this.styles.Push(new RtfImportStyle(this));
			this.CurrentSection = new Section();
		}

		/// <summary>A child context: same tables and formatting as the parent, a document of its own.</summary>
		public RtfImportContext(RtfImportContext parent)
		{
			this.Parent = parent;
			this.Settings = parent.Settings;
			this.Document = new RadDocument();
			this.FontTable = parent.FontTable;
			this.ColorTable = parent.ColorTable;
			this.ListTable = parent.ListTable;
			this.ListOverrideTable = parent.ListOverrideTable;
			this.StylesTable = parent.StylesTable;
			this.DocumentInfo = parent.DocumentInfo;
			this.ImageBuilder = new RtfImageBuilder(this);
			this.ShapeBuilder = new RtfShapeBuilder(this);
			this.Comments = parent.Comments;
			this.AnnotationRangeStarts = parent.AnnotationRangeStarts;
			this.fieldsToUpdate = parent.fieldsToUpdate;
			this.DefaultFontId = parent.DefaultFontId;
			this.DefaultSpanStyle = parent.DefaultSpanStyle;
			this.DefaultParagraphStyle = parent.DefaultParagraphStyle;
			// The parent's character formatting carries into the child, but ResetParagraphStyle
			// puts the child outside any table and list. The clone still shares the parent's
			// RowStyle object.
			this.styles.Push(parent.CurrentStyle.Clone());
			this.CurrentStyle.ResetParagraphStyle();
			this.CurrentSection = new Section();
		}

		public RtfImportContext Parent { get; private set; }
		public RtfImportSettings Settings { get; private set; }
		public RadDocument Document { get; private set; }
		/// <summary>
		/// Set by the caller; here it only stops watermark settings from being put on the child's
		/// sections.
		/// </summary>
		public bool IsChildDocument { get; set; }
		public RtfFontTable FontTable { get; private set; }
		public RtfColorTable ColorTable { get; private set; }
		public RtfListTable ListTable { get; private set; }
		public RtfListOverrideTable ListOverrideTable { get; private set; }
		public RtfStylesTable StylesTable { get; private set; }
		public RtfDocumentInfo DocumentInfo { get; private set; }
		public RtfImageBuilder ImageBuilder { get; private set; }
		public RtfShapeBuilder ShapeBuilder { get; private set; }
		public CommentImporter CurrentCommentHandler { get; set; }
		public Dictionary<string, Comment> Comments { get; private set; }
		public Dictionary<string, AnnotationRangeStart> AnnotationRangeStarts { get; private set; }
		public bool ShouldIgnoreFieldStyle { get; set; }
		public string Generator { get; set; }
		public string DefaultFontId { get; set; }
		public Span DefaultSpanStyle { get; set; }
		public Paragraph DefaultParagraphStyle { get; set; }
		public DocumentWatermarkSettings CurrentWatermarkSettings { get; set; }
		public Section CurrentSection { get; private set; }

		public RtfImportStyle CurrentStyle
		{
			get { return this.styles.Peek(); }
		}

		public RtfRowStyle CurrentRowStyle
		{
			get { return this.CurrentStyle.RowStyle; }
		}

		public IEnumerable<FieldRangeStart> FieldsToUpdate
		{
			get { return this.fieldsToUpdate; }
		}

		/// <summary>
		/// The copy becomes current, so formatting changed inside a group is undone by PopStyle.
		/// Objects the clone shares by reference (row, border, tab stop, style info) keep changes
		/// made to their contents.
		/// </summary>
		public void PushStyle()
		{
			this.styles.Push(this.CurrentStyle.Clone());
		}

		public void PopStyle()
		{
			// Keeping at least one entry means an extra closing group cannot empty the stack.
			if (this.styles.Count > 1)
			{
				this.styles.Pop();
			}
		}

		public FontFamily GetDefaultFontFamily()
		{
			return this.FontTable.GetFontFamily(this.DefaultFontId, this, true);
		}

		public void RegisterFieldToUpdate(FieldRangeStart fieldStart)
		{
			this.fieldsToUpdate.Add(fieldStart);
		}

		/// <summary>Text of the document: a span with the current formatting (hidden text is left out).</summary>
		public void AddText(string text)
		{
			// Both empty text and text under hidden formatting produce no span at all.
			if (string.IsNullOrEmpty(text) || this.CurrentStyle.IsHidden)
			{
				return;
			}

			Span span = new Span(text);
			this.CurrentStyle.ApplyStyleToSpan(span);
			this.AddInline(span);
		}

		/// <summary>
		/// The paragraph gets no formatting here; it takes the style current when it ends, not when
		/// it started.
		/// </summary>
		public void AddInline(Inline inline)
		{
			if (this.currentParagraph == null)
			{
				this.currentParagraph = new Paragraph();
			}

			this.currentParagraph.Inlines.Add(inline);
		}

		/// <summary>\par: the paragraph gets the current paragraph formatting and goes to its container.</summary>
		public void HandleParagraphEnd()
		{
			// A \par with nothing before it still yields an empty paragraph.
			Paragraph paragraph = this.currentParagraph ?? new Paragraph();
			this.currentParagraph = null;
			this.CurrentStyle.ApplyStyleToParagraph(paragraph);
			// In a table, a nesting level of 0 still counts as 1. Example: IsInTable with
			// CurrentNestingLevel 2 puts the paragraph in the open cell of the inner table.
			// Outside a table it goes to the section, and AddBlock closes any open tables first.
			int level = this.CurrentStyle.IsInTable ? System.Math.Max(1, this.CurrentStyle.CurrentNestingLevel) : 0;
			this.AddBlock(paragraph, level);
			if (this.CurrentStyle.CurrentList != null)
			{
				// List membership is recorded after placement, using the level current at
				// paragraph end.
				this.CurrentStyle.CurrentList.AddParagraph(paragraph, this.CurrentStyle.CurrentListLevel);
			}
		}

		/// <summary>\cell: the paragraph being filled ends the cell.</summary>
		public void HandleCellEnd()
		{
			int level = System.Math.Max(1, this.CurrentStyle.CurrentNestingLevel);
			this.EnsureTableLevel(level);
			TableBuildState state = this.tables[level - 1];
			// An open paragraph ends the cell's content. A cell with no blocks at all still gets
			// one empty paragraph. IsInTable is forced for this one call so the paragraph lands in
			// the cell even if \intbl was not seen, then restored.
			if (this.currentParagraph != null || state.CurrentCell.Count == 0)
			{
				bool wasInTable = this.CurrentStyle.IsInTable;
				this.CurrentStyle.IsInTable = true;
				this.HandleParagraphEnd();
				this.CurrentStyle.IsInTable = wasInTable;
			}

			state.Cells.Add(state.CurrentCell);
			state.CurrentCell = new List<Block>();
		}

		/// <summary>\row: the cells read make a row, with the row definition's widths, borders and merges.</summary>
		public void HandleRowEnd()
		{
			int level = System.Math.Max(1, this.CurrentStyle.CurrentNestingLevel);
			this.EnsureTableLevel(level);
			TableBuildState state = this.tables[level - 1];
			RtfRowStyle rowStyle = this.CurrentRowStyle;
			Table table = state.Table;
			// Table-wide properties come from the definition of the first row only. Later rows
			// affect only their own cells.
			if (table.Rows.Count == 0)
			{
				this.ApplyTableProperties(table, rowStyle);
			}

			TableRow row = new TableRow();
			if (rowStyle.RowHeight > 0)
			{
				row.Height = rowStyle.RowHeight;
			}

			// The first cell's width is measured from the row's left position. Example:
			// TableRowPosition 0 with \cellx1440 and \cellx4320 gives widths of 1440 and 2880
			// twips, converted to DIP.
			int previousBoundary = rowStyle.TableRowPosition;
			TableCell horizontalMergeStart = null;
			for (int i = 0; i < state.Cells.Count; i++)
			{
				// Cells beyond the row definition get no style. They never merge and keep default
				// properties.
				RtfCellStyle cellStyle = i < rowStyle.Cells.Count ? rowStyle.Cells[i] : null;
				// A continued horizontal merge drops the cell's content and widens the start cell,
				// but only if a start cell came earlier in this row.
				if (cellStyle != null && cellStyle.IsInHorizontalRange && !cellStyle.IsFirstInHorizontalRange && horizontalMergeStart != null)
				{
					horizontalMergeStart.ColumnSpan++;
					continue;
				}

				// A continued vertical merge drops the cell's content and lengthens the start cell
				// at the same index in an earlier row. Clearing horizontalMergeStart stops later
				// cells from joining a span across it.
				if (cellStyle != null && cellStyle.IsInVerticalRange && !cellStyle.IsFirstInVerticalRange && i < state.VerticalMergeStarts.Count && state.VerticalMergeStarts[i] != null)
				{
					state.VerticalMergeStarts[i].RowSpan++;
					horizontalMergeStart = null;
					continue;
				}

				TableCell cell = new TableCell();
				foreach (Block block in state.Cells[i])
				{
					cell.Blocks.Add(block);
				}

				if (cellStyle != null)
				{
					this.ApplyCellProperties(cell, cellStyle, rowStyle, ref previousBoundary);
					horizontalMergeStart = cellStyle.IsFirstInHorizontalRange ? cell : null;
					// The list is padded with nulls so index i exists. The entry is then replaced,
					// so a cell that does not start a merge ends any merge in that column
					// position.
					while (state.VerticalMergeStarts.Count <= i)
					{
						state.VerticalMergeStarts.Add(null);
					}

					state.VerticalMergeStarts[i] = cellStyle.IsFirstInVerticalRange ? cell : null;
				}

				row.Cells.Add(cell);
			}

			// A row whose cells were all merge continuations, or that had no cells, is not added.
			if (row.Cells.Count > 0)
			{
				table.AddRow(row);
			}

			// Only finished cells are cleared. Blocks already in CurrentCell stay for the next
			// cell.
			state.Cells.Clear();
		}

		/// <summary>\sect: the section ends; the next one starts with the same page settings.</summary>
		public void HandleSectionEnd()
		{
			// The order matters. The pending paragraph is placed first, CloseTables may then emit
			// a final row, and only after that can the section be checked for a trailing
			// paragraph.
			this.FlushParagraph();
			this.CloseTables(0);
			this.EnsureEndsWithParagraph(this.CurrentSection);
			this.Document.Sections.Add(this.CurrentSection);
			this.CurrentSection = new Section(this.CurrentSection);
		}

		/// <summary>Ends the import: the last paragraph and section go to the document, fields are updated.</summary>
		public void FinishImport()
		{
			this.FlushParagraph();
			this.CloseTables(0);
			// An empty last section is skipped unless the document would otherwise have no
			// section.
			if (this.CurrentSection.Blocks.Count > 0 || this.Document.Sections.Count == 0)
			{
				this.EnsureEndsWithParagraph(this.CurrentSection);
				this.Document.Sections.Add(this.CurrentSection);
			}

			// A fresh section takes over, so content arriving after FinishImport cannot reach a
			// section already in the document.
			this.CurrentSection = new Section(this.CurrentSection);
			if (this.CurrentWatermarkSettings != null && !this.IsChildDocument)
			{
				foreach (Section section in this.Document.Sections)
				{
					section.Headers.Default.WatermarkSettings = this.CurrentWatermarkSettings;
				}
			}

			if (this.Parent == null)
			{
				// Only the root context updates fields. Entries with no Parent are skipped.
				foreach (FieldRangeStart fieldStart in this.fieldsToUpdate.Where(f => f.Parent != null))
				{
					fieldStart.Update();
				}
			}
		}

		private void FlushParagraph()
		{
			if (this.currentParagraph != null)
			{
				this.HandleParagraphEnd();
			}
		}

		private void EnsureEndsWithParagraph(BlockContainerBase container)
		{
			// A container that is empty, or ends with a table, gets a paragraph formatted with the
			// current style.
			if (container.Blocks.Count == 0 || !(container.Blocks.Last() is Paragraph))
			{
				Paragraph paragraph = new Paragraph();
				this.CurrentStyle.ApplyStyleToParagraph(paragraph);
				container.Blocks.Add(paragraph);
			}
		}

		private void AddBlock(Block block, int level)
		{
			// A block at a shallower level ends every deeper open table before it is placed.
			this.CloseTables(level);
			if (level == 0)
			{
				this.CurrentSection.Blocks.Add(block);
				return;
			}

			this.EnsureTableLevel(level);
			this.tables[level - 1].CurrentCell.Add(block);
		}

		private void EnsureTableLevel(int level)
		{
			while (this.tables.Count < level)
			{
				Table table = new Table();
				int containerLevel = this.tables.Count;
				// The table is placed before its state is added. At that moment tables.Count
				// equals containerLevel, so AddBlock closes nothing. Example: reaching level 2
				// with no tables open puts table 1 in the section, then table 2 in table 1's open
				// cell.
				this.AddBlock(table, containerLevel);
				this.tables.Add(new TableBuildState { Table = table });
			}
		}

		/// <summary>Tables deeper than the level end; cells read after the last \row make a last row.</summary>
		private void CloseTables(int level)
		{
			while (this.tables.Count > level)
			{
				TableBuildState state = this.tables[this.tables.Count - 1];
				// Blocks read after the last \cell still form a cell, and leftover cells form a
				// last row.
				if (state.CurrentCell.Count > 0)
				{
					state.Cells.Add(state.CurrentCell);
					state.CurrentCell = new List<Block>();
				}

				if (state.Cells.Count > 0)
				{
					int saved = this.CurrentStyle.CurrentNestingLevel;
					// HandleRowEnd reads its level from CurrentStyle, so it is set to this table's
					// depth for the call. That level already exists, so EnsureTableLevel creates
					// nothing.
					this.CurrentStyle.CurrentNestingLevel = this.tables.Count;
					this.HandleRowEnd();
					this.CurrentStyle.CurrentNestingLevel = saved;
				}

				this.tables.RemoveAt(this.tables.Count - 1);
				if (state.Table.Rows.Count == 0)
				{
					// A table that never got a row is taken back out of its container.
					state.Table.Parent.Children.Remove(state.Table);
				}
			}
		}

		private void ApplyTableProperties(Table table, RtfRowStyle rowStyle)
		{
			table.FlowDirection = rowStyle.FlowDirection;
			table.LayoutMode = rowStyle.AutoFit;
			table.HorizontalAlignment = rowStyle.TableHorizontalAlignment;
			if (rowStyle.TableStyleDefinition != null)
			{
				table.StyleName = rowStyle.TableStyleDefinition.Name;
			}

			if (rowStyle.Borders.IsSet)
			{
				table.Borders = rowStyle.Borders.ToTableBorders();
			}

			TableWidthUnit width = RtfRowStyle.ToWidthUnit(rowStyle.PreferredWidthUnitType, rowStyle.PreferredWidthValue);
			if (width != null)
			{
				table.PreferredWidth = width;
			}

			// An indent of type 3 is read in twips. Without one, the row's left position in twips
			// plus DefaultCellPadding (already in DIP) gives the indent.
			if (rowStyle.TableIndentType == 3)
			{
				table.TableIndent = Unit.TwipToDip(rowStyle.TableIndentValue);
			}
			else if (rowStyle.TableRowPosition != 0)
			{
				table.TableIndent = Unit.TwipToDip(rowStyle.TableRowPosition) + rowStyle.DefaultCellPadding;
			}

			// The twips sides that were given replace those sides of the current padding; the
			// others stay. DefaultCellPadding is used only when no side was given, and only for
			// left and right, cut to an int.
			Padding? padding = rowStyle.CellPadding.ToPadding(table.CellPadding);
			if (padding != null)
			{
				table.CellPadding = padding.Value;
			}
			else if (rowStyle.DefaultCellPadding > 0)
			{
				int gap = (int)rowStyle.DefaultCellPadding;
				table.CellPadding = new Padding(gap, table.CellPadding.Top, gap, table.CellPadding.Bottom);
			}

			double? spacing = rowStyle.DefaultCellSpacing.Left.ToDip();
			if (spacing != null)
			{
				// Only the left spacing is read, and only in twips. The value is doubled.
				table.CellSpacing = spacing.Value * 2;
			}
		}

		private void ApplyCellProperties(TableCell cell, RtfCellStyle cellStyle, RtfRowStyle rowStyle, ref int previousBoundary)
		{
			cell.VerticalAlignment = cellStyle.VerticalAlignment;
			if (cellStyle.Background != null)
			{
				cell.Background = cellStyle.Background.Value;
			}

			if (cellStyle.Borders.IsSet)
			{
				cell.Borders = cellStyle.Borders.ToTableCellBorders();
			}

			Padding? padding = cellStyle.Padding.ToPadding(cell.Padding);
			if (padding != null)
			{
				cell.Padding = padding.Value;
			}

			TableWidthUnit width = RtfRowStyle.ToWidthUnit(cellStyle.PreferredWidthUnitType, cellStyle.PreferredWidthValue);
			// A preferred width in percent or twips wins. Otherwise the width is the distance from
			// the previous boundary to this cell's \cellx.
			if (width == null && cellStyle.CellXBoundry != null)
			{
				width = new TableWidthUnit(TableWidthUnitType.Fixed, Unit.TwipToDip(cellStyle.CellXBoundry.Value - previousBoundary));
			}

			if (cellStyle.CellXBoundry != null)
			{
				// The boundary moves forward even when a preferred width was used, so the next
				// cell measures from this cell's right edge.
				previousBoundary = cellStyle.CellXBoundry.Value;
			}

			if (width != null)
			{
				cell.PreferredWidth = width;
			}
		}
	}
}
