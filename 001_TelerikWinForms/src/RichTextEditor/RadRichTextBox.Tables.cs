using System;
using System.Linq;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using System.Windows.Forms;
using System.Windows;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Code;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents;
using Telerik.WinControls.RichTextEditor;
using Telerik.WinControls.RenderingUI.Shapes;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinControls.Layouts;
using Telerik.WinControls.Data;
using System.Drawing;
using Telerik.WinControls.Styles.VisualStyleBuilders;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.FormatProviders.Pdf;

namespace Telerik.WinForms.RichTextEditor
{
    /// <summary>
    /// Represents the RadRichTextBox element.
    /// </summary>
    public partial class RadRichTextBox : FrameworkElement, IDocumentEditorPresenterContainer, IDocumentEditor, ITextInputCommandsHandler, Telerik.WinControls.UI.IPrintable
    {
        /// <summary>
        /// Replaces an inline such as an image or floating block by selecting the old element and
        /// inserting the new one over the selection. Afterwards the inserted element is selected
        /// again, so the replacement is left selected just as the original was.
        /// </summary>
        internal void ReplaceCurrentImageOrFloatingBlock(Inline oldImage, Inline newImage)
        {
            // The selection is cleared first so that only the old element gets replaced, never any
            // text that happened to be selected beside it.
            this.Document.Selection.Clear();
            this.Document.Selection.AddDocumentElementToSelection(oldImage);
            this.InsertInline(newImage);
            // After the insert the caret sits right after the new inline, so the previous inline
            // is the element that was just inserted.
            this.Document.Selection.AddDocumentElementToSelection(this.Document.CaretPosition.GetPreviousInline());
        }

        /// <summary>
        /// One-time handler for a dialog form's Shown event. It detaches itself first, so the
        /// right-to-left translation runs only on the first showing of that form.
        /// </summary>
        private void form_Shown(object sender, EventArgs e)
        {
            // The handler is only meant to be attached to Form instances. Any other sender gives
            // null here, and the next line throws.
            Form form = sender as Form;
            form.Shown -= form_Shown;
            // HostedTextBoxBase controls are passed as the types to leave out of the right-to-left
            // translation.
            RichTextBoxUI.Dialogs.DialogUtils.RightToLeftTranslateControls(form, true, new Type[] { typeof(HostedTextBoxBase) });
        }

        #region IDocumentEditor Members

        /// <summary>
        /// Inserts new table row at the current position.
        /// When <see cref="IsTrackChangesEnabled"/> is true the new row is shown as row insert revision.
        /// </summary>
        public void InsertTableRow()
        {
            this.documentEditor.InsertTableRow();
        }
        
        /// <summary>
        /// Inserts new table row above the row containing the current position.
        /// When <see cref="IsTrackChangesEnabled"/> is true the new row is shown as row insert revision.
        /// </summary>
        public void InsertTableRowAbove()
        {
            this.documentEditor.InsertTableRowAbove();
        }

        /// <summary>
        /// Inserts new table row below the row containing the current position.
        /// When <see cref="IsTrackChangesEnabled"/> is true the new row is shown as row insert revision.
        /// </summary>
        public void InsertTableRowBelow()
        {
            this.documentEditor.InsertTableRowBelow();
        }

        /// <summary>
        /// Deletes the row containing the current position.
        /// When <see cref="IsTrackChangesEnabled"/> is true a row delete revision is created and the row is not removed.
        /// When <see cref="IsTrackChangesEnabled"/> is false the entire row is deleted.
        /// </summary>
        public void DeleteTableRow()
        {
            this.documentEditor.DeleteTableRow();
        }

        /// <summary>
        /// Deletes the specified table row.
        /// </summary>
        /// <remarks>
        /// When the current position is no longer inside of a table, this method will try to move the current position to the position which follows the passed table.
        /// </remarks>
        /// <param name="row">The table row to be deleted.</param>
        public void DeleteTableRow(TableRow row)
        {
            this.documentEditor.DeleteTableRow(row);
        }

        /// <summary>
        /// Merges the selected cells if possible. When there are multiple selected cells and all found TableCellMergeType types match, merges the selected cells range.
        /// When TableCellMergeType types do not match, layouts the selected cells and merges them as much as possible.
        /// </summary>
        public void MergeTableCells()
        {
            // Merging cells is a command that track changes cannot record. The user is asked
            // first, and a refusal leaves the table untouched.
            if(!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_MergeTableCellsCommand_Name")))
            {
                return;
            }

            this.documentEditor.MergeTableCells();
        }

        /// <summary>
        /// Unmerges the current cell.
        /// </summary>
        public void UnmergeTableCells()
        {
            // Unmerging is likewise not recorded by track changes, so it runs only when
            // ShouldExecuteUntrackableCommand agrees.
            if(!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_UnmergeTableCellsCommand_Name")))
            {
                return;
            }

            this.documentEditor.UnmergeTableCells();
        }

        /// <summary>
        /// Changes preferred width of the current table.
        /// </summary>
        /// <param name="tableWidth">New value of the width property.</param>
        public void ChangeTablePreferredWidth(TableWidthUnit tableWidth)
        {
            this.documentEditor.ChangeTablePreferredWidth(tableWidth);
        }
        
        /// <summary>
        /// Changes the left-to-right direction of the table.
        /// </summary>
        /// <param name="flowDirection">New value of the flow direction property.</param>
        public void ChangeTableFlowDirection(Telerik.WinControls.RichTextEditor.UI.FlowDirection flowDirection)
        {
            this.documentEditor.ChangeTableFlowDirection(flowDirection);
        }

        /// <summary>
        /// Changes the current table indent.
        /// </summary>
        /// <param name="indent">The new table indent.</param>
        public void ChangeTableIndent(double indent)
        {
            this.documentEditor.ChangeTableIndent(indent);
        }

        /// <summary>
        /// Changes the horizontal alignment of the table.
        /// </summary>
        /// <param name="alignment">The new alignment of the table.</param>
        public void ChangeTableHorizontalAlignment(RadHorizontalAlignment alignment)
        {
            this.documentEditor.ChangeTableHorizontalAlignment(alignment);
        }

        /// <summary>
        /// Changes the row height of the row containing the current position.
        /// </summary>
        /// <param name="tableRow">The table row which height to be changed.</param>
        /// <param name="height">New value of the height property.</param>
        public void ChangeTableRowHeight(TableRow tableRow, double height)
        {
            this.documentEditor.ChangeTableRowHeight(tableRow, height);
        }

        /// <summary>
        /// Changes the table layout mode of the table containing the current position.
        /// </summary>
        /// <param name="table">The table which layout mode should be changed.</param>
        /// <param name="tableLayoutMode">The new layout mode: <see cref="TableLayoutMode.AutoFitToContents"/> or <see cref="TableLayoutMode.Fixed"/>.</param>
        public void ChangeTableLayoutMode(Table table, TableLayoutMode tableLayoutMode)
        {
            this.documentEditor.ChangeTableLayoutMode(table, tableLayoutMode);
        }

        /// <summary>
        /// Resizes table column by left border index to the specified value.
        /// </summary>
        /// <param name="table">The table to resize.</param>
        /// <param name="columnIndex">Index of the column to resize.</param>
        /// <param name="columnWidth">The new column width.</param>
        public void ResizeTableColumn(Table table, int columnIndex, double columnWidth)
        {
            // Column width changes are untrackable and go through the same check and the same
            // command name as ChangeTableGridColumnWidth.
            if(!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_ChangeTableGridColumnWidthCommand_Name")))
            {
                return;
            }
            // The raw double is wrapped in a TableWidthUnit built with the single-value
            // constructor. Callers that need another unit type should use
            // ChangeTableGridColumnWidth.
            TableWidthUnit widthUnit = new TableWidthUnit(columnWidth);
            this.documentEditor.ChangeTableGridColumnWidth(table, columnIndex, widthUnit);
        }

        /// <summary>
        /// Resizes table column by left border index to the specified value.
        /// </summary>
        /// <param name="table">The table to resize.</param>
        /// <param name="gridColumnIndex">Index of the column to resize.</param>
        /// <param name="width">The new column width.</param>
        public void ChangeTableGridColumnWidth(Table table, int gridColumnIndex, TableWidthUnit width)
        {
            // Untrackable command. If confirmation is refused, the grid column keeps its width.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_ChangeTableGridColumnWidthCommand_Name")))
            {
                return;
            }
            this.documentEditor.ChangeTableGridColumnWidth(table, gridColumnIndex, width);
        }

        /// <summary>
        /// Changes the background color of the cell(s).
        /// </summary>
        /// <param name="color">New color in which to paint the cell background.</param>
        public void ChangeTableCellBackground(Telerik.WinControls.RichTextEditor.UI.Color color)
        {
            this.documentEditor.ChangeTableCellBackground(color);
        }

        /// <summary>
        /// Changes the border of the cell(s).
        /// </summary>
        /// <param name="border">New border style of the cell(s).</param>
        public void ChangeTableCellBorders(Border border)
        {
            this.documentEditor.ChangeTableCellBorders(border);
        }

        /// <summary>
        /// Changes the current cell padding.
        /// </summary>
        /// <param name="padding">New padding of the current cell.</param>
        public void ChangeTableCellPadding(Telerik.WinForms.Documents.Layout.Padding padding)
        {
            this.documentEditor.ChangeTableCellPadding(padding);
        }

        /// <summary>
        /// Changes the border of the cell(s).
        /// </summary>
        /// <param name="tableCellBorders">New border style of the cell(s).</param>
        public void ChangeTableCellBorders(TableCellBorders tableCellBorders)
        {
            this.documentEditor.ChangeTableCellBorders(tableCellBorders);
        }

        /// <summary>
        /// Changes the borders of the table.
        /// </summary>
        /// <param name="borders">The new borders of the table.</param>
        public void ChangeTableBorders(TableBorders borders)
        {
            this.documentEditor.ChangeTableBorders(borders);
        }

        /// <summary>
        /// Changes the default padding of the current table.
        /// </summary>
        /// <param name="padding">New default padding of the current table.</param>
        public void ChangeTableDefaultCellPadding(Telerik.WinForms.Documents.Layout.Padding padding)
        {
            this.documentEditor.ChangeTableDefaultCellPadding(padding);
        }

        /// <summary>
        /// Changes the default spacing between two cells of the current table.
        /// </summary>
        /// <param name="cellSpacing">The new spacing between two cells.</param>
        public void ChangeTableCellSpacing(double cellSpacing)
        {
            this.documentEditor.ChangeTableCellSpacing(cellSpacing);
        }

        /// <summary>
        /// Changes the contents' horizontal and vertical alignment. This may be used for multiple cells.
        /// </summary>
        /// <param name="textAlignment">New horizontal alignment value of the cell(s).</param>
        /// <param name="verticalAlignment">New vertical alignment value of the cell(s).</param>
        public void ChangeTableCellContentAlignment(RadTextAlignment textAlignment, RadVerticalAlignment verticalAlignment)
        {
            this.documentEditor.ChangeTableCellContentAlignment(textAlignment, verticalAlignment);
        }

        /// <summary>
        /// Changes the contents' horizontal alignment. This may be used for multiple cells.
        /// </summary>
        /// <param name="textAlignment">New horizontal alignment value of the cell(s).</param>
        public void ChangeTableCellHorizontalContentAlignment(RadTextAlignment textAlignment)
        {
            this.documentEditor.ChangeTableCellHorizontalContentAlignment(textAlignment);
        }

        /// <summary>
        /// Changes the contents' vertical alignment. This may be used for multiple cells.
        /// </summary>
        /// <param name="verticalAlignment">New vertical alignment value of the cell(s).</param>
        public void ChangeTableCellVerticalContentAlignment(RadVerticalAlignment verticalAlignment)
        {
            this.documentEditor.ChangeTableCellVerticalContentAlignment(verticalAlignment);
        }

        /// <summary>
        /// Changes the table look of the current table.
        /// </summary>
        /// <param name="tableLook">New table look of the current table.</param>
        public void ChangeTableLook(TableLook tableLook)
        {
            this.documentEditor.ChangeTableLook(tableLook);
        }

        /// <summary>
        /// Inserts new table column and resizes all others accordingly.
        /// </summary>
        public void InsertTableColumn()
        {
            // Column inserts cannot be shown as revisions, unlike row inserts. That is why they
            // need the untrackable check and row inserts do not.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_InsertTableColumnCommand_Name")))
            {
                return;
            }
            this.documentEditor.InsertTableColumn();
        }

        /// <summary>
        /// Inserts new table column to the left of the column which cell contains the cell with current position.
        /// </summary>
        public void InsertTableColumnToTheLeft()
        {
            // Same untrackable check as InsertTableColumn, under the command name for inserting to
            // the left.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_InsertTableColumnToTheLeftCommand_Name")))
            {
                return;
            }
            this.documentEditor.InsertTableColumnToTheLeft();
        }

        /// <summary>
        /// Inserts new table column to the right of the column which cell contains the cell with current position.
        /// </summary>
        public void InsertTableColumnToTheRight()
        {
            // Same untrackable check as InsertTableColumn, under the command name for inserting to
            // the right.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_InsertTableColumnToTheRightCommand_Name")))
            {
                return;
            }
            this.documentEditor.InsertTableColumnToTheRight();
        }
        
        /// <summary>
        /// Deletes the current table column and resizes all others accordingly.
        /// </summary>
        public void DeleteTableColumn()
        {
            // Column deletes cannot be tracked the way row and table deletes are, so they must be
            // confirmed first.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_DeleteTableColumnCommand_Name")))
            {
                return;
            }
            this.documentEditor.DeleteTableColumn();
        }

        /// <summary>
        /// Inserts table at the current position.
        /// </summary>
        /// <param name="rows">Count of the rows of the table to be inserted.</param>
        /// <param name="columns">Count of the columns of the table to be inserted.</param>
        public void InsertTable(int rows, int columns)
        {
            // By default a paragraph is inserted before the table.
            this.InsertTable(rows, columns, true);
        }

        /// <summary>
        /// Inserts table at the current position.
        /// </summary>
        /// <param name="rows">Count of the rows of the table to be inserted.</param>
        /// <param name="columns">Count of the columns of the table to be inserted.</param>
        /// <param name="shouldInsertParagraphBeforeTable">When true a paragraph is inserted before the table before the table is inserted.</param>
        public void InsertTable(int rows, int columns, bool shouldInsertParagraphBeforeTable)
        {
            this.documentEditor.InsertTable(rows, columns, shouldInsertParagraphBeforeTable);
        }

        /// <summary>
        /// Inserts specified table at the current position.
        /// </summary>
        /// <param name="table">The table to be inserted.</param>
        /// <remarks>
        /// When the table is contained in another document element (e.g. Document, Header, Footer), the table is cloned and then inserted.
        /// When the table is not contained in any document element, the exact specified table is inserted.
        /// </remarks>
        public void InsertTable(Table table)
        {
            // By default a paragraph is inserted before the table.
            this.InsertTable(table, true);
        }

        /// <summary>
        /// Inserts specified table at the current position.
        /// </summary>
        /// <param name="table">The table to be inserted.</param>
        /// <param name="shouldInsertParagraphBeforeTable">When true a paragraph is inserted before the table before the table is inserted.</param>
        /// <remarks>
        /// When the table is contained in another document element (e.g. Document, Header, Footer), the table is cloned and then inserted.
        /// When the table is not contained in any document element, the exact specified table is inserted.
        /// </remarks>
        public void InsertTable(Table table, bool shouldInsertParagraphBeforeTable)
        {
            this.documentEditor.InsertTable(table, shouldInsertParagraphBeforeTable);
        }

        /// <summary>
        /// Deletes the table containing the current position.
        /// When <see cref="IsTrackChangesEnabled"/> is true a table delete revision is created and the table is not removed.
        /// When <see cref="IsTrackChangesEnabled"/> is false the entire table is deleted.
        /// </summary>
        public void DeleteTable()
        {
            this.documentEditor.DeleteTable();
        }

        /// <summary>
        /// Deletes the specified table.
        /// When the current position was inside of the table, this method will try to move that position to the position which follows the passed table.
        /// </summary>
        public void DeleteTable(Table table)
        {
            this.documentEditor.DeleteTable(table);
        }

        /// <summary>
        /// Resizes two grid columns in one step, for example the two columns on either side of a
        /// dragged border. Both width changes sit in one undo group, so a single undo restores both
        /// columns together.
        /// </summary>
        internal void ResizeTableColumns(Table table, int firstColumnIndex, double firstColumnWidth, int secondColumnIndex, double secondColumnWidth)
        {
            // The check runs once for the pair of changes. A refusal leaves both columns
            // unchanged.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_ChangeTableGridColumnWidthCommand_Name")))
            {
                return;
            }

            // Disposing the scope closes the undo group, also when the second change throws.
            using (UndoGroupScope undoGroup = new UndoGroupScope(this.Document, LocalizationManager.GetString("Documents_Commands_ChangeTableGridColumnWidthCommand_Name")))
            {
                this.documentEditor.ChangeTableGridColumnWidth(table, firstColumnIndex, new TableWidthUnit(firstColumnWidth));
                this.documentEditor.ChangeTableGridColumnWidth(table, secondColumnIndex, new TableWidthUnit(secondColumnWidth));
            }
        }

        #region SetWatermark Text/Image/Predefined

        /// <summary>
        /// Sets a watermark with text.
        /// </summary>
        public void SetWatermarkText(WatermarkTextSettings settings)
        {
            // Text watermark: Type is set to TextWatermark and only TextSettings is filled in.
            DocumentWatermarkSettings watermarkSettings = new DocumentWatermarkSettings();
            watermarkSettings.Type = WatermarkType.TextWatermark;
            watermarkSettings.TextSettings = settings;

            this.SetWatermark(watermarkSettings);
        }

        /// <summary>
        /// Sets a watermark with image.
        /// </summary>
        public void SetWatermarkImage(WatermarkImageSettings settings)
        {
            // Image watermark: Type is set to ImageWatermark and only ImageSettings is filled in.
            DocumentWatermarkSettings watermarkSettings = new DocumentWatermarkSettings();
            watermarkSettings.Type = WatermarkType.ImageWatermark;
            watermarkSettings.ImageSettings = settings;

            this.SetWatermark(watermarkSettings);
        }

        /// <summary>
        /// Disables watermark on a document level.
        /// </summary>
        public void DisableWatermark()
        {
            // Freshly built settings with no type or payload set are passed on as the way to
            // remove the watermark.
            this.SetWatermark(new DocumentWatermarkSettings());
        }

        #region Predefined water mark

        /// <summary>
        /// Builds the watermark settings from one of the predefined watermark types and applies
        /// them through the common SetWatermark path.
        /// </summary>
        public void SetWatermark(PredefinedWatermarkType predefinedType)
        {
            var settings = new DocumentWatermarkSettings();
            settings.SetPredefinedWatermark(predefinedType);

            this.SetWatermark(settings);
        }
        #endregion

        /// <summary>
        /// Sets a watermark with specified settings.
        /// </summary>
        public void SetWatermark(DocumentWatermarkSettings watermarkSettings)
        {
            // Every watermark overload ends up here, so setting or disabling a watermark is always
            // confirmed as an untrackable command.
            if (!this.ShouldExecuteUntrackableCommand(LocalizationManager.GetString("Documents_Commands_ChangeWatermarkCommand_Name")))
            {
                return;
            }

            this.documentEditor.SetWatermark(watermarkSettings);
        }
        #endregion

        #region CodeBlocks

        /// <summary>
        /// Inserts <see cref="CodeAnnotationBlock"/> between the current and the following paragraph.
        /// </summary>
        /// <param name="code">The raw text in the inserted <see cref="CodeAnnotationBlock"/>.</param>
        /// <param name="settings">The <see cref="CodeFormattingSettings"/> of the <see cref="CodeAnnotationBlock"/>.</param>
        /// <remarks>
        /// When the current paragraph has list, the <see cref="CodeAnnotationBlock"/> does not inherit the list and a new paragraph with the list and the formatting of the current paragraph is inserted after the <see cref="CodeAnnotationBlock"/>.
        /// </remarks>
        public void InsertCodeBlock(string code, CodeFormattingSettings settings)
        {
            // The two respect flags are saved so they can be restored exactly, whatever values
            // they had before.
            bool old = this.documentEditor.RespectNonDeletableRanges;
            bool old2 = this.documentEditor.RespectReadOnlyRanges;

            try
            {
                // Both checks are switched off so the code block can be inserted even when the
                // position touches non-deletable or read-only ranges.
                this.documentEditor.RespectNonDeletableRanges = false;
                this.documentEditor.RespectReadOnlyRanges = false;

                this.documentEditor.InsertCodeBlock(code, settings);
            }
            finally
            {
                // The flags are restored in finally, so an exception inside InsertCodeBlock cannot
                // leave the editor ignoring protected ranges.
                this.documentEditor.RespectNonDeletableRanges = old;
                this.documentEditor.RespectReadOnlyRanges = old2;
            }
        }

        /// <summary>
        /// Removes an entire <see cref="CodeAnnotationBlock"/> from its start to its end. Those are represented by <see cref="CodeAnnotationRangeStart"/> and <see cref="CodeAnnotationRangeEnd"/>.
        /// </summary>
        /// <param name="rangeStart">The range start that represents the beginning of the <see cref="CodeAnnotationBlock"/>.</param>
        public void DeleteCodeBlock(CodeAnnotationRangeStart rangeStart)
        {
            // Only the read-only check is relaxed here. Non-deletable ranges stay respected during
            // the delete.
            bool old2 = this.documentEditor.RespectReadOnlyRanges;

            try
            {
                this.documentEditor.RespectReadOnlyRanges = false;

                this.documentEditor.DeleteCodeBlock(rangeStart);
            }
            finally
            {
                // The finally block restores the saved value even if the delete throws.
                this.documentEditor.RespectReadOnlyRanges = old2;
            }
        }

        #endregion

        /// <summary>
        /// Set the current caret position to the next revision.
        /// If there is no revision after the current position the search continues from document with start.
        /// </summary>
        public void GoToNextRevision()
        {
            // When the document has no revisions at all, the user is told so and no search is
            // made. Without this check, the wrap-around prompt would appear for an empty search.
            if (!this.Document.GetAllRevisions().Any())
            {
                MessageBox.Show(LocalizationManager.GetString("Documents_TrackChanges_NoChanges"), String.Empty, MessageBoxButtons.OK);
                return;
            }

            // A null result means no revision was found between the caret and the end of the
            // document.
            Documents.Model.Revisions.Revision goToResult = this.Document.GoToNextRevision();
            if (goToResult == null)
            {
                // Wrapping to the start only happens after the user confirms with OK. On Cancel
                // the caret stays where it was.
                DialogResult result = MessageBox.Show(LocalizationManager.GetString("Documents_TrackChanges_ContinueSearchingFromBeginning"), String.Empty, MessageBoxButtons.OKCancel);
                if (result == DialogResult.OK)
                {
                    // The caret is moved to the document start so the second search covers the
                    // part that was skipped. The second result is not checked again.
                    this.Document.CaretPosition.MoveToFirstPositionInDocument();
                    goToResult = this.Document.GoToNextRevision();
                }
            }
        }

        /// <summary>
        /// Set the current caret position to the previous revision.
        /// If there is no revision before the current position the search continues from document end.
        /// </summary>
        public void GoToPreviousRevision()
        {
            // Same empty-document check as GoToNextRevision, so the wrap-around prompt only
            // appears when revisions exist.
            if (!this.Document.GetAllRevisions().Any())
            {
                MessageBox.Show(LocalizationManager.GetString("Documents_TrackChanges_NoChanges"), String.Empty, MessageBoxButtons.OK);
                return;
            }

            // A null result means no revision was found between the caret and the start of the
            // document.
            Documents.Model.Revisions.Revision goToResult = this.Document.GoToPreviousRevision();

            if (goToResult == null)
            {
                // The search only wraps to the end after the user confirms with OK.
                DialogResult result = MessageBox.Show(LocalizationManager.GetString("Documents_TrackChanges_ContinueSearchingFromEnd"), String.Empty, MessageBoxButtons.OKCancel);
                if(result == DialogResult.OK)
                {
                    // The caret is moved to the end so that searching backward covers the rest of
                    // the document.
                    this.Document.CaretPosition.MoveToLastPositionInDocument();
                    goToResult = this.Document.GoToPreviousRevision();
                }
            }
        }

        /// <summary>
        /// Accepts the specified revision.
        /// </summary>
        /// <param name="revision">The revision to accept.</param>
        public void AcceptRevision(Documents.Model.Revisions.Revision revision)
        {
            // With no revisions in the document the user sees a message, and the passed revision
            // is never handed to the editor.
            if (!this.Document.GetAllRevisions().Any())
            {
                MessageBox.Show(LocalizationManager.GetString("Documents_TrackChanges_NoChanges"), String.Empty, MessageBoxButtons.OK);
                return;
            }

            this.documentEditor.AcceptRevision(revision);
        }

        /// <summary>
        /// Rejects the specified revision.
        /// </summary>
        /// <param name="revision">The revision to reject.</param>
        public void RejectRevision(Documents.Model.Revisions.Revision revision)
        {
            // With no revisions in the document the user sees a message and nothing is rejected.
            if (!this.Document.GetAllRevisions().Any())
            {
                MessageBox.Show(LocalizationManager.GetString("Documents_TrackChanges_NoChanges"), String.Empty, MessageBoxButtons.OK);
                return;
            }

            this.documentEditor.RejectRevision(revision);
        }

        /// <summary>
        /// Accepts all the revisions in the document.
        /// </summary>
        public void AcceptAllRevisions()
        {
            // With no revisions the user gets a message instead of a silent no-op.
            if(!this.Document.GetAllRevisions().Any())
            {
                MessageBox.Show(LocalizationManager.GetString("Documents_TrackChanges_NoChanges"), String.Empty, MessageBoxButtons.OK);
                return;
            }

            this.documentEditor.AcceptAllRevisions();
        }

        /// <summary>
        /// Rejects all the revisions in the document.
        /// </summary>
        public void RejectAllRevisions()
        {
            // With no revisions the user gets a message instead of a silent no-op.
            if (!this.Document.GetAllRevisions().Any())
            {
                MessageBox.Show(LocalizationManager.GetString("Documents_TrackChanges_NoChanges"), String.Empty, MessageBoxButtons.OK);
                return;
            }

            this.documentEditor.RejectAllRevisions();
        }
      
        #region Footnotes/Endnotes
        /// <summary>
        /// Inserts footnote with empty text at the current position.
        /// </summary>
        public void InsertFootnote()
        {
            // Selecting the note has to follow the insert, because it finds the new note through
            // the inline just before the caret.
            this.documentEditor.InsertFootnote();
            SelectInsertedNote();
        }

        /// <summary>
        /// Inserts footnote with the specified text at the current position.
        /// </summary>
        public void InsertFootnote(Note footnote)
        {
            this.documentEditor.InsertFootnote(footnote);
            SelectInsertedNote();
        }

        /// <summary>
        /// Inserts endnote with empty text at the current position.
        /// </summary>
        public void InsertEndnote()
        {
            this.documentEditor.InsertEndnote();
            SelectInsertedNote();
        }

        /// <summary>
        /// Inserts endnote with the specified text at the current position.
        /// </summary>
        public void InsertEndnote(Note endnote)
        {
            this.documentEditor.InsertEndnote(endnote);
            SelectInsertedNote();
        }

        /// <summary>
        /// Makes the given note the selected note and refreshes the layout so the change shows.
        /// </summary>
        public void SetSelectedNote(Note note)
        {
            this.SelectedNote = note;
            this.UpdateEditorLayout();
        }

        /// <summary>
        /// Go to the next footnote.
        /// If no footnote was found after the caret position, the caret position does not change. 
        /// </summary>
        public void GoToNextFootnote()
        {
            this.Document.GoToNextFootnote();
        }

        /// <summary>
        /// Go to the previous footnote.
        /// If no footnote was found before the caret position, the caret position does not change. 
        /// </summary>
        public void GoToPreviousFootnote()
        {
            this.Document.GoToPreviousFootnote();
        }

        /// <summary>
        /// Go to the next endnote.
        /// If no endnote was found after the caret position, the caret position does not change. 
        /// </summary>
        public void GoToNextEndnote()
        {
            this.Document.GoToNextEndnote();
        }

        /// <summary>
        /// Go to the previous endnote.
        /// If no endnote was found before the caret position, the caret position does not change. 
        /// </summary>
        public void GoToPreviousEndnote()
        {
            this.Document.GoToPreviousEndnote();
        }

        /// <summary>
        /// Change the number list format of the current section footnotes. If you specify a format that is not marked as Footnote format it will be change to such format. 
        /// </summary>
        /// <param name="listNumberingFormat">Specify the desired list numbering format.</param>
        public void ChangeSectionFootnotesNumberingFormat(ListNumberingFormat listNumberingFormat)
        {
            this.documentEditor.ChangeSectionFootnotesNumberingFormat(listNumberingFormat);
        }

        /// <summary>
        /// Changes the numbering of the current section footnotes to the specified. 
        /// </summary>
        /// <param name="firstNumber">The value of the first footnote in the current section.</param>
        public void ChangeSectionFootnotesFirstNumber(int firstNumber)
        {
            this.documentEditor.ChangeSectionFootnotesFirstNumber(firstNumber);
        }

        /// <summary>
        /// Changes the numbering of the current section footnotes to the specified NumberingRestartType. 
        /// </summary>
        /// <param name="numberingRestartType">The value specify how the footnote numbering will restart.</param>
        public void ChangeSectionFootnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            this.documentEditor.ChangeSectionFootnotesNumberingRestartType(numberingRestartType);
        }

        /// <summary>
        /// Change the number list format of the current section endnotes. If you specify a format that is not marked as Endnote format it will be change to such format. 
        /// </summary>
        /// <param name="listNumberingFormat">Specify the desired list numbering format.</param>
        public void ChangeSectionEndnotesNumberingFormat(ListNumberingFormat listNumberingFormat)
        {
            this.documentEditor.ChangeSectionEndnotesNumberingFormat(listNumberingFormat);
        }

        /// <summary>
        /// Changes the numbering of the current section endnotes to the specified. 
        /// </summary>
        /// <param name="firstNumber">The value of the first endnote in the current section.</param>
        public void ChangeSectionEndnotesFirstNumber(int firstNumber)
        {
            this.documentEditor.ChangeSectionEndnotesFirstNumber(firstNumber);
        }

        /// <summary>
        /// Changes the numbering of the current section endnotes to the specified NumberingRestartType. 
        /// </summary>
        /// <param name="numberingRestartType">The value specify how the endnote numbering will restart.</param>
        public void ChangeSectionEndnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            this.documentEditor.ChangeSectionEndnotesNumberingRestartType(numberingRestartType);
        }

        /// <summary>
        /// Change the number list format of all the footnotes in the document. If you specify a format that is not marked as Footnote format it will be change to such format.
        /// </summary>
        /// <param name="listNumberingFormat">Specify the desired list numbering format.</param>
        public void ChangeDocumentFootnotesNumberingFormat(ListNumberingFormat listNumberingFormat)
        {
            this.documentEditor.ChangeDocumentFootnotesNumberingFormat(listNumberingFormat);
        }

        /// <summary>
        /// Changes the first number of all the footnotes in the document to the specified. 
        /// </summary>
        /// <param name="firstNumber">The value of the first footnote in the document.</param>
        public void ChangeDocumentFootnotesFirstNumber(int firstNumber)
        {
            this.documentEditor.ChangeDocumentFootnotesFirstNumber(firstNumber);
        }

        /// <summary>
        /// Changes the numbering of the footnotes in the document to the specified NumberingRestartType. 
        /// </summary>
        /// <param name="numberingRestartType">The value specify how the footnote numbering will restart.</param>
        public void ChangeDocumentFootnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            this.documentEditor.ChangeDocumentFootnotesNumberingRestartType(numberingRestartType);
        }

        /// <summary>
        /// Changes the footnotes position to the specified one. 
        /// </summary>
        /// <param name="footnotesPosition">The value specify the position of the footnotes in the document.</param>
        public void ChangeDocumentFootnotesPosition(FootnotesPosition footnotesPosition)
        {
            this.documentEditor.ChangeDocumentFootnotesPosition(footnotesPosition);
        }

        /// <summary>
        /// Change the number list format of all the endnotes in the document. If you specify a format that is not marked as Endnote format it will be change to such format.
        /// </summary>
        /// <param name="listNumberingFormat">Specify the desired list numbering format.</param>
        public void ChangeDocumentEndnotesNumberingFormat(ListNumberingFormat listNumberingFormat)
        {
            this.documentEditor.ChangeDocumentEndnotesNumberingFormat(listNumberingFormat);
        }

        /// <summary>
        /// Changes the first number of all the endnotes in the document to the specified. 
        /// </summary>
        /// <param name="firstNumber">The value of the first endnote in the document.</param>
        public void ChangeDocumentEndnotesFirstNumber(int firstNumber)
        {
            this.documentEditor.ChangeDocumentEndnotesFirstNumber(firstNumber);
        }

        /// <summary>
        /// Changes the numbering of the endnotes in the document to the specified NumberingRestartType. 
        /// </summary>
        /// <param name="numberingRestartType">The value specify how the endnote numbering will restart.</param>
        public void ChangeDocumentEndnotesNumberingRestartType(NumberingRestartType numberingRestartType)
        {
            this.documentEditor.ChangeDocumentEndnotesNumberingRestartType(numberingRestartType);
        }

        /// <summary>
        /// Changes the endnotes position to the specified one. 
        /// </summary>
        /// <param name="endnotesPosition">The value specify the position of the endnotes in the document.</param>
        public void ChangeDocumentEndnotesPosition(EndnotesPosition endnotesPosition)
        {
            this.documentEditor.ChangeDocumentEndnotesPosition(endnotesPosition);
        }

        /// <summary>
        /// Right after a note is inserted, the caret is expected to sit just after the note's range
        /// end. That inline leads to the new note. The caret inside the note body is moved to the
        /// end of that body, the note is scrolled into view and it becomes the selected note.
        /// </summary>
        internal void SelectInsertedNote()
        {
            // If the previous inline is not a note range end, for example because the insert did
            // not happen, nothing is selected or scrolled.
            NoteRangeEndBase nre = this.Document.CaretPosition.GetPreviousInline() as NoteRangeEndBase;
            if (nre != null)
            {
                Note note = nre.Note;
                // The note body has its own caret. It is placed at the end of the body so that
                // typing continues after any text the note already holds.
                note.Body.CaretPosition.MoveToLastPositionInDocument();

                ScrollToNote(note);
                this.SetSelectedNote(note);
            }
        }

        #endregion

        #endregion

        /// <summary>
        /// Span style updates are suspended around the insert and resumed afterwards. If the insert
        /// throws, they are not resumed.
        /// </summary>
        void ITextInputCommandsHandler.InsertHyperlink(HyperlinkInfo info)
        {
            // Update span style before inserting hyperlink to avoid processing move and style notifications too early.
            // Move notifications might get delayed and this may cause updating span style to an invalid caret position.
            this.Document.SuspendCurrentSpanStyleUpdate();
            this.documentEditor.InsertHyperlink(info);
            this.Document.ResumeCurrentSpanStyleUpdate();
        }

        bool ITextInputCommandsHandler.InsertText(string text)
        {
            // Listeners get the InsertTextCommand with the text before anything changes, and can
            // cancel it. When they cancel, false is returned and the document is left unchanged.
            Documents.RichTextBoxCommands.CommandExecutingEventArgs args = new Documents.RichTextBoxCommands.CommandExecutingEventArgs(this.Commands.InsertTextCommand, text);
            this.OnCommandExecuting(args);
            if (args.Cancel)
            {
                return false;
            }

            // Update span style before inserting text to avoid processing move and style notifications too early.
            // Move notifications might get delayed and this may cause updating span style to an invalid caret position.
            this.Document.SuspendCurrentSpanStyleUpdate();
            // AcceptsReturn is passed on, so whether new lines in the text are accepted follows
            // the control setting.
            bool result = this.documentEditor.InsertFromUI(text, this.CurrentSpanStyle, this.AcceptsReturn);
            this.Document.ResumeCurrentSpanStyleUpdate();

            // CommandExecuted is raised whatever InsertFromUI returned.
            Documents.RichTextBoxCommands.CommandExecutedEventArgs args2 = new Documents.RichTextBoxCommands.CommandExecutedEventArgs(this.Commands.InsertTextCommand, text);
            this.OnCommandExecuted(args2);
            return result;
        }

        bool ITextInputCommandsHandler.InsertIMEText(Documents.Commands.InsertIMETextCommandContext context)
        {
            // IME composition input is reported to listeners as InsertTextCommand, just like typed
            // text, so a single handler can cancel or watch both.
            Documents.RichTextBoxCommands.CommandExecutingEventArgs args = new Documents.RichTextBoxCommands.CommandExecutingEventArgs(this.Commands.InsertTextCommand, context.Text);
            this.OnCommandExecuting(args);
            if (args.Cancel)
            {
                return false;
            }

            // Update span style before inserting text to avoid processing move and style notifications too early.
            // Move notifications might get delayed and this may cause updating span style to an invalid caret position.
            this.Document.SuspendCurrentSpanStyleUpdate();
            // The cast is needed because InsertIMEText is implemented explicitly on the document
            // editor's interface.
            bool result = ((ITextInputCommandsHandler)this.documentEditor).InsertIMEText(context);
            this.Document.ResumeCurrentSpanStyleUpdate();

            Documents.RichTextBoxCommands.CommandExecutedEventArgs args2 = new Documents.RichTextBoxCommands.CommandExecutedEventArgs(this.Commands.InsertTextCommand, context.Text);
            this.OnCommandExecuted(args2);
            return result;
        }

        private void AttachToHeaderFooterUIContextEvents()
        {
            this.headerFooterUIContext.HeaderUpdateNeeded += this.HeaderFooterUIContext_HeaderUpdateNeeded;
            this.headerFooterUIContext.FooterUpdateNeeded += this.HeaderFooterUIContext_FooterUpdateNeeded;
        }

        private void HeaderFooterUIContext_HeaderUpdateNeeded(object sender, HeaderUpdateNeededEventArgs e)
        {
            this.UpdateHeader(e.Section, e.HeaderFooterType, e.HeaderFooter);
        }

        private void HeaderFooterUIContext_FooterUpdateNeeded(object sender, FooterUpdateNeededEventArgs e)
        {
            this.UpdateFooter(e.Section, e.HeaderFooterType, e.HeaderFooter);
        }

        #region Callbacks

        /// <summary>
        /// Changing AcceptsReturn updates the main document editor's properties, and header and
        /// footer editors are then synced so they follow the same rule.
        /// </summary>
        private static void AcceptsReturnPropertyChanged(Telerik.WinControls.RadObject sender, Telerik.WinControls.RadPropertyChangedEventArgs args)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)sender;
            richTextBox.SynchDocumentEditorProperties();
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        /// <summary>
        /// AcceptsTab only needs the header and footer editors synced. Unlike AcceptsReturn, the
        /// main editor's properties are not synced here.
        /// </summary>
        private static void AcceptsTabPropertyChanged(Telerik.WinControls.RadObject sender, Telerik.WinControls.RadPropertyChangedEventArgs args)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)sender;
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        private static void SelectionStrokeChangedCallback(Telerik.WinControls.RadObject sender, Telerik.WinControls.RadPropertyChangedEventArgs e)
        {
            RadRichTextBox rtb = (RadRichTextBox)sender;
            rtb.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        private static void SelectionFillChangedCallback(Telerik.WinControls.RadObject sender, Telerik.WinControls.RadPropertyChangedEventArgs e)
        {
            RadRichTextBox rtb = (RadRichTextBox)sender;
            rtb.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        private static void CaretColorChangedCallback(Telerik.WinControls.RadObject sender, Telerik.WinControls.RadPropertyChangedEventArgs e)
        {
            RadRichTextBox rtb = (RadRichTextBox)sender;
            rtb.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        private void CallOnHeaderFooterEditorsSynchronizationNeeded()
        {
            this.headerFooterUIContext.OnHeaderFooterEditorPropertiesSynchronizationNeeded();
        }

        private static void ScaleFactorPropertyChanged(Telerik.WinControls.RadObject sender, Telerik.WinControls.RadPropertyChangedEventArgs args)
        {
            RadRichTextBox element = (RadRichTextBox)sender;
            element.OnScaleFactorChanged();
        }

        #region ShouldToggle

        private static void OnShowCommentsChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            richTextBox.InvalidateEditorLayout();
        }

        /// <summary>
        /// The new value is copied into the document before the layout update, so the update
        /// already draws with the new highlight setting.
        /// </summary>
        private static void OnShowMergeFieldsHighlightChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            richTextBox.Document.ShowMergeFieldsHighlight = (bool)e.NewValue;
            richTextBox.UpdateEditorLayoutCommandCallback();
            richTextBox.OnShowMergeFieldsHighlightChanged(EventArgs.Empty);
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        private static void OnShowFormattingSymbolsChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            // The document flag is set first, so both the header and footer sync and the layout
            // update see the new value.
            richTextBox.Document.ShowFormattingSymbols = (bool)e.NewValue;

            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
            richTextBox.UpdateEditorLayoutCommandCallback();
        }
        /// <summary>
        /// Calls UpdateEditorLayout with false.
        /// </summary>
        internal void UpdateEditorLayoutCommandCallback()
        {
            this.UpdateEditorLayout(false);
        }

        private static void OnIsReadOnlyChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;

            // If no editor presenter is active yet, there is no caret to show or hide. Only the
            // sync, the event and the layout update run.
            if (richTextBox.activeEditorPresenter != null)
            {
                // A read-only editor hides the caret, and an editable one shows it again.
                if ((bool)e.NewValue)
                {
                    richTextBox.ActiveEditorPresenter.HideCaret();
                }
                else
                {
                    richTextBox.ActiveEditorPresenter.ShowCaret();
                }
            }
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
            richTextBox.OnIsReadOnlyChanged(EventArgs.Empty);
            richTextBox.UpdateEditorLayout(false);
        }

        private static void OnCommentTemplateContentMarginPropertyChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            richTextBox.InvalidateEditorLayout();
        }

        private static void OnEnforcedPermissionRangeBrushChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
            richTextBox.UpdateEditorLayoutCommandCallback();
        }

        private static void OnScrollBarVisibilityChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            var rtb = (RadRichTextBox)o;
            // Scroll bar visibility changes the space left for content, so measure and editor
            // layout are both invalidated.
            rtb.InvalidateMeasure();
            rtb.InvalidateEditorLayout();
        }

        private static void DocumentInheritsDefaultStyleSettingsProperty_Changed(RadObject sender, RadPropertyChangedEventArgs args)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)sender;
            // The new value is compared through Equals on a boxed true. Any value other than true,
            // including null, counts as false.
            bool inheritTheme = true;
            if (inheritTheme.Equals(args.NewValue))
            {
                richTextBox.InheritDocumentDefaultSettings();
            }
            else
            {
                // When the default style settings are not inherited, the document's own style is
                // cleared. Default values are then restored so the document still has valid base
                // formatting.
                richTextBox.Document.Style.Clear();
                richTextBox.Document.EnsureDocumentDefaultValues();
            }
        }

        private static void OnIsSelectionEnabledChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            // Turning selection off clears the current selection. Only a change to false clears
            // it, and only when a presenter is active and a document exists.
            if (richTextBox.activeEditorPresenter != null && !(bool)e.NewValue && richTextBox.Document != null)
            {
                richTextBox.Document.Selection.Clear();
            }
        }

        private static void CurrentUserChangedCallback(Telerik.WinControls.RadObject sender, Telerik.WinControls.RadPropertyChangedEventArgs e)
        {
            // This uses an as-cast, but the result is used without a null check. The callback
            // therefore expects to be called only for RadRichTextBox.
            RadRichTextBox richTextBox = sender as RadRichTextBox;
            richTextBox.OnUserInfoChanged();
            richTextBox.OnProtectionStateChanged();
            // Track changes options get the new user only when a document exists. The user info
            // and protection state notifications run in any case.
            if (richTextBox.Document != null)
            {
                richTextBox.TrackChangesOptions.OnUserChanged(richTextBox.CurrentUser);
            }
        }

        private static void OnIsTrackChangesEnabledChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            // Track changes is stored on the document as well as on the control, so it is copied
            // across on every change.
            richTextBox.Document.IsTrackChangesEnabled = (bool)e.NewValue;
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        private static void OnLineBreakingRuleLanguageChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            // The new line breaking language is copied into the document before the layout update,
            // so lines are re-broken with the new rules.
            richTextBox.Document.LineBreakingRuleLanguage = (LineBreakingRuleLanguage)e.NewValue;
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
            richTextBox.UpdateEditorLayoutCommandCallback();
        }

        
        private static void OnHyperlinkToolTipFormatStringChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            // Both hyperlink settings are stored as document properties, so a change syncs the
            // document properties first and then the header and footer editors.
            richTextBox.SynchDocumentMiscProperties();
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        private static void HyperlinkNavigationModeChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            RadRichTextBox richTextBox = (RadRichTextBox)o;
            richTextBox.SynchDocumentMiscProperties();
            richTextBox.CallOnHeaderFooterEditorsSynchronizationNeeded();
        }

        #endregion

        #endregion
    }
}
