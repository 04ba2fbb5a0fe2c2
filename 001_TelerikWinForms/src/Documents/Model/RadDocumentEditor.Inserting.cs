/*
 * Inserts typed text and document fragments at the caret and edits table structure: tables, rows,
 * columns and column widths. Each user-level operation runs inside one UndoGroupScope, so it
 * undoes as a single step. Text and fragment insertion follow the same order. First a permission
 * check, then ExecuteCommandsBeforeInsert, then the insert command, then
 * ExecuteCommandsAfterInsert, which under track changes wraps the new content in an insert
 * revision range and merges it with a compatible neighbour. All methods act through the shared
 * Document, its caret and its selection, and delegate the actual edits to DocumentCommands.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Annotations;
using Telerik.WinForms.Documents.Commands.Annotations.Comments;
using Telerik.WinForms.Documents.Commands.Annotations.Revisions;
using Telerik.WinForms.Documents.Commands.Fields;
using Telerik.WinForms.Documents.Commands.Styles;
using Telerik.WinForms.Documents.Commands.Styles.Paragraphs;
using Telerik.WinForms.Documents.Commands.Styles.Tables;
using Telerik.WinForms.Documents.Commands.Tables;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model {
    public partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler {
        #region Insert Content methods
        /// <summary>
        /// Returns false with no change when editing is not permitted; otherwise returns the
        /// InsertFragment command's result. When insertPosition differs from the caret, the caret
        /// is moved there for the insert and put back afterwards. Validation first ensures the
        /// selection is empty in that case.
        /// </summary>
        private bool InsertFragmentInternal(DocumentFragment fragment, DocumentPosition insertPosition) {
            Guard.ThrowExceptionIfNull(insertPosition, "position");
            Guard.ThrowExceptionIfNull(fragment, "fragment");

            ValidateInsertPositionAndSelection(insertPosition);

            if (!this.permissionChecker.HasEditingPermissions(true, this.Selection, insertPosition)) {
                return false;
            }

            // This copy of the caret is taken before any edit. It is where the caret returns when
            // the fragment went elsewhere.
            using (DocumentPosition caretPosition = new DocumentPosition(this.CaretPosition, true)) {
                using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertSubDocumentCommand_Name"))) {
                    // Runs before the caret moves. Any selection it deletes is therefore at the
                    // caret, which only happens when inserting at the caret, since validation
                    // rejects a selection otherwise.
                    this.ExecuteCommandsBeforeInsert();

                    if (insertPosition != this.CaretPosition) {
                        this.Document.CaretPosition.MoveToPosition(insertPosition);
                    }

                    InsertFragmentCommandContext context = new InsertFragmentCommandContext(this.Document, fragment);
                    bool shouldMaintainCasing = DocumentCommands.InsertFragment.Execute(context);

                    // The after-insert step runs only when the command returned true.
                    if (shouldMaintainCasing) {
                        // The fragment's start is re-read from its anchored box index, copied,
                        // then re-anchored. The copy and the caret, which sits after the new
                        // content, bound the range handed to ExecuteCommandsAfterInsert.
                        context.StartPosition.RestorePositionFromBoxIndex();
                        DocumentPosition startPosition = new DocumentPosition(context.StartPosition);
                        context.StartPosition.AnchorToCurrentBoxIndex();
                        DocumentPosition endPosition = new DocumentPosition(this.Document.CaretPosition);

                        this.ExecuteCommandsAfterInsert(startPosition, endPosition);
                    }

                    // The caret returns to its pre-insert copy, and SavePositionAndSelection then
                    // runs for that restored position.
                    if (insertPosition != this.CaretPosition) {
                        this.Document.CaretPosition.MoveToPosition(caretPosition);
                        DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                    }

                    return shouldMaintainCasing;
                }
            }
        }

        /// <summary>
        /// Prepares the caret for new content in a fixed order: save the paragraph style, delete
        /// any selection so the insert replaces it, then split the revision range that encloses the
        /// caret's current inline, if there is one.
        /// </summary>
        private void ExecuteCommandsBeforeInsert() {
            DocumentCommands.SaveParagraphStyle.Execute(new SaveParagraphStyleCommandContext(this.Document, false));
            if (!this.Document.Selection.IsEmpty) {
                this.DeleteSelection(false);
            }

            Inline current = this.Document.CaretPosition.GetCurrentInline();
            RevisionRangeStart currentRevisionRange = this.Document.GetCurrentRevisionRangeInBlockContainer<RevisionRangeStart>(current);
            if (currentRevisionRange != null) {
                DocumentCommands.SplitRevisionRange.Execute(new SplitAnnotationRangeCommandContext<RevisionRangeStart>(this.Document, currentRevisionRange));
            }
        }

        /// <summary>
        /// Does nothing unless track changes is on. It inserts an insert revision range over
        /// startPosition..endPosition. It then merges that range with an InsertRangeEnd just before
        /// the start and with an InsertRangeStart just at the end, but only where
        /// RevisionInfo.ShouldMerge accepts that neighbour's info against a freshly created
        /// RevisionInfo.
        /// </summary>
        private void ExecuteCommandsAfterInsert(DocumentPosition startPosition, DocumentPosition endPosition) {
            RevisionInfo revisionInfo = this.Document.CreateRevisionInfo();
            if (this.IsTrackChangesEnabled) {
                DocumentPosition rightMergeablePosition = null;
                DocumentPosition leftMergeablePosition = null;

                // The preceding inline can only directly border the new content when the start is
                // at offset 0 in its span, so the end-of-range test is made only then.
                if (startPosition.GetCurrentPositionInSpan() == 0) {
                    InsertRangeEnd endRevision = startPosition.GetPreviousInline() as InsertRangeEnd;
                    if (endRevision != null && RevisionInfo.ShouldMerge(endRevision.RevisionInfo, revisionInfo)) {
                        rightMergeablePosition = new DocumentPosition(this.Document);
                        rightMergeablePosition.MoveToInline(endRevision);
                    }
                }

                InsertRangeStart startRevision = endPosition.GetCurrentInline() as InsertRangeStart;
                if (startRevision != null && RevisionInfo.ShouldMerge(startRevision.RevisionInfo, revisionInfo)) {
                    leftMergeablePosition = new DocumentPosition(this.Document);
                    leftMergeablePosition.MoveToInline(startRevision);
                }

                InsertRevisionRangeCommandContext context = new InsertRevisionRangeCommandContext(this.Document, new DocumentPosition(startPosition, true),
                    new DocumentPosition(endPosition, true), this.Document.CreateRevisionInfo());
                DocumentCommands.InsertInsertRevisionRange.Execute(context);

                // The merge with the preceding range is done from the position after its
                // InsertRangeEnd. The caret is copied before the merge, moved back afterwards, and
                // SavePositionAndSelection then records it.
                if (rightMergeablePosition != null) {
                    DocumentPosition tempPosition = new DocumentPosition(this.Document.CaretPosition);

                    rightMergeablePosition.MoveToNext();
                    DocumentCommands.MergeRevisionRanges.Execute(new MergeRevisionRangesCommandContext(this.Document, rightMergeablePosition));
                    this.Document.CaretPosition.MoveToPosition(tempPosition);
                    DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                }

                if (leftMergeablePosition != null) {
                    DocumentCommands.MergeRevisionRanges.Execute(new MergeRevisionRangesCommandContext(this.Document, leftMergeablePosition));
                }
            }
        }

        /// <summary>
        /// Entry point for text typed in the UI. With acceptsReturn, a lone "\r\n" in an empty list
        /// paragraph removes the list style instead of adding a paragraph. A lone "\r\n" at the
        /// first position of a table that has no Paragraph before it adds a paragraph ahead of the
        /// table. Everything else goes to InsertTextInternal.
        /// </summary>
        internal bool InsertFromUI(string text, Span currentSpanStyle, bool acceptsReturn) {
            if (!this.permissionChecker.HasEditingPermissions(true, null, null)) {
                return false;
            }

            // Every later comparison and the final insert use the text as returned by
            // CleanUpNewLines.
            text = TelerikHelper.CleanUpNewLines(text);
            if (acceptsReturn) {
                Paragraph paragraph = this.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
                if (paragraph.IsInList && text == "\r\n" && paragraph.IsEmptyIgnoringAnnnotations) {
                    this.ChangeParagraphListStyle(null);
                    return true;
                }
            }

            // Example: with no selection and the caret in the table's first cell at the table's
            // first position, Enter on a table whose previous sibling is not a Paragraph runs
            // InsertParagraphBeforeTable in its own undo group. It returns true without inserting
            // any text.
            if (text == "\r\n" && acceptsReturn && this.Document.Selection.IsEmpty && DocumentPosition.IsAtCellStart(this.Document.CaretPosition)) {
                DocumentPosition caretPosition = new DocumentPosition(this.Document.CaretPosition, false);
                // The cell box's grandparent is expected to be associated with the Table; the cast
                // throws if it is not.
                Table table = (Table)caretPosition.GetCurrentTableCellBox().Parent.Parent.AssociatedDocumentElement;
                DocumentPosition firstTablePosition = new DocumentPosition(this.Document);
                firstTablePosition.MoveToStartOfDocumentElement(table);
                if (firstTablePosition == caretPosition && !(table.PreviousSibling is Paragraph)) {
                    using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertTextCommand_Name"))) {
                        InsertParagraphBeforeTableCommandContext context = new InsertParagraphBeforeTableCommandContext(this.Document, table);
                        DocumentCommands.InsertParagraphBeforeTable.Execute(context);
                        return true;
                    }
                }
            }

            return this.InsertTextInternal(text, currentSpanStyle, acceptsReturn);
        }

        /// <summary>
        /// Uses the editor's AcceptsReturn setting for whether line breaks are kept.
        /// </summary>
        private bool InsertTextInternal(string text, Span currentSpanStyle) {
            return this.InsertTextInternal(text, currentSpanStyle, this.AcceptsReturn);
        }

        /// <summary>
        /// Null text, or text that is empty after CleanUpNewLines, returns false before any undo
        /// group opens. Otherwise one undo group, named from the text, covers preparation,
        /// insertion and revision marking. The after-insert step runs only when ExecuteInsertText
        /// returns true.
        /// </summary>
        private bool InsertTextInternal(string text, Span currentSpanStyle, bool explicitAcceptsReturn) {
            if (!this.permissionChecker.HasEditingPermissions(true, null, null)) {
                return false;
            }

            text = TelerikHelper.CleanUpNewLines(text);

            if (string.IsNullOrEmpty(text)) {
                return false;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, this.GetInsertTextDisplayText(text))) {
                this.ExecuteCommandsBeforeInsert();

                // The start is anchored to its box index before the insert and restored after it.
                // That restored position is the beginning of the inserted range passed on.
                DocumentPosition startPosition = new DocumentPosition(this.Document.CaretPosition);
                startPosition.AnchorToCurrentBoxIndex();

                bool shouldMaintainCasing = ExecuteInsertText(text, currentSpanStyle, explicitAcceptsReturn);

                startPosition.RestorePositionFromBoxIndex();
                if (shouldMaintainCasing) {
                    DocumentPosition endPosition = new DocumentPosition(this.Document.CaretPosition);

                    ExecuteCommandsAfterInsert(startPosition, endPosition);
                }

                return shouldMaintainCasing;
            }
        }

        /// <summary>
        /// Builds the undo group name as the localized insert-text name plus the text in quotes.
        /// Text longer than InsertTextDisplayStringMaxLength is cut to that many characters plus
        /// "..." before the replacements. Example: "a\tb\r\n" becomes a.b, giving the name followed
        /// by "a.b" in quotes. Text of only "\r\n" empties out, so the name stands alone without
        /// quotes.
        /// </summary>
        private string GetInsertTextDisplayText(string text) {
            StringBuilder builder = new StringBuilder();

            builder.Append(GetDisplayText("Documents_Commands_InsertTextCommand_Name"));
            if (text.Length > InsertTextDisplayStringMaxLength) {
                text = text.Substring(0, InsertTextDisplayStringMaxLength) + "...";
            }

            text = text.Replace("\t", ".");
            text = text.Replace("\r", string.Empty);
            text = text.Replace("\n", string.Empty);

            if (!string.IsNullOrEmpty(text)) {
                builder.Append(" \"");
                builder.Append(text);
                builder.Append("\"");
            }
            return builder.ToString();
        }

        /// <summary>
        /// When returns are not accepted, only the text before the first "\r\n" is kept. For
        /// example, "abc\r\ndef" inserts "abc". "\r\nabc" becomes empty and returns false without
        /// running the command. Only the local properties of currentSpanStyle become the inserted
        /// text's style.
        /// </summary>
        private bool ExecuteInsertText(string text, Span currentSpanStyle, bool acceptsReturn) {
            if (!acceptsReturn) {
                int newLineIndex = text.IndexOf("\r\n");
                if (newLineIndex != -1) {
                    text = text.Substring(0, newLineIndex);
                }
            }

            if (string.IsNullOrEmpty(text)) {
                return false;
            }

            StyleDefinition currentSpanStyleDefinition = currentSpanStyle.ExtractStyleFromLocalProperties();
            InsertTextCommandContext context = new InsertTextCommandContext(this.Document, text, currentSpanStyleDefinition);
            return DocumentCommands.InsertText.Execute(context);
        }

        /// <summary>
        /// Prepares the caret when IME input starts. Unlike ExecuteCommandsBeforeInsert, it does
        /// not save the paragraph style. It deletes any selection. Without track changes it only
        /// splits an enclosing revision range. With track changes it either leaves the caret alone,
        /// or inserts an empty insert revision range or finds a mergeable neighbour, stepping the
        /// caret back one position in those cases.
        /// </summary>
        private void ExecuteCommandsOnIMEInputStart() {
            if (!this.Document.Selection.IsEmpty) {
                this.DeleteSelection(false);
            }

            Inline current = this.Document.CaretPosition.GetCurrentInline();
            RevisionRangeStart currentRevisionRange = this.Document.GetCurrentRevisionRangeInBlockContainer<RevisionRangeStart>(current);

            if (!this.IsTrackChangesEnabled) {
                if (currentRevisionRange != null) {
                    DocumentCommands.SplitRevisionRange.Execute(new SplitAnnotationRangeCommandContext<RevisionRangeStart>(this.Document, currentRevisionRange));
                }
                return;
            }

            RevisionInfo revisionInfo = this.Document.CreateRevisionInfo();
            DocumentPosition startPosition = new DocumentPosition(this.Document.CaretPosition);

            // The caret already sits in an insert revision range whose info ShouldMerge accepts,
            // so nothing more is needed.
            if (currentRevisionRange is InsertRangeStart && RevisionInfo.ShouldMerge(currentRevisionRange.RevisionInfo, revisionInfo)) {
                return;
            }

            // Any other enclosing revision range is split. An empty insert range is then inserted
            // at the caret, and the caret steps back one position.
            if (currentRevisionRange != null) {
                DocumentCommands.SplitRevisionRange.Execute(new SplitAnnotationRangeCommandContext<RevisionRangeStart>(this.Document, currentRevisionRange));
                DocumentCommands.InsertInsertRevisionRange.Execute(new InsertRevisionRangeCommandContext(this.Document, new DocumentPosition(this.Document.CaretPosition, true),
                    new DocumentPosition(this.Document.CaretPosition, true), this.Document.CreateRevisionInfo()));
                this.Document.CaretPosition.MoveToPrevious();
                return;
            }

            // These are the same neighbour tests as in ExecuteCommandsAfterInsert. Here a
            // mergeable neighbour only makes the caret step back; no range is created.
            if (startPosition.GetCurrentPositionInSpan() == 0) {
                InsertRangeEnd endRevision = startPosition.GetPreviousInline() as InsertRangeEnd;
                if (endRevision != null && RevisionInfo.ShouldMerge(endRevision.RevisionInfo, revisionInfo)) {
                    this.Document.CaretPosition.MoveToPrevious();
                    return;
                }
            }

            InsertRangeStart startRevision = startPosition.GetCurrentInline() as InsertRangeStart;
            if (startRevision != null && RevisionInfo.ShouldMerge(startRevision.RevisionInfo, revisionInfo)) {
                this.Document.CaretPosition.MoveToPrevious();
                return;
            }

            // With no mergeable neighbour, an empty insert range is created at the start position
            // before the caret steps back.
            InsertRevisionRangeCommandContext context = new InsertRevisionRangeCommandContext(this.Document, new DocumentPosition(startPosition, true),
                    new DocumentPosition(startPosition, true), this.Document.CreateRevisionInfo());
            DocumentCommands.InsertInsertRevisionRange.Execute(context);
            this.Document.CaretPosition.MoveToPrevious();
        }

        /// <summary>
        /// Throws InvalidOperationException when insertPosition is not the caret while text is
        /// selected. The before-insert step deletes the selection at the caret, not at
        /// insertPosition.
        /// </summary>
        private void ValidateInsertPositionAndSelection(DocumentPosition insertPosition) {
            if (insertPosition != this.CaretPosition && !this.Selection.IsEmpty) {
                throw new InvalidOperationException("Cannot insert at position different from CaretPosition when selection is not empty.");
            }
        }
        #endregion

        #region Table Commands

        /// <summary>
        /// Defaults to inserting a paragraph before the table.
        /// </summary>
        public void InsertTable(int rows, int columns) {
            this.InsertTable(rows, columns, true);
        }

        /// <summary>
        /// Creates a rows by columns table with the default grid style. In paged layout, its
        /// preferred width is the caret section's page width minus the horizontal margins; for
        /// example, an 816-wide page with 96 on each side gives 624. Layout is brought up to date
        /// first because the caret's section box is read.
        /// </summary>
        public void InsertTable(int rows, int columns, bool shouldInsertParagraphBeforeTable) {
            this.Document.EnsureDocumentMeasuredAndArranged();
            Table table = new Table(rows, columns);
            table.StyleName = RadDocumentDefaultStyles.DefaultTableGridStyleName;

            if (this.Document.LayoutMode == DocumentLayoutMode.Paged) {
                Section contentSection = this.Document.CaretPosition.GetCurrentSectionBox().AssociatedSection;

                SizeF pageSize = contentSection.ActualPageSize;
                float pageWidth = pageSize.Width;
                Padding contentMargin = contentSection.ActualPageMargin;

                float tableAvailableWidth = pageWidth - contentMargin.Horizontal;
                table.PreferredWidth = new TableWidthUnit(tableAvailableWidth);
            }

            this.InsertTable(table, shouldInsertParagraphBeforeTable);
        }

        public void InsertTable(Table table) {
            this.InsertTable(table, true);
        }

        /// <summary>
        /// Does nothing when text is selected or editing is not permitted. At a paragraph start, if
        /// the previous paragraph has the same parent, the caret moves to that paragraph's end
        /// after SavePositionAndSelection runs, and no break is typed. Otherwise, unless the table
        /// goes before the current paragraph, a break is inserted and the caret moves to the end of
        /// the paragraph before it.
        /// </summary>
        public void InsertTable(Table table, bool shouldInsertParagraphBeforeTable) {
            if (!this.Document.Selection.IsEmpty) {
                return;
            }

            if (!this.permissionChecker.HasEditingPermissions(false)) {
                return;
            }

            this.Document.EnsureDocumentMeasuredAndArranged();

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertTableCommand_Name"))) {
                InsertTableCommandContext context = new InsertTableCommandContext(this.Document, table);
                // Only when the caret is at the start of its block container and the caller opted
                // out of the leading paragraph is the table placed before the current paragraph.
                // That choice also skips the paragraph break below.
                context.ShouldAddTableBeforeCurrentParagraph = DocumentPosition.IsAtBlockContainerStart(this.CaretPosition) && !shouldInsertParagraphBeforeTable;

                bool shouldPopulateHistory = true;
                if (DocumentPosition.IsAtParagraphStart(this.CaretPosition)) {
                    DocumentPosition prevPosition = new DocumentPosition(this.CaretPosition);
                    prevPosition.MoveToLastPositionInPreviousParagraph();

                    Paragraph prevParagraph = prevPosition.GetCurrentParagraphBox().AssociatedParagraph;
                    Paragraph currParagraph = this.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
                    if (prevParagraph != currParagraph && prevParagraph.Parent == currParagraph.Parent) {
                        DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                        this.CaretPosition.MoveToPosition(prevPosition);
                        shouldPopulateHistory = false;
                    }
                }

                bool isInserted = true;
                if (shouldPopulateHistory && !context.ShouldAddTableBeforeCurrentParagraph) {
                    Span currentSpanStyle = this.document.GetCurrentSpanStyle();
                    // If this break cannot be inserted, for example when permission is refused,
                    // isInserted is false and the table command is skipped.
                    isInserted = this.InsertTextInternal("\r\n", currentSpanStyle, true);
                    this.Document.CaretPosition.MoveToLastPositionInPreviousParagraph();
                }

                if (isInserted) {
                    DocumentCommands.InsertTable.Execute(context);
                }
            }
        }

        /// <summary>
        /// Inserts a column through the InsertTableColumn command after a table permission check.
        /// Nothing happens if permission is refused.
        /// </summary>
        public void InsertTableColumn() {
            if (!this.permissionChecker.HasEditingPermissionsForTable(false)) {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertTableColumnCommand_Name"))) {
                DocumentCommands.InsertTableColumn.Execute(new InsertTableColumnCommandContext(this.Document));
            }
        }

        /// <summary>
        /// Same as InsertTableColumn, but runs the to-the-left command under its own undo name.
        /// </summary>
        public void InsertTableColumnToTheLeft() {
            if (!this.permissionChecker.HasEditingPermissionsForTable(false)) {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertTableColumnToTheLeftCommand_Name"))) {
                DocumentCommands.InsertTableColumnToTheLeft.Execute(new InsertTableColumnCommandContext(this.Document));
            }
        }

        /// <summary>
        /// Same as InsertTableColumn, but runs the to-the-right command under its own undo name.
        /// </summary>
        public void InsertTableColumnToTheRight() {
            if (!this.permissionChecker.HasEditingPermissionsForTable(false)) {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertTableColumnToTheRightCommand_Name"))) {
                DocumentCommands.InsertTableColumnToTheRight.Execute(new InsertTableColumnCommandContext(this.Document));
            }
        }

        /// <summary>
        /// Deletes the caret's grid column and does nothing outside a table. When the table has
        /// exactly one grid column, the whole table is deleted instead.
        /// </summary>
        public void DeleteTableColumn() {
            TableCellLayoutBox cellBox = this.Document.CaretPosition.GetCurrentTableCellBox();
            if (cellBox == null) {
                return;
            }

            TableCell currentCell = cellBox.AssociatedTableCell;
            Table table = currentCell.Row.Table;
            if (table.Grid.Columns.Count == 1) {
                this.DeleteTable(table);
                return;
            }
            this.DeleteTableColumnInternal(currentCell);
        }

        private void DeleteTableColumnInternal(TableCell currentCell) {
            if (!this.permissionChecker.HasEditingPermissionsForTableColumn(currentCell, true)) {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteTableColumnCommand_Name"))) {
                Table table = currentCell.Row.Table;
                List<TableRow> rowsToRemove = new List<TableRow>();
                // A row whose only cell occupies only the deleted grid column (no span) is
                // removed as a whole before the column command runs. Rows with no cells or
                // several cells are skipped here.
                foreach (TableRow tableRow in table.Rows.Where(row => row.Cells.Count == 1)) {
                    // Example: when deleting grid column 2, a row whose only cell is at index 2
                    // with span 1 is removed. A row whose only cell starts at 0 with ColumnSpan 3
                    // is kept.
                    if (tableRow.Cells.First.ColumnSpan <= 1 && tableRow.Cells.First.GridColumnIndex == currentCell.GridColumnIndex) {
                        rowsToRemove.Add(tableRow);
                    }
                }

                // Rows are deleted after the scan has finished, not while table.Rows is being
                // enumerated.
                foreach (TableRow row in rowsToRemove) {
                    this.ExecuteDeleteRowOrTableCommand(row);
                }

                DeleteTableColumnCommandContext context = new DeleteTableColumnCommandContext(this.Document, currentCell);
                DocumentCommands.DeleteTableColumn.Execute(context);

                // After the column command, any row left with zero cells is deleted. ToList
                // snapshots them first because deletion changes table.Rows.
                List<TableRow> rowsWithoutCells = table.Rows.Where(row => row.Cells.Count == 0).ToList();
                foreach (TableRow row in rowsWithoutCells) {
                    this.ExecuteDeleteRowOrTableCommand(row);
                }
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Obsolete("Use ChangeTableGridColumnWidth method instead.")]
        public void ResizeTableColumn(Table table, int columnIndex, double columnNewWidth) {
            TableWidthUnit width = new TableWidthUnit(columnNewWidth);
            this.ChangeTableGridColumnWidth(table, columnIndex, width);
        }

        /// <summary>
        /// Fixed layout is chosen when the new width is below both the column's current width and
        /// its MaxContentWidth. Otherwise newMinWidth is the table minimum plus the change.
        /// Example: minimum 300, column 100, desired table width 400. A new width of 150 gives 350,
        /// which does not exceed 400, so layout is unchanged. A new width of 300 gives 500, so the
        /// table switches to fixed.
        /// </summary>
        public void ChangeTableGridColumnWidth(Table table, int gridColumnIndex, TableWidthUnit width) {
            if (!this.permissionChecker.HasEditingPermissionsForTable(table, false)) {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_ChangeTableGridColumnWidthCommand_Name"))) {

                bool isResizedLessThanCurrent = width.Value < table.Grid.Columns[gridColumnIndex].Width;
                bool isResizedLessThanMaxWidth = width.Value < table.Grid.Columns[gridColumnIndex].MaxContentWidth;
                bool shouldSetFixedWidth = true;
                if (!isResizedLessThanCurrent || !isResizedLessThanMaxWidth) {
                    double newMinWidth = table.Grid.TableMinMaxWidths.MinWidth + (width.Value - table.Grid.Columns[gridColumnIndex].Width);
                    SizeF tableDesiredSize = table.FirstLayoutBox.DesiredSize;

                    shouldSetFixedWidth = newMinWidth > tableDesiredSize.Width;
                }

                if (shouldSetFixedWidth) {
                    // Every column's current width is pinned before the layout mode becomes Fixed,
                    // and only then is the target column changed.
                    this.ExecuteSetFixedWidthToTableColumns(table);
                    if (table.LayoutMode != TableLayoutMode.Fixed) {
                        DocumentCommands.ChangeTableLayoutMode.Execute(new ChangeTableStylePropertyCommandContext<TableLayoutMode>(this.Document, TableLayoutMode.Fixed, Enumerable.Repeat(table, 1)));
                    }
                }

                DocumentCommands.ChangeTableGridColumnWidth.Execute(new ChangeTableGridColumnWidthCommandContext(this.Document, table, gridColumnIndex, width));
            }
        }

        /// <summary>
        /// Gives each column a Fixed preferred width equal to its current computed width. Columns
        /// whose preferred width is already Fixed are left as they are.
        /// </summary>
        private void ExecuteSetFixedWidthToTableColumns(Table table) {
            for (int i = 0; i < table.Grid.Columns.Count; i++) {
                TableGridColumn column = table.Grid.Columns[i];
                TableWidthUnit preferWidthUnit = new TableWidthUnit(TableWidthUnitType.Fixed, column.Width);
                if (column.PreferredWidth == null || column.PreferredWidth.Type != TableWidthUnitType.Fixed) {
                    ChangeTableGridColumnWidthCommandContext contextForFixedWidth = new ChangeTableGridColumnWidthCommandContext(this.Document, table, i, preferWidthUnit);
                    DocumentCommands.ChangeTableGridColumnWidth.Execute(contextForFixedWidth);
                }
            }
        }

        /// <summary>
        /// Inserts a row through InsertTableRow after a table permission check. The row-above and
        /// row-below methods follow the same pattern with their own commands.
        /// </summary>
        public void InsertTableRow() {
            if (!this.permissionChecker.HasEditingPermissionsForTable(false)) {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertTableRowCommand_Name"))) {
                DocumentCommands.InsertTableRow.Execute(new InsertTableRowCommandContext(this.Document));
            }
        }

        public void InsertTableRowAbove() {
            if (!this.permissionChecker.HasEditingPermissionsForTable(false)) {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertTableRowAboveCommand_Name"))) {
                DocumentCommands.InsertTableRowAbove.Execute(new InsertTableRowCommandContext(this.Document));
            }
        }

        public void InsertTableRowBelow() {
            if (!this.permissionChecker.HasEditingPermissionsForTable(false)) {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_InsertTableRowBelowCommand_Name"))) {
                DocumentCommands.InsertTableRowBelow.Execute(new InsertTableRowCommandContext(this.Document));
            }
        }

        /// <summary>
        /// Deletes the row holding the caret's cell through the TableRow overload. Nothing happens
        /// when the caret is not in a table cell.
        /// </summary>
        public void DeleteTableRow() {
            TableCellLayoutBox cellBox = this.Document.CaretPosition.GetCurrentTableCellBox();
            if (cellBox != null) {
                this.DeleteTableRow(cellBox.AssociatedTableCell.Row);
            }
        }
        #endregion
    }
}
