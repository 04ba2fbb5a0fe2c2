using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Security;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Base;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents the document editor and provides methods to change the document model.
    /// </summary>
    public partial class RadDocumentEditor : IDocumentEditor, Telerik.WinForms.Documents.UI.ITextInputCommandsHandler
    {
        #region Methods

        /// <summary>
        /// Merges the table cells in the selection.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Single entry point for executing the command. Most of the logic is separated to other methods.")]
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Executes various commands and contains the main logic for the execution of the command.")]
        public void MergeTableCells()
        {
            if (!CommandHelper.CanExecuteMergeCells(this.Document.Selection))
            {
                return;
            }

            this.Document.BeginUpdate();
            this.Document.BeginStructureChange();
            this.Document.IsPaginationSuspended = true;

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_MergeTableCellsCommand_Name")))
            {
                List<TableCell> cellsToMerge = RadDocumentEditor.GetSelectionCellsAndSpan(this.Document.Selection, out int rowSpan, out int columnSpan);

                // Cells are flagged before anything else changes. The same selection is read again
                // here to find which cells to flag.
                DocumentCommands.DelegateCommand.Execute(new Commands.DelegateCommandContext(this.Document, this.MarkSelectedCellsForDeletion, null));
                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                DocumentCommands.UpdateDocumentLayout.Execute(new UpdateDocumentLayoutCommandContext(this.Document));

                this.Document.Selection.Clear();

                // The merged cell is built from the span of the whole selected block, not from the
                // number of cells. It is inserted at the position of the first cell before any
                // cell is deleted, so it keeps that place in the row.
                TableCell newCell = CommandHelper.CreateMergedCell(rowSpan, columnSpan, cellsToMerge);
                TableCell cellToMergeTo = cellsToMerge[0];
                // The index is taken while the first cell's layout box is still current. After
                // cells are deleted and the layout is rebuilt, the index is used to find the new
                // merged cell at the same place.
                HierarchicalIndex hierarchicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(cellToMergeTo.FirstLayoutBox);

                Commands.Tables.InsertTableCellCommandContext insertCommandContext = new Commands.Tables.InsertTableCellCommandContext(this.Document, newCell, cellToMergeTo.Row, cellToMergeTo.ChildIndex);
                DocumentCommands.InsertTableCell.Execute(insertCommandContext);

                // The deletions are gathered into a nested undo group with no name, inside the
                // named merge group.
                using (UndoGroupScope undoGroupScope = new UndoGroupScope(this.Document, string.Empty))
                {
                    // Cells are deleted from last to first in the sorted order, so rows and cells
                    // that have not been deleted yet do not shift under the loop.
                    for (int i = cellsToMerge.Count - 1; i >= 0; i--)
                    {
                        TableCell cell = cellsToMerge[i];

                        // Once its last cell is gone, a row would be left empty, so the whole row
                        // is deleted instead.
                        if (ShouldDeleteEntireRow(cell))
                        {
                            DocumentCommands.DeleteTableRow.Execute(new Commands.Tables.DeleteTableRowCommandContext(this.Document, cell.Row));
                        }
                        else
                        {
                            DocumentCommands.DeleteTableCell.Execute(new Commands.Tables.DeleteTableCellCommandContext(this.Document, cell));
                        }
                    }
                }

                // The layout is rebuilt before the merged cell is looked up by its index, because
                // that lookup works on boxes.
                DocumentCommands.UpdateDocumentLayout.Execute(new UpdateDocumentLayoutCommandContext(this.Document, updateLayout: true));

                TableCell newMergedCell = hierarchicalIndex.GetElement<TableCell>(this.Document);

                this.Document.CaretPosition.MoveToStartOfDocumentElement(newMergedCell);
                this.Document.Selection.Clear();
                this.Document.Selection.AddTableCellToSelection(newMergedCell);
                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
            }

            // These three calls undo the begin calls at the top in reverse order. They run only if
            // no exception leaves the undo scope.
            this.Document.IsPaginationSuspended = false;
            this.Document.EndStructureChange(false);
            this.Document.EndUpdate();
        }

        /// <summary>
        /// Unmerges the merged table cell in the selection.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Single entry point for executing the command. Most of the logic is separated to other methods.")]
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Executes various commands and contains the main logic for the execution of the command.")]
        public void UnmergeTableCells()
        {
            if (!CommandHelper.CanExecuteUnmergeTableCells(this.Document))
            {
                return;
            }

            this.Document.BeginUpdate();
            this.Document.BeginStructureChange();
            this.Document.IsPaginationSuspended = true;

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_UnmergeTableCellsCommand_Name")))
            {
                // The document's layout containers are merged into one before cell boxes are read
                // and the layout is rebuilt.
                this.Document.DocumentLayoutBox.DocumentCollection.MergeContainers(this.Document.DocumentLayoutBox.ChildLayoutBoxes.First);

                //Expect single cell selection
                TableCell cellToUnmerge = null;
                // With a selection, only the first range is used. With no selection, the cell
                // under the caret is unmerged.
                if (!this.Document.Selection.IsEmpty)
                {
                    cellToUnmerge = this.Document.Selection.Ranges.First.SelectedElement as TableCell;
                }
                else
                {
                    // No text or tables were selected. Try get the cell at the caret position.
                    cellToUnmerge = this.Document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell;
                }

                // The spans are read before the cell is deleted, because they decide how many
                // cells are inserted in each row.
                int rowSpan = cellToUnmerge.RowSpan;
                int columnSpan = cellToUnmerge.ColumnSpan;

                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                DocumentCommands.UpdateDocumentLayout.Execute(new UpdateDocumentLayoutCommandContext(this.Document, updateLayout: true));

                this.Document.Selection.Clear();

                TableRow currentRow = cellToUnmerge.Row;
                int index = cellToUnmerge.ChildIndex;

                // A deep copy keeps the content of the merged cell. Its spans are set to the
                // defaults so that it takes only the top-left slot of the old block.
                TableCell cellToStayInPlace = cellToUnmerge.CreateDeepCopy() as TableCell;
                cellToStayInPlace.RowSpan = DocumentDefaultSettings.CELL_ROW_SPAN;
                cellToStayInPlace.ColumnSpan = DocumentDefaultSettings.CELL_COLUMN_SPAN;

                // The original cell is deleted before anything is inserted, so the new cells can
                // start at its old ChildIndex.
                DocumentCommands.DeleteTableCell.Execute(new Commands.Tables.DeleteTableCellCommandContext(this.Document, cellToUnmerge));

                using (UndoGroupScope undoGroupScope = new UndoGroupScope(this.Document, string.Empty))
                {
                    // Start unmerging
                    for (int currentRowIndex = 0; currentRowIndex < rowSpan; currentRowIndex++)
                    {
                        // Rows stop early when the table ends before the row span is used up, so
                        // no cell is inserted past the last row.
                        if (currentRow == null)
                        {
                            break;
                        }

                        for (int currentCellIndex = 0; currentCellIndex < columnSpan; currentCellIndex++)
                        {
                            TableCell newCell;
                            // Only position (0, 0) gets the copied content. Every other slot gets
                            // an empty cell with one paragraph.
                            if (currentRowIndex == currentCellIndex && currentCellIndex == 0)
                            {
                                newCell = cellToStayInPlace;
                            }
                            else
                            {
                                newCell = new TableCell();
                                newCell.Blocks.Add(new Paragraph());
                                newCell.CleanEmptyFormattingSpan();
                            }

                            // In each row, cells go in from the old cell's child index to the
                            // right. Example: index 2 and columnSpan 3 insert at 2, 3 and 4.
                            int insertIndex = index + currentCellIndex;
                            Commands.Tables.InsertTableCellCommandContext insertCommandContext = new Commands.Tables.InsertTableCellCommandContext(this.Document, newCell, currentRow, insertIndex);
                            DocumentCommands.InsertTableCell.Execute(insertCommandContext);
                        }

                        currentRow = currentRow.NextSibling as TableRow;
                    }
                }

                DocumentCommands.UpdateDocumentLayout.Execute(new UpdateDocumentLayoutCommandContext(this.Document, updateLayout: true));
                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
            }

            this.Document.IsPaginationSuspended = false;
            this.Document.EndStructureChange(false);
            this.Document.EndUpdate();
        }

        /// <summary>
        /// This runs through the delegate command, so the flagging happens inside the command
        /// pipeline of the merge's undo group.
        /// </summary>
        private void MarkSelectedCellsForDeletion(RadDocument doc)
        {
            foreach (TableCell cell in RadDocumentEditor.GetSelectionCellsAndSpan(doc.Selection, out int rowSpan, out int columnSpan))
            {
                cell.IsMarkedForDeletion = true;
            }
        }

        /// <summary>
        /// The row is deleted when this is its only cell, or when every other cell in the row spans
        /// rows. Such cells are not counted, and this cell is not counted if it spans rows itself.
        /// Example: three cells, two with a row span, and this one without, leave a count of 0, so
        /// the row goes.
        /// </summary>
        private static bool ShouldDeleteEntireRow(TableCell cellToDelete)
        {
            // If it's the only cell in the row delete the entire row. Merged cells may have several columns span.
            if (cellToDelete.Row.Cells.Count == 1)
            {
                return true;
            }

            int cellsCount = 0;
            foreach (TableCell cell in cellToDelete.Row.Cells)
            {
                if (!cell.HasRowSpan)
                {
                    cellsCount++;
                }
            }

            if (!cellToDelete.HasRowSpan)
            {
                cellsCount--;
            }

            if (cellsCount == 0)
            {
                // There are no cells left after the deletion of this one.
                return true;
            }

            return false;
        }

        private static List<TableCell> GetSelectionCellsAndSpan(Telerik.WinForms.Documents.Selection.DocumentSelection selection, out int rowSpan, out int columnSpan)
        {
            List<TableCell> selectedCells = new List<TableCell>();

            // The minimums start at int.MaxValue and the maximums at 0, so the first cell sets
            // both. With no ranges, rowSpan comes out as 0 - int.MaxValue + 1 and is meaningless,
            // so callers check that merging is possible before getting here.
            int rowIndex = int.MaxValue;
            int rowIndexWithSpan = 0;
            int columnIndex = int.MaxValue;
            int columnIndexWithSpan = 0;

            // Selected tables and rows are turned into ranges that hold single cells, so every
            // range below holds a TableCell.
            Telerik.WinForms.Documents.Selection.SelectionRangeCollection inTableCellSelection = Telerik.WinForms.Documents.Selection.SelectionRangeCollection.GetTransfromedSelectionElementsFromTableOrTableRowToTableCell(selection.Ranges);
            foreach (Telerik.WinForms.Documents.Selection.SelectionRange range in inTableCellSelection)
            {
                TableCell cell = range.SelectedElement as TableCell;

                selectedCells.Add(cell);

                rowIndex = Math.Min(rowIndex, cell.GridRowIndex);
                rowIndexWithSpan = Math.Max(rowIndexWithSpan, cell.GridRowIndex + cell.RowSpan - 1);

                columnIndex = Math.Min(columnIndex, cell.GridColumnIndex);
                columnIndexWithSpan = Math.Max(columnIndexWithSpan, cell.GridColumnIndex + cell.ColumnSpan - 1);
            }

            // Each span is last index minus first index plus one. Example: cells at grid rows 2
            // and 3, the lower one with RowSpan 2, give rowIndex 2 and rowIndexWithSpan 4, so
            // rowSpan is 3. A merged cell inside the selection stretches the block past its own
            // start.
            rowSpan = rowIndexWithSpan - rowIndex + 1;
            columnSpan = columnIndexWithSpan - columnIndex + 1;

            // The cells are sorted with OrderCells, so element 0 is the cell the merged cell is
            // inserted next to. The merge loop also deletes in reverse of this order.
            selectedCells.Sort(OrderCells);

            return selectedCells;
        }

        void Telerik.WinForms.Documents.UI.ITextInputCommandsHandler.InsertHyperlink(HyperlinkInfo info)
        {
            this.InsertHyperlink(info);
        }

        bool Telerik.WinForms.Documents.UI.ITextInputCommandsHandler.InsertText(string text)
        {
            return this.InsertFromUI(text, this.document.GetCurrentSpanStyle(), this.AcceptsReturn);
        }

        bool Telerik.WinForms.Documents.UI.ITextInputCommandsHandler.InsertIMEText(InsertIMETextCommandContext context)
        {
            // The check runs before the undo group opens, so when editing is not allowed no empty
            // undo step is recorded.
            if (!this.permissionChecker.HasEditingPermissions(true, null, null))
            {
                return false;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_InsertTextCommand_Name")))
            {
                using (CommandExecutionScope scope = new CommandExecutionScope(this.Document))
                {
                    // The extra start-up commands run only on the first event of an IME
                    // composition. Later events of the same composition only insert text.
                    if (context.CurrentInputEvent == Telerik.WinForms.Documents.UI.IMECompositionInputEvent.CompositionStart)
                    {
                        this.ExecuteCommandsOnIMEInputStart();
                    }

                    DocumentCommands.InsertIMEText.Execute(context);
                }
            }

            return true;
        }

        /// <summary>
        /// Copies the current selection to the clipboard.
        /// </summary>
        public void Copy()
        {
            this.Copy(null);
        }

        /// <summary>
        /// Copies the current selection to the clipboard, passing the originating
        /// keyboard event on to the clipboard helper.
        /// </summary>
        /// <param name="originalEventArgs">The keyboard event that triggered the copy, or null.</param>
        /// <returns>True if the selection was copied; otherwise false.</returns>
        internal bool Copy(KeyEventArgs originalEventArgs)
        {
            // Measuring and arranging comes first because reading the selected text and copying
            // the elements depend on the layout.
            this.document.EnsureDocumentMeasuredAndArranged();
            if (this.Document.Selection.IsEmpty)
            {
                return false;
            }
            string selectedText = this.Document.Selection.GetSelectedText();
            DocumentFragment selectedFragment = this.Document.Selection.CopySelectedDocumentElements(true);

            // Text is placed before the document fragment in one data object, so other programs
            // can still paste plain text. A SecurityException from the clipboard is reported as a
            // failed copy.
            try
            {
                DataObject dataObject = new DataObject();
                ClipboardEx.SetText(originalEventArgs, selectedText, dataObject);
                ClipboardEx.SetDocument(selectedFragment, dataObject);
                ClipboardEx.SetDataObject(dataObject);
            }
            catch (SecurityException)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Inserts content from the clipboard at the current document position. If the selection is not empty the content replaces the selection.
        /// </summary>
        public void Paste()
        {
            Span span = this.document.GetCurrentSpanStyle();
            this.Paste(span, null);
        }

        internal bool Paste(Span currentSpanStyle, KeyEventArgs originalEventArgs)
        {
            DocumentFragment content = null;
            string text = null;
            bool foundClipboardSupportedItems = false;

            try
            {
                // A document fragment is preferred over plain text when the clipboard holds both.
                // A SecurityException is swallowed, and the paste then reports that nothing was
                // found.
                if (ClipboardEx.ContainsDocument(originalEventArgs))
                {
                    content = ClipboardEx.GetDocument();
                    foundClipboardSupportedItems = true;
                }
                else if (ClipboardEx.ContainsText(originalEventArgs))
                {
                    text = ClipboardEx.GetText(originalEventArgs);
                    foundClipboardSupportedItems = true;
                }
            }
            catch (SecurityException)
            {
            }

            if (!foundClipboardSupportedItems)
            {
                return false;
            }

            if (content != null)
            {
                // With track changes on, the fragment is rebuilt with revision info. If that
                // leaves it empty, the paste counts as done, with nothing inserted.
                if (this.document.IsTrackChangesEnabled)
                {
                    content = content.CreateFragmentForInsert(this.document.CreateRevisionInfo());

                    if (content.IsEmpty)
                    {
                        return true;
                    }
                }

                // When Return is not accepted, content that closes its last paragraph, holds a
                // section, or has more than one paragraph is refused. Example: two paragraphs make
                // the counter reach 2, so the paste returns false.
                if (!this.AcceptsReturn)
                {
                    if (content.IsLastParagraphClosed)
                    {
                        return false;
                    }

                    int lastParagraphIndex = 0;
                    foreach (DocumentElement child in content.DocumentElementsList)
                    {
                        if (child is Paragraph)
                        {
                            lastParagraphIndex++;
                        }
                        else if (child is Section)
                        {
                            return false;
                        }

                        if (lastParagraphIndex > 1)
                        {
                            return false;
                        }
                    }
                }

                return this.InsertFragmentInternal(content);
            }
            else if (!string.IsNullOrEmpty(text))
            {
                return this.InsertTextInternal(text, currentSpanStyle);
            }

            // Clipboard text that is empty is treated as a successful paste with nothing inserted.
            return true;
        }

        /// <summary>
        /// Cuts the contents of the current selection to the clipboard.
        /// </summary>
        public void Cut()
        {
            // A SecurityException while copying stops the deletion too, because Delete runs only
            // after Copy returns.
            if (!this.Document.Selection.IsEmpty)
            {
                try
                {
                    this.Copy();
                    this.Delete(false);
                }
                catch (SecurityException)
                {
                    //the Cut could not be executed because of unsufficient permissions
                }
            }
        }

        /// <summary>
        /// Cuts the contents of the current selection to the clipboard, passing the
        /// originating keyboard event on to the copy operation.
        /// </summary>
        /// <param name="originalEventArgs">The keyboard event that triggered the cut, or null.</param>
        internal void Cut(KeyEventArgs originalEventArgs)
        {
            // This overload deletes only when the copy succeeded, so a failed clipboard write
            // never loses the selection.
            bool copyResult = this.Copy(originalEventArgs);
            if (copyResult)
            {
                this.Delete(true);
            }
        }

        /// <summary>
        /// Moves the current selection to new location.
        /// </summary>
        /// <param name="movePosition">The target position.</param>
        /// <param name="deleteSelection">Indicates whether the selection should be removed.</param>
        public void MoveSelection(DocumentPosition movePosition, bool deleteSelection)
        {
            if (!CommandHelper.CanExecuteMoveSelection(this.Document, movePosition))
            {
                return;
            }

            // Deleting the source needs permission for the current selection. The second check
            // runs on a new selection for the target position.
            if (deleteSelection &&
               !this.permissionChecker.HasEditingPermissions(true, null, null))
            {
                return;
            }

            if (!this.permissionChecker.HasEditingPermissions(false, new Telerik.WinForms.Documents.Selection.DocumentSelection(this.Document), movePosition))
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_MoveSelectionCommand_Name")))
            {
                // The target is copied so that it can be re-anchored while the source is deleted,
                // without moving the caller's position.
                DocumentPosition beginPosition = new DocumentPosition(movePosition);

                DocumentFragment fragment = this.Document.Selection.CopySelectedDocumentElements(true);
                if (deleteSelection)
                {
                    Telerik.WinForms.Documents.Selection.SelectionRange range = this.Document.Selection.Ranges.First;

                    bool isAnchoredToNextFormattingSymbol = false;

                    // A target before the selection does not move when the selection is deleted,
                    // so its box index stays valid. A target after the selection moves, so it is
                    // tied to the next formatting symbol instead.
                    if (movePosition < range.StartPosition)
                    {
                        beginPosition.AnchorToCurrentBoxIndex();
                    }
                    else
                    {
                        beginPosition.AnchorToNextFormattingSymbol();
                        isAnchoredToNextFormattingSymbol = true;
                    }

                    this.Delete(true);

                    if (isAnchoredToNextFormattingSymbol)
                    {
                        beginPosition.RemoveAnchorFromNextFormattingSymbol();
                    }
                    else
                    {
                        beginPosition.RestorePositionFromBoxIndex();
                    }
                }

                this.Document.Selection.Clear();
                this.Document.CaretPosition.MoveToPosition(beginPosition);

                // The anchor is set again before inserting, so that after the insertion
                // beginPosition marks the start of the moved content. The selection then runs from
                // there to the caret.
                beginPosition.AnchorToCurrentBoxIndex();

                if (this.IsTrackChangesEnabled)
                {
                    fragment = fragment.CreateFragmentForInsert(this.Document.CreateRevisionInfo());
                }

                if (!fragment.IsEmpty)
                {
                    this.InsertFragment(fragment);
                }

                beginPosition.RestorePositionFromBoxIndex();
                this.Document.Selection.AddSelectionStart(beginPosition);
                this.Document.Selection.AddSelectionEnd(this.Document.CaretPosition);

                // The caller's position is moved to the end of the inserted content.
                movePosition.MoveToPosition(this.Document.CaretPosition);
                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
            }
        }

        /// <summary>
        /// Replaces the header of a section with a new object.
        /// </summary>
        /// <param name="section">The section where the header command inserts the header.</param>
        /// <param name="headerType">Indicates when the header will take effect: first page or odd pages only, or even  pages only, or all pages.</param>
        /// <param name="header">The new header to insert.</param>
        public void ChangeSectionHeader(Section section, HeaderFooterType headerType, Header header)
        {
            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeHeaderCommand_Name")))
            {
                Commands.HeadersFooters.ChangeSectionHeaderFooterCommandContext<Header> context = new Commands.HeadersFooters.ChangeSectionHeaderFooterCommandContext<Header>(this.Document, section, headerType, header);
                DocumentCommands.ChangeSectionHeader.Execute(context);
            }
        }

        /// <summary>
        /// Replaces the footer of a section with a new object.
        /// </summary>
        /// <param name="section">The section where the footer will be inserted and applied.</param>
        /// <param name="footerType">Indicates when the footer will take effect: first page or odd pages only, or even  pages only, or all pages.</param>
        /// <param name="footer">The new footer to insert.</param>
        public void ChangeSectionFooter(Section section, HeaderFooterType footerType, Footer footer)
        {
            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ChangeFooterCommand_Name")))
            {
                Commands.HeadersFooters.ChangeSectionHeaderFooterCommandContext<Footer> context = new Commands.HeadersFooters.ChangeSectionHeaderFooterCommandContext<Footer>(this.Document, section, footerType, footer);
                DocumentCommands.ChangeSectionFooter.Execute(context);
            }
        }

        /// <summary>
        /// Sets a value indicating whether the header of the current section should follow the header of the previous section.
        /// </summary>
        public void ChangeSectionHeaderLinkToPrevious(Section section, HeaderFooterType headerType, bool value)
        {
            // The first section has no section before it to link to. Setting a link to the value
            // it already has returns early, so no empty undo step is recorded.
            if (section.PreviousSibling == null)
            {
                return;
            }

            if (section.IsHeaderLinkedToPrevious(headerType) == value)
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_LinkHeaderCommand_Name")))
            {
                Commands.HeadersFooters.ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header> context = new Commands.HeadersFooters.ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header>(this.Document, section, headerType, value);
                DocumentCommands.ChangeSectionHeaderLinkToPrevious.Execute(context);
            }
        }

        /// <summary>
        /// Sets a value indicating whether the footer of the current section should follow the footer of the previous section.
        /// </summary>
        public void ChangeSectionFooterLinkToPrevious(Section section, HeaderFooterType footerType, bool value)
        {
            if (section.PreviousSibling == null)
            {
                return;
            }

            if (section.IsFooterLinkedToPrevious(footerType) == value)
            {
                return;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_LinkFooterCommand_Name")))
            {
                Commands.HeadersFooters.ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer> context = new Commands.HeadersFooters.ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer>(this.Document, section, footerType, value);
                DocumentCommands.ChangeSectionFooterLinkToPrevious.Execute(context);
            }
        }

        /// <summary>
        /// Changes the starting index for the specified list level.
        /// </summary>
        internal bool ChangeListStyleStartingIndexes(int[] indexesOnAllLevels)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return false;
            }

            // The undo group has no display name, unlike the other list commands.
            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, string.Empty))
            {
                Commands.Lists.ChangeListStyleStartingIndexesCommandContext context = new Commands.Lists.ChangeListStyleStartingIndexesCommandContext(this.Document, indexesOnAllLevels);

                return DocumentCommands.ChangeListStyleStartingIndexes.Execute(context);
            }
        }

        /// <summary>
        /// Sets the start value of the underlying <see cref="NumberedListStyle"/> at the selection start position to the first number in the list instance.
        /// </summary>
        public bool RestartListNumbering()
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return false;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_RestartNumberingCommand_Name")))
            {
                Commands.Lists.ListNumberingCommandContext context = new Commands.Lists.ListNumberingCommandContext(this.Document);

                return DocumentCommands.RestartListNumbering.Execute(context);
            }
        }

        /// <summary>
        /// Restarts the numbering with the next number in the <see cref="NumberedListStyle"/> definition.
        /// </summary>
        public bool ContinueListNumbering()
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return false;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_ContinueNumberingCommand_Name")))
            {
                Commands.Lists.ListNumberingCommandContext context = new Commands.Lists.ListNumberingCommandContext(this.Document);

                return DocumentCommands.ContinueListNumbering.Execute(context);
            }
        }

        /// <summary>
        /// Restarts the numbering with the next number in the <see cref="NumberedListStyle"/> definition which comes after the <paramref name="numbersToSkip"/>.
        /// </summary>
        /// <param name="numbersToSkip">The numbers to skip.</param>
        public bool SetListNumbering(int numbersToSkip)
        {
            if (!this.permissionChecker.HasEditingPermissions(false, null, null))
            {
                return false;
            }

            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SetNumberingValueCommand_Name")))
            {
                Commands.Lists.SetListNumberingCommandContext context = new Commands.Lists.SetListNumberingCommandContext(this.Document, numbersToSkip);

                return DocumentCommands.SetListNumbering.Execute(context);
            }
        }

        /// <summary>
        /// Inserts a field instance at the current document position and deletes the current selection if any.
        /// </summary>
        /// <param name="field">The field: <see cref="Field"/> member indicates which type of field to insert.</param>
        /// <returns>Returns true if the field was successfully inserted; otherwise returns false.</returns>
        public bool InsertField(Field field)
        {
            return this.InsertField(field, this.FieldsDisplayMode);
        }

        /// <summary>
        /// Inserts a field instance at the current document position and deletes the current selection if any.
        /// </summary>
        /// <param name="field">The field: <see cref="Field"/> member indicates which type of field to insert.</param>
        /// <param name="displayMode">Specifies which content of the field should be shown in the document - its name, formatting options or its resulting value.</param>
        /// <returns>Returns true if the field was successfully inserted; otherwise returns false.</returns>
        public bool InsertField(Field field, FieldDisplayMode displayMode)
        {
            Guard.ThrowExceptionIfNull(field, "field");

            field.DisplayMode = displayMode;

            Span span = this.document.GetCurrentSpanStyle();
            return this.InsertFieldInternal(field, span);
        }

        /// <summary>
        /// If the field whose start is passed as a parameter has property <see cref="Field.DisplayMode"/> set to <see cref="FieldDisplayMode.Code"/>, the method 
        /// changes this property to <see cref="RadDocument.FieldsDisplayMode"/>, or to <see cref="FieldDisplayMode.DisplayName"/> when the document
        /// shows field codes as well. Otherwise the method changes the display mode of the field to show its code.
        /// </summary>
        /// <param name="fieldStart">Specifies the start range of the field which is a part of the field.</param>
        public void ToggleFieldCodes(FieldRangeStart fieldStart)
        {
            FieldDisplayMode displayMode;
            // When a field already shows its code, toggling goes to the document's display mode.
            // If that mode is Code as well, DisplayName is used instead, so the toggle always
            // changes what is shown.
            if (fieldStart.Field.DisplayMode == FieldDisplayMode.Code)
            {
                displayMode = fieldStart.Field.Document.FieldsDisplayMode;
                if (displayMode == FieldDisplayMode.Code)
                {
                    displayMode = FieldDisplayMode.DisplayName;
                }
            }
            else
            {
                displayMode = FieldDisplayMode.Code;
            }

            this.ChangeFieldDisplayMode(fieldStart, displayMode);
        }

        /// <summary>
        /// Sets the field display mode of the specified field to the new display mode.
        /// </summary>
        /// <param name="fieldRangeStart">The field start which is part of the field and specifies
        /// the field to be updated.</param>
        /// <param name="displayMode">The new display mode of the field.</param>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Single entry point for executing the command. Most of the logic is separated to other methods.")]
        public void ChangeFieldDisplayMode(FieldRangeStart fieldRangeStart, FieldDisplayMode displayMode)
        {
            Guard.ThrowExceptionIfNull(fieldRangeStart, "fieldRangeStart");

            this.ChangeFieldDisplayModeInternal(fieldRangeStart, displayMode);
        }

        /// <summary>
        /// Evalates or formats the field's code in the parameter of the method according to the
        /// field display mode of the field.
        /// </summary>
        /// <param name="fieldStart">The field start that is part of the field.</param>
        public void UpdateField(FieldRangeStart fieldStart)
        {
            Guard.ThrowExceptionIfNull(fieldStart, "fieldStart");

            FieldDisplayMode displayMode = fieldStart.Field.DisplayMode;
            // A field in Code mode is updated using a mode that is not Code, picked the same way
            // as in ToggleFieldCodes.
            if (displayMode == FieldDisplayMode.Code)
            {
                if (this.FieldsDisplayMode != FieldDisplayMode.Code)
                {
                    displayMode = this.FieldsDisplayMode;
                }
                else
                {
                    displayMode = FieldDisplayMode.DisplayName;
                }
            }
            this.UpdateFieldInternal(fieldStart, displayMode);
        }

        /// <summary>
        /// Evaluates the result of all fields in the document based on their code.
        /// </summary>
        public void UpdateAllFields()
        {
            this.UpdateAllFields(true);
        }

        /// <summary>
        /// Evaluates the formatted text of all fields in the document based on their code. and sets the field display mode to the parameter of the method.
        /// </summary>
        public void UpdateAllFields(FieldDisplayMode displayMode)
        {
            // The document's display mode is changed only when it differs. Both steps go into one
            // undo group, and the fields then take the new mode.
            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_UpdateAllFieldsCommand_Name")))
            {
                if (this.FieldsDisplayMode != displayMode)
                {
                    Commands.Styles.ChangeDocumentPropertyCommandContext<FieldDisplayMode> context = new Commands.Styles.ChangeDocumentPropertyCommandContext<FieldDisplayMode>(this.Document, displayMode);
                    DocumentCommands.ChangeDocumentFieldsDisplayMode.Execute(context);
                }

                this.UpdateAllFields(false);
            }
        }

        internal void UpdateAllFieldsOnHeaderFooterShowing()
        {
            // Only fields that show a result or a display name are refreshed, and each keeps its
            // own display mode.
            List<FieldRangeStart> fieldsToUpdate = this.document.EnumerateChildrenOfType<FieldRangeStart>().Where((f) => f.Field.DisplayMode == FieldDisplayMode.Result || f.Field.DisplayMode == FieldDisplayMode.DisplayName).ToList();
            this.UpdateAllFieldsInternal(fieldsToUpdate, preserveFieldsDispalyMode: true);
        }

        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Single entry point for executing the command. Most of the logic is separated to other methods.")]
        private void UpdateAllFields(bool preserveFieldsDispalyMode)
        {
            List<FieldRangeStart> fieldsToUpdate = this.document.EnumerateChildrenOfType<FieldRangeStart>().ToList();
            this.UpdateAllFieldsInternal(fieldsToUpdate, preserveFieldsDispalyMode);
        }
        #endregion
    }
}
