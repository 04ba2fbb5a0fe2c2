/*
 * Holds the editor operations that remove a hyperlink but keep its content, preview mail-merge
 * records, and accept or reject tracked revisions. Each editing operation first asks
 * permissionChecker whether the edit is allowed. It then runs inside an UndoGroupScope, so all of
 * its commands undo as one named step. Hyperlink removal copies the content between the hyperlink
 * markers, strips hyperlink styling from it, and inserts it over the whole annotation range, then
 * puts the caret back. Revision handling dispatches on the revision kind (formatting, text range,
 * table row, paragraph) to paired Accept/Reject helpers. The accept-all and reject-all variants
 * walk those kinds in a fixed order.
 */
namespace Telerik.WinForms.Documents.Model
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using Telerik.WinForms.Documents;
    using Telerik.WinForms.Documents.Commands;
    using Telerik.WinForms.Documents.Commands.Annotations.Revisions;
    using Telerik.WinForms.Documents.History;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Revisions;
    using Telerik.WinForms.Documents.Selection;
    using Telerik.WinForms.Documents.UI;

    public partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler
    {
        /// <summary>
        /// Removes the hyperlink but keeps its content. It first records whether the caret sits
        /// right after the hyperlink's end marker, because in that case DeleteHyperlinkInternal
        /// leaves the caret where the insertion puts it and does not restore its old offset.
        /// </summary>
        public void DeleteHyperlink(HyperlinkRangeStart hyperlinkRangeStart)
        {
            bool isPositionAfterEnd = false;
            // The caret is after the end marker only when the inline just before it is this
            // hyperlink's own end marker. With no previous box, for example at the start of the
            // document, the flag stays false.
            InlineLayoutBox previousInlineBox = this.document.CaretPosition.GetPreviousInlineBox();
            if (previousInlineBox != null && previousInlineBox.AssociatedInline == hyperlinkRangeStart.End)
            {
                isPositionAfterEnd = true;
            }

            this.DeleteHyperlinkInternal(hyperlinkRangeStart, isPositionAfterEnd);
        }

        /// <summary>
        /// Returns false when the permission check fails or the fragment insertion fails, and true
        /// otherwise. An early return inside the using block still disposes the UndoGroupScope, so
        /// whatever was done so far stays in one undo group.
        /// </summary>
        private bool DeleteHyperlinkInternal(HyperlinkRangeStart hyperlinkRangeStart, bool isPositionAfterEnd)
        {
            if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(hyperlinkRangeStart, false))
            {
                return false;
            }

            // Groups the selection changes, the copy and the reinsertion so that one undo restores
            // the hyperlink.
            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_RemoveHyperlinkCommand_Name")))
            {
                // The position and selection are saved here, before the selection is replaced, and
                // saved again at the end once the caret has been restored.
                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                // The anchor is moved one step past the start marker and the focus stops at the
                // start of the end marker. The copied selection therefore holds only the linked
                // content and neither hyperlink marker.
                DocumentPosition selectionAnchor = new DocumentPosition(this.Document);
                selectionAnchor.MoveToStartOfDocumentElement(hyperlinkRangeStart);
                selectionAnchor.MoveToNext();

                DocumentPosition selectionFocus = new DocumentPosition(this.Document);
                selectionFocus.MoveToStartOfDocumentElement(hyperlinkRangeStart.End);

                this.Document.Selection.Clear();
                this.Document.Selection.AddSelectionStart(selectionAnchor);
                this.Document.Selection.AddSelectionEnd(selectionFocus);

                // step ends up one less than the number of MoveToNext calls from the start marker
                // to the caret. The first move only passes the start marker, which no longer
                // exists once the range is replaced. Example: a caret three moves past the marker
                // gives step 2, and after restoring, the caret is moved forward two positions. A
                // caret exactly on the marker leaves step at -1, so the restore loop moves zero
                // times.
                int step = -1;
                // The helper position is disposed at the end of this block, after it has been used
                // to place the caret.
                using (DocumentPosition cursorPosition = new DocumentPosition(this.Document, true))
                {
                    if (!isPositionAfterEnd)
                    {
                        // obtain the distance from the Caret position to the Start position of the HyperlinkRange
                        cursorPosition.MoveToStartOfDocumentElement(hyperlinkRangeStart);
                        // Walks forward one position at a time from the start marker until it
                        // reaches the caret, counting steps.
                        while (cursorPosition != this.Document.CaretPosition)
                        {
                            cursorPosition.MoveToNext();
                            step++;
                        }

                        // later so the cursor is placed on its initial position
                        cursorPosition.MoveToStartOfDocumentElement(hyperlinkRangeStart);
                        cursorPosition.AnchorToCurrentBoxIndex();
                    }

                    // Copies the selected content, which lies strictly between the two markers.
                    DocumentFragment fragment = this.Document.Selection.CopySelectedDocumentElements(false);
                    // The copy still carries the hyperlink style on its spans. Removing it makes
                    // the reinserted text look like plain text.
                    ClearFragmentFromHyperlinkStyles(fragment);
                    // The selection is widened to the whole annotation range, markers included.
                    // Inserting the fragment then replaces the hyperlink as a whole.
                    this.Document.Selection.SelectAnnotationRange(hyperlinkRangeStart);
                    // If the insertion fails, the method returns false before the caret is
                    // restored and before the second SavePositionAndSelection runs.
                    bool insertResult = this.InsertFragmentInternal(fragment);
                    if (!insertResult)
                    {
                        return false;
                    }

                    if (!isPositionAfterEnd)
                    {
                        // Back on the recorded spot where the start marker was. Moving step
                        // positions forward from there returns the caret to its old offset within
                        // the text.
                        cursorPosition.RestorePositionFromBoxIndex();
                        for (int i = 0; i < step; i++)
                        {
                            cursorPosition.MoveToNext();
                        }

                        this.Document.CaretPosition.MoveToPosition(cursorPosition);
                    }
                }

                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
            }

            return true;
        }

        /// <summary>
        /// Finds the hyperlink for the caret in three tries. First the current inline itself as a
        /// start marker, then the FieldStart of the current inline, and finally a hyperlink end
        /// marker directly before the caret. Only the last case sets isPositionAfterEnd to true.
        /// Returns null when none of the three matches, including when there is no previous inline
        /// box.
        /// </summary>
        private HyperlinkRangeStart GetCurrentHyperlinkRangeStartToDelete(RadDocument document, out bool isPositionAfterEnd)
        {
            isPositionAfterEnd = false;
            HyperlinkRangeStart hyperlinkRangeStart = document.CaretPosition.GetCurrentInline() as HyperlinkRangeStart;
            if (hyperlinkRangeStart == null)
            {
                hyperlinkRangeStart = document.CaretPosition.GetCurrentInline().FieldStart as HyperlinkRangeStart;
            }

            if (hyperlinkRangeStart != null)
            {
                return hyperlinkRangeStart;
            }

            InlineLayoutBox previoudInlineBox = document.CaretPosition.GetPreviousInlineBox();
            if (previoudInlineBox == null)
            {
                return null;
            }

            // Reaching the hyperlink through its end marker means the caret is just past the link,
            // and the matching start is read from the marker's Start.
            HyperlinkRangeEnd endRange = previoudInlineBox.AssociatedInline as HyperlinkRangeEnd;
            if (endRange != null)
            {
                isPositionAfterEnd = true;
                return (HyperlinkRangeStart)endRange.Start;
            }

            return null;
        }

        /// <summary>
        /// Changes the fragment in place. It removes the hyperlink style from every Span inside
        /// each top-level element of the fragment. Markers and other inlines are left untouched.
        /// </summary>
        private void ClearFragmentFromHyperlinkStyles(DocumentFragment fragment)
        {
            foreach (DocumentElement elementView in fragment.DocumentElementsList)
            {
                foreach (Span inlineView in elementView.EnumerateChildrenOfType<Span>())
                {
                    inlineView.RemoveHyperlinkStyle();
                }
            }
        }

        /// <summary>
        /// Turns a fragment into hyperlink-styled content. It first drops any hyperlink markers the
        /// fragment already contains, then gives each Span the default hyperlink style. Explicit
        /// underline and foreground colour are cleared so that the style supplies them instead of
        /// local values. Returns the same fragment instance after changing it.
        /// </summary>
        private DocumentFragment PrepareHyperlinkFragment(DocumentFragment fragment)
        {
            fragment = this.ClearHyperlinksFromFragment(fragment);
            foreach (DocumentElement elementView in fragment.DocumentElementsList)
            {
                foreach (Span inlineView in elementView.EnumerateChildrenOfType<Span>())
                {
                    inlineView.CopyPropertiesFrom(new Span(inlineView));
                    inlineView.ClearValue(Span.UnderlineDecorationProperty);
                    inlineView.ClearValue(Span.ForeColorProperty);
                    inlineView.StyleName = RadDocumentDefaultStyles.HyperlinkStyleName;
                }
            }
            return fragment;
        }

        /// <summary>
        /// Removes every inline that is a hyperlink range marker from each element of the fragment,
        /// and returns the same instance.
        /// </summary>
        private DocumentFragment ClearHyperlinksFromFragment(DocumentFragment fragment)
        {
            foreach (DocumentElement elementView in fragment.DocumentElementsList)
            {
                // The children are copied to a list first, because removing inlines while
                // enumerating the live collection would change it during iteration.
                foreach (Inline inline in elementView.EnumerateChildrenOfType<Inline>().ToList())
                {
                    if (inline is IHyperlinkRangeMarker)
                    {
                        inline.Remove();
                    }
                }
            }

            return fragment;
        }

        /// <summary>
        /// The four navigation methods share one pattern. They move the data source's cursor,
        /// return false without refreshing anything when the move fails, and otherwise preview the
        /// record at the new CurrentItemIndex.
        /// </summary>
        public bool PreviewFirstMailMergeDataRecord()
        {
            if (!this.document.MailMergeDataSource.MoveToFirst())
            {
                return false;
            }

            return this.PreviewMailMergeDataRecordAtIndex(this.document.MailMergeDataSource.CurrentItemIndex);
        }

        public bool PreviewLastMailMergeDataRecord()
        {
            if (!this.document.MailMergeDataSource.MoveToLast())
            {
                return false;
            }

            return this.PreviewMailMergeDataRecordAtIndex(this.document.MailMergeDataSource.CurrentItemIndex);
        }

        public bool PreviewPreviousMailMergeDataRecord()
        {
            if (!this.document.MailMergeDataSource.MoveToPrevious())
            {
                return false;
            }

            return this.PreviewMailMergeDataRecordAtIndex(this.document.MailMergeDataSource.CurrentItemIndex);
        }

        public bool PreviewNextMailMergeDataRecord()
        {
            if (!this.document.MailMergeDataSource.MoveToNext())
            {
                return false;
            }

            return this.PreviewMailMergeDataRecordAtIndex(this.document.MailMergeDataSource.CurrentItemIndex);
        }

        /// <summary>
        /// Moves the data source to the given record and refreshes all fields with the editor's
        /// current FieldsDisplayMode, so merge fields show that record's values. If MoveToIndex
        /// fails, the fields are not updated and false is returned.
        /// </summary>
        public bool PreviewMailMergeDataRecordAtIndex(int index)
        {
            if (!this.document.MailMergeDataSource.MoveToIndex(index))
            {
                return false;
            }

            this.UpdateAllFields(this.FieldsDisplayMode);

            return true;
        }

        /// <summary>
        /// Delegates straight to the document; the editor adds no undo grouping or permission check
        /// here.
        /// </summary>
        public RadDocument MailMergeCurrentRecord()
        {
            return this.document.MailMergeCurrentRecord();
        }

        public RadDocument MailMerge(bool startEachRecordOnNewPage)
        {
            return this.document.MailMerge(startEachRecordOnNewPage);
        }

        /// <summary>
        /// If the user may not edit the revision's selection, nothing happens and nothing is
        /// reported. Otherwise the work for the revision's Type runs inside one undo group. A Type
        /// that matches none of the four branches changes nothing.
        /// </summary>
        public void AcceptRevision(Revision revision)
        {
            if (!this.permissionChecker.HasEditingPermissions(true, revision.Selection, null))
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_AcceptRevisionCommand_Name")))
            {
                if (revision.Type == RevisionType.Formatting)
                {
                    this.AcceptFormattingRevision(revision);
                }
                else if (revision.Type == RevisionType.Structure)
                {
                    // A structure revision made of exactly one delete range is accepted by
                    // deleting its whole SelectionRange without tracking. Any other structure
                    // revision accepts each of its ranges in turn.
                    if (revision.RevisionRanges.Count == 1 && revision.RevisionRanges.First.Value is DeleteRangeStart)
                    {
                        this.Document.Selection.Clear();
                        this.Document.Selection.AddSelectionRange(revision.SelectionRange);
                        this.DeleteSelectionNoTrackChanges(false);
                    }
                    else
                    {
                        foreach (RevisionRangeStart range in revision.RevisionRanges)
                        {
                            this.AcceptRangeRevision(range);
                        }
                    }
                }
                else if (revision.Type == RevisionType.Table)
                {
                    // The selection is cleared before the rows are processed. Each accepted row
                    // either has its row or table deleted, or has its insert markers removed.
                    this.Document.Selection.Clear();
                    foreach (TableRow row in revision.RevisionedRows)
                    {
                        this.AcceptTableRowRevision(row);
                    }
                }
                else if (revision.Type == RevisionType.Paragraph)
                {
                    this.AcceptParagraphRevision(revision.RevisionedParagraph);
                }
            }
        }

        /// <summary>
        /// Mirrors AcceptRevision, with the same silent permission refusal. Here structure
        /// revisions always reject range by range, even when there is a single delete range.
        /// </summary>
        public void RejectRevision(Revision revision)
        {
            if (!this.permissionChecker.HasEditingPermissions(true, revision.Selection, null))
            {
                return;
            }

            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_RejectRevisionCommand_Name")))
            {
                if (revision.Type == RevisionType.Formatting)
                {
                    this.RejectFormattingRevision(revision);
                }
                else if (revision.Type == RevisionType.Structure)
                {
                    foreach (RevisionRangeStart range in revision.RevisionRanges)
                    {
                        this.RejectRangeRevision(range);
                    }
                }
                else if (revision.Type == RevisionType.Table)
                {
                    foreach (TableRow row in revision.RevisionedRows)
                    {
                        this.RejectTableRowRevision(row);
                    }
                }
                else if (revision.Type == RevisionType.Paragraph)
                {
                    this.RejectParagraphRevision(revision.RevisionedParagraph);
                }
            }
        }

        /// <summary>
        /// Accepts in a fixed order: text revision ranges, then inserted or deleted table rows,
        /// then inserted or deleted paragraphs, then formatting revisions. Everything runs as one
        /// undo step.
        /// </summary>
        public void AcceptAllRevisions()
        {
            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_AcceptAllRevisionsCommand_Name")))
            {
                // Ranges are read again after every pass because accepting one range can remove or
                // merge others; the loop ends when no revision ranges remain or a pass accepts none.
                List<RevisionRangeStart> ranges = this.Document.GetAnnotationMarkersOfType<RevisionRangeStart>().ToList();
                List<RevisionRangeStart> allowedRanges = null;
                while (ranges.Count > 0)
                {
                    // Ranges are first filtered with the single-argument permission check. Each
                    // survivor is checked again with the second argument set to true before it is
                    // accepted.
                    allowedRanges = ranges.Where(r => this.permissionChecker.HasEditingPermissionsForAnnotationRange(r)).ToList();
                    bool processedAny = false;
                    foreach (RevisionRangeStart range in allowedRanges)
                    {
                        if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(range, true))
                        {
                            // The break only ends the current pass; the while loop then reads the
                            // ranges again and goes on while any remain and the pass accepted one.
                            break;
                        }

                        this.AcceptRangeRevision(range);
                        processedAny = true;
                    }

                    // A pass that accepts nothing stops the loop. Otherwise a document whose
                    // remaining ranges are all refused would reread the same list forever.
                    if (!processedAny)
                    {
                        break;
                    }

                    ranges = this.Document.GetAnnotationMarkersOfType<RevisionRangeStart>().ToList();
                }

                // The rows are snapshotted with ToList because accepting a row can delete it from
                // the tree that is being enumerated.
                foreach (TableRow row in this.Document.EnumerateChildrenOfType<TableRow>().Where(r => r.IsInserted || r.IsDeleted).ToList())
                {
                    // A row whose root is no longer this document was detached by an earlier step
                    // in this loop and is skipped.
                    if (row.GetRootDocument() != this.Document)
                    {
                        continue;
                    }

                    // The first row the user may not edit ends the row step entirely. Later rows
                    // are not tried, but the paragraph and formatting steps still run.
                    if (!this.permissionChecker.HasEditingPermissionsForTableRow(row, true))
                    {
                        break;
                    }

                    this.AcceptTableRowRevision(row);
                }

                // Paragraphs are snapshotted and filtered the same way as rows. The first refused
                // paragraph ends this step.
                foreach (Paragraph paragraph in this.Document.EnumerateChildrenOfType<Paragraph>().Where(p => p.IsInserted || p.IsDeleted).ToList())
                {
                    if (paragraph.GetRootDocument() != this.Document)
                    {
                        continue;
                    }

                    if (!this.permissionChecker.HasEditingPermissionForParagraph(paragraph, true))
                    {
                        break;
                    }

                    this.AcceptParagraphRevision(paragraph);
                }

                // Formatting revisions are read only after the structural steps have run. Only
                // revisions of type Formatting are handled, and the first refused one ends the
                // loop.
                foreach (Telerik.WinForms.Documents.Model.Revisions.Revision revision in this.Document.GetAllRevisions())
                {
                    if (revision.Type == RevisionType.Formatting)
                    {
                        if (!this.permissionChecker.HasEditingPermissions(true, revision.Selection, null))
                        {
                            break;
                        }

                        this.AcceptFormattingRevision(revision);
                    }
                }
            }
        }

        /// <summary>
        /// Same structure and stopping rules as AcceptAllRevisions, but each helper is the Reject
        /// counterpart. Inserted content is removed and deleted content is kept.
        /// </summary>
        public void RejectAllRevisions()
        {
            using (new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_RejectAllRevisionsCommand_Name")))
            {
                // Mirrors AcceptAllRevisions in the same order: text ranges until none remain or a
                // pass rejects none, then table rows, paragraphs and formatting.
                List<RevisionRangeStart> ranges = this.Document.GetAnnotationMarkersOfType<RevisionRangeStart>().ToList();
                List<RevisionRangeStart> allowedRanges = null;
                while (ranges.Count > 0)
                {
                    allowedRanges = ranges.Where(r => this.permissionChecker.HasEditingPermissionsForAnnotationRange(r)).ToList();
                    bool processedAny = false;
                    foreach (RevisionRangeStart range in allowedRanges)
                    {
                        if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(range, true))
                        {
                            break;
                        }

                        this.RejectRangeRevision(range);
                        processedAny = true;
                    }

                    if (!processedAny)
                    {
                        break;
                    }

                    ranges = this.Document.GetAnnotationMarkersOfType<RevisionRangeStart>().ToList();
                }

                // Snapshot and detach check as in AcceptAllRevisions. Rejecting an inserted row
                // deletes it, which can detach rows that come later in the list.
                foreach (TableRow row in this.Document.EnumerateChildrenOfType<TableRow>().Where(r => r.IsInserted || r.IsDeleted).ToList())
                {
                    if (row.GetRootDocument() != this.Document)
                    {
                        continue;
                    }

                    if (!this.permissionChecker.HasEditingPermissionsForTableRow(row, true))
                    {
                        break;
                    }

                    this.RejectTableRowRevision(row);
                }

                foreach (Paragraph paragraph in this.Document.EnumerateChildrenOfType<Paragraph>().Where(p => p.IsInserted || p.IsDeleted).ToList())
                {
                    if (paragraph.GetRootDocument() != this.Document)
                    {
                        continue;
                    }

                    if (!this.permissionChecker.HasEditingPermissionForParagraph(paragraph, true))
                    {
                        break;
                    }

                    this.RejectParagraphRevision(paragraph);
                }

                // Formatting is rejected last, and the first revision the user may not edit ends
                // this step.
                foreach (Telerik.WinForms.Documents.Model.Revisions.Revision revision in this.Document.GetAllRevisions())
                {
                    if (revision.Type == RevisionType.Formatting)
                    {
                        if (!this.permissionChecker.HasEditingPermissions(true, revision.Selection, null))
                        {
                            break;
                        }

                        this.RejectFormattingRevision(revision);
                    }
                }
            }
        }

        /// <summary>
        /// Assumes the revision has at least one formatted element, since First() throws on an
        /// empty sequence. When the first element is a Span, the revision is handled through the
        /// selection: a copy of its range is selected and the span command runs once with true
        /// (RejectFormattingRevision passes false). Otherwise each formatted element gets its own
        /// command.
        /// </summary>
        private void AcceptFormattingRevision(Telerik.WinForms.Documents.Model.Revisions.Revision revision)
        {
            if (revision.FormattedElements.First() is Span)
            {
                this.Document.Selection.Clear();
                this.Document.Selection.AddSelectionRange(revision.SelectionRange.CreateCopy());
                SpanFormattingRevisionCommandContext commandContext = new SpanFormattingRevisionCommandContext(this.Document, true);
                Telerik.WinForms.Documents.Commands.DocumentCommands.SpanFormattingRevision.Execute(commandContext);
            }
            else
            {
                foreach (DocumentElement formatedElement in revision.FormattedElements)
                {
                    DocumentElementFormattingRevisionCommandContext commandContext = new DocumentElementFormattingRevisionCommandContext(this.Document, formatedElement, true);
                    Telerik.WinForms.Documents.Commands.DocumentCommands.DocumentElementFormattingRevision.Execute(commandContext);
                }
            }
        }

        /// <summary>
        /// Accepting a deletion removes the content for good, without tracking. Accepting an
        /// insertion keeps the content and removes only the revision bookkeeping. Any other
        /// RevisionRangeStart subtype throws.
        /// </summary>
        private void AcceptRangeRevision(RevisionRangeStart revisionRange)
        {
            if (revisionRange is DeleteRangeStart)
            {
                this.Document.Selection.SelectAnnotationRange(revisionRange);
                this.DeleteSelectionNoTrackChanges(false);
            }
            else if (revisionRange is InsertRangeStart)
            {
                // Rows inside the insert range that are marked inserted have that mark cleared
                // first. They then stay as ordinary rows once the range markers go away.
                foreach (TableRow row in this.GetTableRowsInRange(revisionRange))
                {
                    if (row.IsInserted)
                    {
                        ClearTableRowRevisionInfoCommandContext revisionInfoCommandCtx = new ClearTableRowRevisionInfoCommandContext(this.Document, row);
                        Telerik.WinForms.Documents.Commands.DocumentCommands.ClearTableRowRevisionInfo.Execute(revisionInfoCommandCtx);
                    }
                }
                // Nested insert ranges are collected into an array before any are removed, so the
                // removal does not change the sequence being read.
                IEnumerable<InsertRangeStart> insertRanges = this.GetNestedRevisionsOfType<InsertRangeStart>(revisionRange).ToArray();
                this.ExecuteRemoveInsertRangesInScope(insertRanges);
            }
            else
            {
                throw new InvalidOperationException("Unknown RevisionRangeStart type: " + revisionRange.GetType().Name);
            }
        }

        /// <summary>
        /// A deleted row is removed through the row-or-table delete command. An inserted row keeps
        /// its content but loses its revision info and every insert marker inside it. A row with
        /// neither flag throws.
        /// </summary>
        private void AcceptTableRowRevision(TableRow row)
        {
            if (row.IsDeleted)
            {
                this.ExecuteDeleteRowOrTableCommand(row);
            }
            else if (row.IsInserted)
            {
                var ctx = new ClearTableRowRevisionInfoCommandContext(this.Document, row);
                Telerik.WinForms.Documents.Commands.DocumentCommands.ClearTableRowRevisionInfo.Execute(ctx);

                var insertRanges = row.EnumerateChildrenOfType<InsertRangeStart>().ToArray();

                this.ExecuteRemoveInsertRangesInScope(insertRanges);
            }
            else
            {
                throw new InvalidOperationException("Table revision not valid");
            }
        }

        /// <summary>
        /// For a deleted paragraph, the range runs from its start to its end with the last
        /// paragraph symbol selected, so the paragraph mark goes too. If DeleteParagraph cannot
        /// execute, the paragraph is left as it is with no error. An inserted paragraph only has
        /// its revision info cleared, and a paragraph with neither flag throws.
        /// </summary>
        private void AcceptParagraphRevision(Paragraph paragraph)
        {
            if (paragraph.IsDeleted)
            {
                SelectionRange paragraphSelection = new SelectionRange();
                paragraphSelection.StartPosition = new DocumentPosition(this.Document);
                paragraphSelection.StartPosition.MoveToStartOfDocumentElement(paragraph);
                paragraphSelection.EndPosition = new DocumentPosition(paragraphSelection.StartPosition);
                paragraphSelection.EndPosition.MoveToEndOfDocumentElement(paragraph);
                paragraphSelection.IsLastParagraphSymbolSelected = true;
                DeleteParagraphCommandContext commandContext = new DeleteParagraphCommandContext(this.Document, paragraphSelection); 
                if (Telerik.WinForms.Documents.Commands.DocumentCommands.DeleteParagraph.CanExecute(commandContext))
                {
                    Telerik.WinForms.Documents.Commands.DocumentCommands.DeleteParagraph.Execute(commandContext);
                }
            }
            else if (paragraph.IsInserted)
            {
                ClearDocumentElementhRevisionInfoCommandContext<Paragraph> commandContext = new ClearDocumentElementhRevisionInfoCommandContext<Paragraph>(this.Document, paragraph);
                Telerik.WinForms.Documents.Commands.DocumentCommands.ClearParagraphRevisionInfo.Execute(commandContext);
            }
            else
            {
                throw new InvalidOperationException("Table revision not valid");
            }
        }

        /// <summary>
        /// Same dispatch as AcceptFormattingRevision, including the at-least-one-element
        /// assumption. The false passed to both commands reverts the formatting change instead of
        /// keeping it.
        /// </summary>
        private void RejectFormattingRevision(Telerik.WinForms.Documents.Model.Revisions.Revision revision)
        {
            if (revision.FormattedElements.First() is Span)
            {
                this.Document.Selection.Clear();
                this.Document.Selection.AddSelectionRange(revision.SelectionRange.CreateCopy());
                SpanFormattingRevisionCommandContext commandContext = new SpanFormattingRevisionCommandContext(this.Document, false);
                Telerik.WinForms.Documents.Commands.DocumentCommands.SpanFormattingRevision.Execute(commandContext);
            }
            else
            {
                foreach (DocumentElement formatedElement in revision.FormattedElements)
                {
                    DocumentElementFormattingRevisionCommandContext commandContext = new DocumentElementFormattingRevisionCommandContext(this.Document, formatedElement, false);
                    Telerik.WinForms.Documents.Commands.DocumentCommands.DocumentElementFormattingRevision.Execute(commandContext);
                }
            }
        }
        
        /// <summary>
        /// Mirror of AcceptRangeRevision. A rejected deletion keeps the content: deleted rows
        /// inside it lose their deleted mark, and then the delete markers, nested ones included,
        /// are removed. A rejected insertion deletes its content without tracking. Any other
        /// subtype throws.
        /// </summary>
        private void RejectRangeRevision(RevisionRangeStart revisionRange)
        {
            if (revisionRange is DeleteRangeStart)
            {
                foreach (TableRow row in this.GetTableRowsInRange(revisionRange))
                {
                    if (row.IsDeleted)
                    {
                        ClearTableRowRevisionInfoCommandContext revisionInfoCommandCtx = new ClearTableRowRevisionInfoCommandContext(this.Document, row);
                        Telerik.WinForms.Documents.Commands.DocumentCommands.ClearTableRowRevisionInfo.Execute(revisionInfoCommandCtx);
                    }
                }
                IEnumerable<DeleteRangeStart> deletedRanges = this.GetNestedRevisionsOfType<DeleteRangeStart>(revisionRange).ToArray();
                this.ExecuteRemoveDeleteRangesInScope(deletedRanges);
            }
            else if (revisionRange is InsertRangeStart)
            {
                this.Document.Selection.SelectAnnotationRange(revisionRange);
                this.DeleteSelectionNoTrackChanges(false);
            }
            else
            {
                throw new InvalidOperationException("Unknown RevisionRangeStart type: " + revisionRange.GetType().Name);
            }
        }

        /// <summary>
        /// A rejected deletion keeps the row, clearing its revision info and removing the delete
        /// markers inside it. A rejected insertion deletes the row or table. The selection is
        /// cleared afterwards in both cases, but not when the row has neither flag and the method
        /// throws.
        /// </summary>
        private void RejectTableRowRevision(TableRow row)
        {
            if (row.IsDeleted)
            {
                var ctx = new ClearTableRowRevisionInfoCommandContext(this.Document, row);
                Telerik.WinForms.Documents.Commands.DocumentCommands.ClearTableRowRevisionInfo.Execute(ctx);
                var deletedRanges = row.EnumerateChildrenOfType<DeleteRangeStart>().ToArray();
                this.ExecuteRemoveDeleteRangesInScope(deletedRanges);
            }
            else if (row.IsInserted)
            {
                this.ExecuteDeleteRowOrTableCommand(row);
            }
            else
            {
                throw new InvalidOperationException("Table revision not valid");
            }

            this.Document.Selection.Clear();
        }
    }
}
