/*
 * Sets document-wide footnote, endnote, tab width and line-breaking settings, and holds small
 * predicates, selectors and nested helper classes for the editor. Each public setter follows one
 * sequence: check editing permission and return silently if it is denied, open an UndoGroupScope
 * with a localized name, wrap the value in a command context, and execute the matching
 * DocumentCommands command inside that scope. TableOfContentsEditor prepares a table of contents
 * field before insertion and refreshes it on update. It makes sure each non-blank entry paragraph
 * carries a bookmark, records one entry info per bookmarked paragraph, and re-evaluates the page
 * reference fields between the field's start and end. The three filter classes keep their inputs
 * in public fields, which must be assigned before their predicate is called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Annotations.Bookmarks;
using Telerik.WinForms.Documents.Commands.Styles.Documents;
using Telerik.WinForms.Documents.Commands.Styles.Paragraphs;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinForms.Documents.Model
{
	/// <summary>
	/// Provides a collection of methods for selective modification of the document along with maintenance of undo/redo history. 
	/// 
	/// Editor maintains a separate notion of Document Range and Selection, which is synchronized with the UI, if it is present. 
	/// 
    /// The Document Range is used as the default range for editing operations, when no range is specified.</summary>
	public partial class RadDocumentEditor : IDocumentEditor, Telerik.WinForms.Documents.UI.ITextInputCommandsHandler
	{
		/// <summary>
		/// Changes the document-wide Footnotes' NumberingRestartType property. 
		/// </summary>
		/// <param name="numberingRestartType">The new value.</param>
		public void ChangeDocumentFootnotesNumberingRestartType(Telerik.WinForms.Documents.Model.Notes.NumberingRestartType numberingRestartType)
		{
			// Editing permission is checked with the arguments false, null, null. When it fails
			// the method returns without an exception and without touching undo history, so the
			// caller gets no sign that the change was skipped.
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			// The scope groups everything the command records into one undo step named by the
			// localized text. Leaving the using block closes the group even if Execute throws.
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_FootnoteCommand_Name")))
			{
				// The context's generic type argument must match the value type the command works
				// with; here it is NumberingRestartType.
				Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Model.Notes.NumberingRestartType> docContext = new Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Model.Notes.NumberingRestartType>(this.Document, numberingRestartType);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentFootnotesNumberingRestartType.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide Footnotes' Position property. 
		/// </summary>
		/// <param name="footnotesPosition">The new value.</param>
		public void ChangeDocumentFootnotesPosition(Telerik.WinForms.Documents.Model.Notes.FootnotesPosition footnotesPosition)
		{
			// Same permission gate and undo grouping as the footnote restart-type setter, under
			// the same footnote undo label.
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_FootnoteCommand_Name")))
			{
				Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Model.Notes.FootnotesPosition> docContext = new Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Model.Notes.FootnotesPosition>(this.Document, footnotesPosition);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentFootnotesPosition.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide Endnotes' NumberingFormat property.
		/// </summary>
		/// <param name="numberingFormat">The new value.</param>
		public void ChangeDocumentEndnotesNumberingFormat(Telerik.WinForms.Documents.Lists.ListNumberingFormat numberingFormat)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			// Endnote setters share the endnote undo label, so each of them shows under one name
			// in history.
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_EndnoteCommand_Name")))
			{
				Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Lists.ListNumberingFormat> docContext = new Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Lists.ListNumberingFormat>(this.Document, numberingFormat);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentEndnotesNumberingFormat.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide Endnotes' FirstNumber property.
		/// </summary>
		/// <param name="firstNumber">The new value.</param>
		public void ChangeDocumentEndnotesFirstNumber(int firstNumber)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_EndnoteCommand_Name")))
			{
				// The number is forwarded as given; this method does no range check on it.
				Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<System.Int32> docContext = new Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<System.Int32>(this.Document, firstNumber);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentEndnotesFirstNumber.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide Endnotes' NumberingRestartType property.
		/// </summary>
		/// <param name="numberingRestartType">The new value.</param>
		public void ChangeDocumentEndnotesNumberingRestartType(Telerik.WinForms.Documents.Model.Notes.NumberingRestartType numberingRestartType)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_EndnoteCommand_Name")))
			{
				Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Model.Notes.NumberingRestartType> docContext = new Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Model.Notes.NumberingRestartType>(this.Document, numberingRestartType);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentEndnotesNumberingRestartType.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide Endnotes' Position property.
		/// </summary>
		/// <param name="endnotesPosition">The new value.</param>
		public void ChangeDocumentEndnotesPosition(Telerik.WinForms.Documents.Model.Notes.EndnotesPosition endnotesPosition)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_EndnoteCommand_Name")))
			{
				Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Model.Notes.EndnotesPosition> docContext = new Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<Telerik.WinForms.Documents.Model.Notes.EndnotesPosition>(this.Document, endnotesPosition);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentEndnotesPosition.Execute(docContext);
			}
		}


		/// <summary>
		/// Changes the document-wide TabWidth property.
		/// </summary>
		/// <param name="tabWidth">The new value.</param>
		public void ChangeDocumentDefaultTabWidth(double tabWidth)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			// The undo step takes its name from the tab stops command text rather than a name
			// specific to the default tab width.
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_TabStopsCommand_Name")))
			{
				// The width is passed through unchanged; no unit conversion or validation happens
				// here.
				Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<System.Double> docContext = new Telerik.WinForms.Documents.Commands.Styles.Documents.ChangeDocumentStylePropertyCommandContext<System.Double>(this.Document, tabWidth);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentDefaultTabWidth.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide IsStrictLineBreakingRuleEnabled property.
		/// </summary>
		/// <param name="value">The new value.</param>
		public void ChangeDocumentIsStrictLineBreakingRuleEnabled(bool value)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeDocumentIsStrictLineBreakingRuleEnabled_Name")))
			{
				// The line-breaking setters use ChangeDocumentPropertyCommandContext from
				// Commands.Styles, not the ChangeDocumentStylePropertyCommandContext that the note
				// and tab setters use.
				Telerik.WinForms.Documents.Commands.Styles.ChangeDocumentPropertyCommandContext<System.Boolean> docContext = new Telerik.WinForms.Documents.Commands.Styles.ChangeDocumentPropertyCommandContext<System.Boolean>(this.Document, value);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentIsStrictLineBreakingRuleEnabled.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide NoLineBreaksBeforeRule property.
		/// </summary>
		/// <param name="lineBreakingCharacterRule">The new value.</param>
		public void ChangeDocumentNoLineBreaksBeforeRule(LineBreakingRule lineBreakingCharacterRule)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeDocumentNoLineBreaksBeforeRule_Name")))
			{
				Telerik.WinForms.Documents.Commands.Styles.ChangeDocumentPropertyCommandContext<LineBreakingRule> docContext = new Telerik.WinForms.Documents.Commands.Styles.ChangeDocumentPropertyCommandContext<LineBreakingRule>(this.Document, lineBreakingCharacterRule);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentNoLineBreaksBeforeRule.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide NoLineBreaksAfterRule property.
		/// </summary>
		/// <param name="lineBreakingCharacterRule">The new value.</param>
		public void ChangeDocumentNoLineBreaksAfterRule(LineBreakingRule lineBreakingCharacterRule)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeDocumentNoLineBreaksAfterRule_Name")))
			{
				Telerik.WinForms.Documents.Commands.Styles.ChangeDocumentPropertyCommandContext<LineBreakingRule> docContext = new Telerik.WinForms.Documents.Commands.Styles.ChangeDocumentPropertyCommandContext<LineBreakingRule>(this.Document, lineBreakingCharacterRule);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentNoLineBreaksAfterRule.Execute(docContext);
			}
		}

		/// <summary>
		/// Changes the document-wide LineBreakingRuleLanguage property.
		/// </summary>
		/// <param name="lineBreakingRuleLanguage">The new value.</param>
		public void ChangeDocumentLineBreakingRuleLanguage(LineBreakingRuleLanguage lineBreakingRuleLanguage)
		{
			if (!this.permissionChecker.HasEditingPermissions(false, null, null))
			{
				return;
			}
			using (Telerik.WinForms.Documents.History.UndoGroupScope scope = new Telerik.WinForms.Documents.History.UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeDocumentLineBreakingRuleLanguage_Name")))
			{
				Telerik.WinForms.Documents.Commands.Styles.ChangeDocumentPropertyCommandContext<LineBreakingRuleLanguage> docContext = new Telerik.WinForms.Documents.Commands.Styles.ChangeDocumentPropertyCommandContext<LineBreakingRuleLanguage>(this.Document, lineBreakingRuleLanguage);
				Telerik.WinForms.Documents.Commands.DocumentCommands.ChangeDocumentLineBreakingRuleLanguage.Execute(docContext);
			}
		}

		/// <summary>
		/// True when the revision start lies inside no other revision range, so it is not nested in
		/// another revision. The false argument is passed through to GetContainingAnnotationRanges
		/// as given.
		/// </summary>
		private bool IsTopLevelRevisionStart(Telerik.WinForms.Documents.Model.Revisions.RevisionRangeStart s)
		{
			return !System.Linq.Enumerable.Any<Telerik.WinForms.Documents.Model.Revisions.RevisionRangeStart>(this.Document.GetContainingAnnotationRanges<Telerik.WinForms.Documents.Model.Revisions.RevisionRangeStart>(s, false));
		}

		/// <summary>
		/// Method-group wrapper over TableRow.HasRevisions, shaped so it can serve as a delegate.
		/// </summary>
		private static bool IsRowWithRevisions(TableRow row)
		{
			return row.HasRevisions;
		}

		private static bool IsParagraphWithRevisions(Paragraph p)
		{
			return p.HasRevisions;
		}

		/// <summary>
		/// Same test as IsTopLevelRevisionStart: true only when no enclosing revision range is
		/// found.
		/// </summary>
		private bool IsOutermostRevisionStart(Telerik.WinForms.Documents.Model.Revisions.RevisionRangeStart s)
		{
			return !System.Linq.Enumerable.Any<Telerik.WinForms.Documents.Model.Revisions.RevisionRangeStart>(this.Document.GetContainingAnnotationRanges<Telerik.WinForms.Documents.Model.Revisions.RevisionRangeStart>(s, false));
		}

		/// <summary>
		/// Same result as IsRowWithRevisions.
		/// </summary>
		private static bool RowContainsRevisions(TableRow row)
		{
			return row.HasRevisions;
		}

		/// <summary>
		/// Same result as IsParagraphWithRevisions.
		/// </summary>
		private static bool ParagraphContainsRevisions(Paragraph p)
		{
			return p.HasRevisions;
		}

		/// <summary>
		/// Breaks one selection range into per-paragraph and per-table ranges, passing false as the
		/// second argument.
		/// </summary>
		private static System.Collections.Generic.IEnumerable<Telerik.WinForms.Documents.Selection.SelectionRange> SplitToParagraphsAndTables(Telerik.WinForms.Documents.Selection.SelectionRange r)
		{
			return Telerik.WinForms.Documents.Selection.SelectionRangeCollection.SplitRangeToParagraphsAndTables(r, false);
		}

		private static bool IsTableRange(Telerik.WinForms.Documents.Selection.SelectionRange r)
		{
			return r.SelectedElement is Table;
		}

		/// <summary>
		/// The cast throws InvalidCastException unless SelectedElement is a Table, so check with
		/// IsTableRange first.
		/// </summary>
		private static Table GetTableFromRange(Telerik.WinForms.Documents.Selection.SelectionRange r)
		{
			return (Table)r.SelectedElement;
		}

		private static System.Collections.Generic.IEnumerable<TableRow> GetTableRows(Table t)
		{
			return t.Rows;
		}

		/// <summary>
		/// Constant predicates, for call sites that expect a parameterless bool delegate.
		/// </summary>
		private static bool ReturnFalse()
		{
			return false;
		}

		private static bool ReturnTrue()
		{
			return true;
		}

		private static bool IsRowInserted(TableRow row)
		{
			return row.IsInserted;
		}

		/// <summary>
		/// Selectors over pairs that map an annotation range start to a flag: this one returns the
		/// flag.
		/// </summary>
		private static bool GetPairValue(System.Collections.Generic.KeyValuePair<AnnotationRangeStart, System.Boolean> c)
		{
			return c.Value;
		}

		private static HierarchicalIndex GetPairKeyHierarchicalIndex(System.Collections.Generic.KeyValuePair<AnnotationRangeStart, System.Boolean> c)
		{
			// Maps a pair to the HierarchicalIndex built from its key's first layout box, with 0
			// as the second argument.
			return HierarchicalIndex.GetHierarchicalIndexByBox(c.Key.FirstLayoutBox, 0);
		}

		private static AnnotationRangeStart GetPairKey(System.Collections.Generic.KeyValuePair<AnnotationRangeStart, System.Boolean> c)
		{
			return c.Key;
		}

		private static bool IsInsertedRow(TableRow row)
		{
			return row.IsInserted;
		}

		/// <summary>
		/// Same index computation as GetPairKeyHierarchicalIndex, applied directly to a range
		/// start.
		/// </summary>
		private static HierarchicalIndex GetRangeStartHierarchicalIndex(AnnotationRangeStart c)
		{
			return HierarchicalIndex.GetHierarchicalIndexByBox(c.FirstLayoutBox, 0);
		}

		private static bool IsTableElement(DocumentElement i)
		{
			return i is Table;
		}

		/// <summary>
		/// True only when the row has exactly one cell.
		/// </summary>
		private static bool HasSingleCell(TableRow r)
		{
			return r.Cells.Count == 1;
		}

		/// <summary>
		/// True when every cell in the row has a row span. Enumerable.All returns true for an empty
		/// sequence, so a row with no cells also yields true.
		/// </summary>
		private static bool AllCellsHaveRowSpan(TableRow r)
		{
			TableCellCollection cells = r.Cells;
			
				// The delegate is built once and kept in the static cellHasRowSpanPredicate field,
				// so later calls reuse it instead of allocating a new one.
				if (cellHasRowSpanPredicate == null)
				{
					cellHasRowSpanPredicate = new System.Func<TableCell, bool>(CellHasRowSpan);
				}
				return System.Linq.Enumerable.All<TableCell>(cells, cellHasRowSpanPredicate);
			
		}

		private static bool CellHasRowSpan(TableCell c)
		{
			return c.HasRowSpan;
		}

		/// <summary>
		/// Orders cells by row first, then by column. Example: c1 at (row 2, col 5) and c2 at (row
		/// 2, col 3) have the same row, so the columns are compared: 5 against 3 gives a positive
		/// result and c1 sorts after c2. For c1 at (1, 9) and c2 at (2, 0) the rows differ, so the
		/// result is negative and c1 comes first.
		/// </summary>
		private static int CompareCellsByGridPosition(TableCell c1, TableCell c2)
		{
			int index;
			if (c1.GridRowIndex == c2.GridRowIndex)
			{
				index = c1.GridColumnIndex;
				return index.CompareTo(c2.GridColumnIndex);
			}
			index = c1.GridRowIndex;
			return index.CompareTo(c2.GridRowIndex);
		}

		/// <summary>
		/// Selects fields whose header/footer update behavior is OnShowing.
		/// </summary>
		private static bool UpdatesOnHeaderFooterShowing(FieldRangeStart fs)
		{
			return fs.Field.HeaderFooterUpdateBehavior == Telerik.WinForms.Documents.Model.Fields.HeaderFooterFieldUpdateBehavior.OnShowing;
		}

		private static System.Collections.Generic.IEnumerable<FieldRangeStart> GetGroupFieldStarts(Telerik.WinForms.Documents.Model.Fields.FieldsUpdateGroup group)
		{
			return group.FieldStarts;
		}

		/// <summary>
		/// Same projection as GetGroupFieldStarts.
		/// </summary>
		private static System.Collections.Generic.IEnumerable<FieldRangeStart> SelectGroupFieldStarts(Telerik.WinForms.Documents.Model.Fields.FieldsUpdateGroup group)
		{
			return group.FieldStarts;
		}

		/// <summary>
		/// True for either a citation field or a bibliography field.
		/// </summary>
		private static bool IsBibliographicField(FieldRangeStart fs)
		{
			return fs.Field is CitationField || fs.Field is BibliographyField;
		}

		private static bool IsSequentialField(FieldRangeStart fieldStart)
		{
			return fieldStart.Field is SequentialField;
		}

		private static bool IsNotInList(Paragraph p)
		{
			return !p.IsInList;
		}

		/// <summary>
		/// True only for a list paragraph that is absolute item 0 of its document list and sits at
		/// level 0. A paragraph that is the list's first item at level 1 returns false. The
		/// &amp;&amp; short-circuits, so the list lookup runs only for paragraphs that are in a
		/// list.
		/// </summary>
		private bool IsFirstItemOfTopLevelList(Paragraph p)
		{
			if (p.IsInList && this.Document.ListManager.GetDocumentListById(p.ListId).GetAbsoluteListItemIndex(p) == 0)
			{
				return p.ListLevel == 0;
			}
			return false;
		}
		/// <summary>
		/// Builds a tab stop of type Clear at the same position as the given stop, with no leader.
		/// </summary>
		private static TabStop CreateClearTabStop(TabStop ts)
		{
			return new TabStop(TabStopType.Clear, ts.Position, TabStopLeader.None);
		}

		private static bool IsInList(Paragraph p)
		{
			return p.IsInList;
		}

		private static System.Collections.Generic.IEnumerable<TableCell> GetRowCells(TableRow r)
		{
			return r.Cells;
		}

		/// <summary>
		/// Helper bound to one RadDocumentEditor. All of its edits go through that editor's
		/// document and DocumentCommands, so they follow the document's current caret and history.
		/// </summary>
		class TableOfContentsEditor
		{
			private readonly RadDocumentEditor documentEditor;

			/// <summary>
			/// Static cached delegate shared by every instance. It is created the first time
			/// UpdatePageReferenceFieldsInsideTableOfContents runs.
			/// </summary>
			private static Action<FieldRangeStart> cachePaginationInformationAction;

			public TableOfContentsEditor(RadDocumentEditor documentEditor)
			{
				this.documentEditor = documentEditor;
				return;
			}

			/// <summary>
			/// When the field is shown as code, its fragment is saved first and the field is then
			/// updated. Update runs before the type check, so even a field that is not a
			/// TableOfContentsField is updated before false is returned. For a table of contents
			/// field the entry infos are rebuilt, and this can insert bookmarks into the document.
			/// </summary>
			public bool ExecuteCommandsBeforeUpdateTableOfContentsField(FieldRangeStart tocFieldStart)
			{
				FieldDisplayMode displayMode = tocFieldStart.Field.DisplayMode;
				if (displayMode == FieldDisplayMode.Code)
				{
					documentEditor.SaveFragment(tocFieldStart, displayMode);
				}
				tocFieldStart.Update();
				TableOfContentsField field = tocFieldStart.Field as TableOfContentsField;
				if (field == null)
				{
					return false;
				}
				List<Paragraph> lstEntries = field.GetAllParagraphEntries();
				UpdateEntryInfos(field, lstEntries);
				return true;
			}

			/// <summary>
			/// Collects the page reference fields inside the table of contents and caches
			/// pagination information for all of them. It then updates each one to Result mode
			/// inside a single BeginUpdate/EndUpdate batch, forces a layout update, puts the caret
			/// back and saves position and selection.
			/// </summary>
			public void UpdatePageReferenceFieldsInsideTableOfContents(FieldRangeStart tocFieldStart)
			{
				List<FieldRangeStart> lstFieldStarts = GetPageReferenceFieldStartsInsideTableOfContents(tocFieldStart);
				// Caching runs for every field before any field is updated, so no cached value is
				// taken after an earlier field's update.
				lstFieldStarts.ForEach(cachePaginationInformationAction ?? (cachePaginationInformationAction = new Action<FieldRangeStart>(TableOfContentsEditor.CachePaginationInformation)));
				documentEditor.Document.BeginUpdate();
				// Copy of the caret position, constructed with true. It is restored after layout
				// and disposed in the finally block.
				DocumentPosition cachePosition = new DocumentPosition(documentEditor.Document.CaretPosition, true);
				try
				{
					foreach (FieldRangeStart fieldStart in lstFieldStarts)
					{
						documentEditor.UpdateFieldInternal(fieldStart, FieldDisplayMode.Result);
					}
					documentEditor.Document.EndUpdate();
					// Layout is refreshed after EndUpdate so the updated page numbers are laid out
					// before the caret moves back.
					Telerik.WinForms.Documents.Commands.DocumentCommands.UpdateDocumentLayout.Execute(new UpdateDocumentLayoutCommandContext(documentEditor.Document, true, true));
					documentEditor.Document.CaretPosition.MoveToPosition(cachePosition);
					DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(documentEditor.Document));
				}
				finally
				{
					if (cachePosition != null)
					{
						((IDisposable)cachePosition).Dispose();
					}
				}
			}

			/// <summary>
			/// Makes room for the field: if the caret is mid-paragraph, a line break first starts a
			/// new paragraph. A second break is then inserted and the caret steps back one
			/// position, which leaves it in the paragraph between the two breaks. That paragraph
			/// has its formatting cleared before the entries are built.
			/// </summary>
			public void ExecuteCommandsBeforeInsertTableOfContentsField(TableOfContentsField tocField)
			{
				if (!TableOfContentsField.IsAtParagraphStart(documentEditor.Document.CaretPosition))
				{
					InsertTextCommandContext insertTextCommandContext = new InsertTextCommandContext(documentEditor.Document, "\r\n", new StyleDefinition(StyleType.Default));
					DocumentCommands.InsertText.Execute(insertTextCommandContext);
				}
				InsertTextCommandContext s2Context = new InsertTextCommandContext(documentEditor.Document, "\r\n", new StyleDefinition(StyleType.Default));
				DocumentCommands.InsertText.Execute(s2Context);
				documentEditor.Document.CaretPosition.MoveToPrevious();
				// The context carries null properties and null paragraphs; it relies on the
				// command's own target selection.
				ChangeParagraphStylePropertyCommandContext<ParagraphProperties> clearFormattingCommandContext = new ChangeParagraphStylePropertyCommandContext<ParagraphProperties>(documentEditor.Document, (ParagraphProperties)null, (IEnumerable<Paragraph>)null);
				DocumentCommands.ClearParagraphFormatting.Execute(clearFormattingCommandContext);
				DocumentPosition cachePosition = new DocumentPosition(documentEditor.Document.CaretPosition, true);
				try
				{
					// The entries' tab stop comes from the page width of the section at the caret,
					// computed after the paragraph is prepared.
					double tabStopPosition = RadDocumentEditor.TableOfContentsEditor.GetTabStopPosition(documentEditor.Document.CaretPosition);
					tocField.Document = documentEditor.Document;
					List<Paragraph> lstEntriesParagraphs = tocField.GetAllParagraphEntries();
					// The paragraph holding the caret is remembered. If it is also an entry
					// paragraph, the cached position is moved to its start before the caret is
					// restored.
					Paragraph p = cachePosition.GetCurrentParagraphBox().AssociatedParagraph;
					tocField.ClearEntryInfos();
					Dictionary<Paragraph, string> bookmaksMappedToParagraphs = EnsureParagraphsHaveBookmarksForTableOfContents(lstEntriesParagraphs);
					foreach (Paragraph paragraph in bookmaksMappedToParagraphs.Keys)
					{
						string tcEntry;
						// TryGetValue leaves tcEntry null when the paragraph has no mapping in
						// paragraphToTc, and that null is passed to AddTableOfContentsEntryInfo.
						tocField.paragraphToTc.TryGetValue(paragraph, out tcEntry);
						tocField.AddTableOfContentsEntryInfo(bookmaksMappedToParagraphs[paragraph], tcEntry, paragraph, tabStopPosition);
						if (p == paragraph)
						{
							cachePosition.MoveToStartOfDocumentElement(paragraph);
						}
					}
					documentEditor.Document.CaretPosition.MoveToPosition(cachePosition);
				}
				finally
				{
					if (cachePosition != null)
					{
						((IDisposable)cachePosition).Dispose();
					}
				}
			}

			/// <summary>
			/// Returns the width of the page face for the section containing the position, computed
			/// from the section's bounding rectangle size.
			/// </summary>
			private static double GetTabStopPosition(DocumentPosition insertPosition)
			{
				SectionLayoutBox currentSection = insertPosition.GetCurrentSectionBox();
				return currentSection.GetPageFaceSize(currentSection.BoundingRectangle.Size).Width;
			}
			/// <summary>
			/// Walks inline by inline from just after the field start until it reaches the field's
			/// End. It collects starts of PageReferenceField fields, including nested ones, because
			/// every inline in between is visited.
			/// </summary>
			private List<FieldRangeStart> GetPageReferenceFieldStartsInsideTableOfContents(FieldRangeStart tocFieldStart)
			{
				DocumentPosition docPosition = new DocumentPosition(documentEditor.Document);
				docPosition.MoveToInline(tocFieldStart);
				docPosition.MoveToNext();
				List<FieldRangeStart> lstDynamicFieldStarts = new List<FieldRangeStart>();
				while (docPosition.GetCurrentInline() != tocFieldStart.End)
				{
					FieldRangeStart fieldStart = docPosition.GetCurrentInline() as FieldRangeStart;
					if (fieldStart != null && fieldStart.Field is PageReferenceField)
					{
						lstDynamicFieldStarts.Add(fieldStart);
					}
					docPosition.MoveToNextInline();
				}
				return lstDynamicFieldStarts;
			}

			/// <summary>
			/// Same entry-building steps as the insert path, without moving the caret. Existing
			/// entry infos are cleared first, so each call rebuilds them from scratch.
			/// </summary>
			private void UpdateEntryInfos(TableOfContentsField tocField, List<Paragraph> paragraphs)
			{
				tocField.ClearEntryInfos();
				double tabStopPosition = RadDocumentEditor.TableOfContentsEditor.GetTabStopPosition(documentEditor.Document.CaretPosition);
				Dictionary<Paragraph, string> bookmaksMappedToParagraphs = this.EnsureParagraphsHaveBookmarksForTableOfContents(paragraphs);
				using (Dictionary<Paragraph, string>.KeyCollection.Enumerator enumerator = bookmaksMappedToParagraphs.Keys.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						Paragraph p = enumerator.Current;
						string tcEntry;
						tocField.paragraphToTc.TryGetValue(p, out tcEntry);
						tocField.AddTableOfContentsEntryInfo(bookmaksMappedToParagraphs[p], tcEntry, p, tabStopPosition);
					}
				}
			}
			/// <summary>
			/// For each paragraph, selects it from start to end and skips it if the selected text
			/// is empty after trimming. A whitespace-only paragraph gets no bookmark and no entry.
			/// Otherwise it reuses a bookmark found in that span, or generates a name with the
			/// table of contents prefix and inserts a new bookmark. The same paragraph listed twice
			/// writes the same dictionary key again.
			/// </summary>
			private Dictionary<Paragraph, string> EnsureParagraphsHaveBookmarksForTableOfContents(List<Paragraph> paragraphs)
			{
				Dictionary<Paragraph, string> boomarksToParagraphs = new Dictionary<Paragraph, string>();
				using (List<Paragraph>.Enumerator enumerator = paragraphs.GetEnumerator())
				{
					while (enumerator.MoveNext())
					{
						Paragraph p = enumerator.Current;
						DocumentPosition startPosition = new DocumentPosition(documentEditor.Document);
						startPosition.MoveToStartOfDocumentElement(p);
						DocumentPosition endPosition = new DocumentPosition(documentEditor.Document);
						endPosition.MoveToEndOfDocumentElement(p);
						DocumentSelection currentHeadingSelection = new DocumentSelection(documentEditor.Document);
						currentHeadingSelection.SetSelectionStart(startPosition);
						currentHeadingSelection.AddSelectionEnd(endPosition);
						if (!string.IsNullOrEmpty(currentHeadingSelection.GetSelectedText().Trim()))
						{
							string bookmarkName = null;
							// The false argument is passed through as given; bookmarkName is used
							// only when the search succeeds.
							bool bookmarkFound = FieldsHelperMethods.TryFindAppropriateBookmark(startPosition, endPosition, out bookmarkName, false);
							if (!bookmarkFound)
							{
								bookmarkName = documentEditor.Document.GenerateBookmarkName(TableOfContentsField.TocPrefix);
								InsertBookmarkCommandContext insertOrSetBookmarkCommandContext = new InsertBookmarkCommandContext(documentEditor.Document, bookmarkName, startPosition, endPosition);
								DocumentCommands.InsertBookmark.Execute(insertOrSetBookmarkCommandContext);
							}
							boomarksToParagraphs[p] = bookmarkName;
						}
					}
				}
				return boomarksToParagraphs;
			}

			/// <summary>
			/// Delegate target that lets the pagination caching run through List.ForEach.
			/// </summary>
			private static void CachePaginationInformation(FieldRangeStart fieldStart)
			{
				fieldStart.CachePaginationInformation();
			}
		}
		/// <summary>
		/// Predicate holder that matches SEQ fields belonging to one caption label.
		/// captionDefinition must be assigned before use, because a sequential field with a null
		/// definition throws NullReferenceException.
		/// </summary>
		private sealed class CaptionSequenceFilter
		{
        	public CaptionDefinition captionDefinition;
        	
        	public CaptionSequenceFilter()
			{
			}

			public bool IsCaptionSequenceField(FieldRangeStart f)
			{
				if (f.Field is SequentialField)
				{
					// The comparison is string ==, which is ordinal and case-sensitive. With Label
					// "Figure", a field with SequenceID "Figure" matches and one with "figure"
					// does not.
					return ((SequentialField)f.Field).SequenceID == this.captionDefinition.Label;
				}
				return false;
			}
		}

		/// <summary>
		/// Predicate holder for paragraphs whose list has not been indented yet. Both fields must
		/// be set before IsInNotIndentedList is called.
		/// </summary>
		private sealed class NotIndentedListFilter
		{
			public List<DocumentList> alreadyIndentedLists;
			public RadDocumentEditor documentEditor;

			public NotIndentedListFilter()
			{
			}

			public bool IsInNotIndentedList(Paragraph p)
			{
				if (!p.IsInList)
				{
					return false;
				}
				// Looks up the paragraph's DocumentList by ListId, and returns true when that list
				// is absent from alreadyIndentedLists using the list's default equality.
				return !this.alreadyIndentedLists.Contains(this.documentEditor.Document.ListManager.GetDocumentListById(p.ListId));
			}
		}

		/// <summary>
		/// Predicate holder that matches tab stops near oldTabStop, with closeness decided by
		/// TabStop.AreClose.
		/// </summary>
		private sealed class CloseTabStopFilter
		{
			public TabStop oldTabStop;

			public CloseTabStopFilter()
			{
			}

			public bool IsCloseToOldTabStop(TabStop t)
			{
				return TabStop.AreClose(t, this.oldTabStop);
			}
		}
	}
}
