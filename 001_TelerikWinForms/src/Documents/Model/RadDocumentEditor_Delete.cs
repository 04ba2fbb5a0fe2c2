/*
 * Deletes the current selection in one of two ways: with track changes, content, rows and tables
 * are marked deleted through revision info and delete revision ranges, and without it they are
 * removed outright by merging sections and paragraphs or deleting ranges. Both paths work on a
 * copy of the selection ranges sorted in descending order, split around annotation markers, and
 * pass through GetDeleteSelectionRangesDependingOnDeletePrevious. Each range is then handled by
 * what it selects: a row, a table, or ordinary content split into paragraph and table parts. Rows
 * and tables share ExecuteDeleteRowOrTableCommand, and both paths end by clearing the selection.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Annotations;
using Telerik.WinForms.Documents.Commands.Annotations.Bookmarks;
using Telerik.WinForms.Documents.Commands.Annotations.Revisions;
using Telerik.WinForms.Documents.Commands.Annotations.Comments;
using Telerik.WinForms.Documents.Commands.Annotations.PositionMarkers;
using Telerik.WinForms.Documents.Commands.Styles.Paragraphs;
using Telerik.WinForms.Documents.Commands.Tables;
using Telerik.WinForms.Documents.Commands.HeadersFooters;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;


namespace Telerik.WinForms.Documents.Model
{
    partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler
    {
        #region Delete Selection

        /// <summary>
        /// Tracked deletion of every selection range inside one undo group and one command
        /// execution scope; it always returns true. A temporary position marker is placed where the
        /// caret is moved before the ranges are processed, and it is removed afterwards only if it
        /// is still attached to a document.
        /// </summary>
        private bool DeleteSelectionTrackChanges(bool deletePrevious)
        {
            // Read before the UndoGroupScope below opens, so it tells whether a caller already
            // holds an undo group; position and selection are saved only when no group was open
            // beforehand.
            bool ownsUndoGroup = !this.History.IsInUndoGroup;
            using (new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteCommand_Name")))
            using (CommandExecutionScope marker = new CommandExecutionScope(this.Document))
            {
                if (ownsUndoGroup)
                {
                    DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                }

                DocumentCommands.SaveParagraphStyle.Execute(new SaveParagraphStyleCommandContext(this.Document, true));

                // Moves the caret to the start of the first range for backward delete, or to the
                // end of the last range for forward delete, and inserts the marker there.
                PositionMarker markerToDelete = this.InsertPositionMarkerOnDeleteSelectionTrackChanges(deletePrevious);

                // A copy is iterated because DeleteTableRowInternal clears and refills
                // this.Selection while the loop runs. Descending order handles later ranges first,
                // so deleting them does not shift the positions of ranges still waiting to be
                // processed.
                var sortedDescendingRanges = this.Selection.Ranges.GetCopy().SortDescending();
                // Annotation markers are split out of the ranges, and the annotations flagged for
                // deletion are removed, before any content is touched.
                sortedDescendingRanges = this.PreprocessAnnotationsTrackChanges(sortedDescendingRanges);
                SelectionRangeCollection rangesToDelete = this.GetDeleteSelectionRangesDependingOnDeletePrevious(sortedDescendingRanges, deletePrevious);

                // One RevisionInfo is created for the whole operation and shared by every row,
                // table and range revision below; InsertDeleteRangesForTable compares it with
                // neighbouring delete ranges before merging them.
                var revisionInfo = this.Document.CreateRevisionInfo();
                foreach (SelectionRange range in rangesToDelete)
                {
                    // A range that selects a whole row or table is handled as an element. A range
                    // with no selected element, or one that selects a cell, falls to the else
                    // branch and is treated as content.
                    if (range.SelectedElement != null && !(range.SelectedElement is TableCell))
                    {
                        var row = range.SelectedElement as TableRow;

                        if (row != null)
                        {
                            this.DeleteTableRowInternal(row, revisionInfo);
                        }
                        else if (range.SelectedElement is Table)
                        {
                            var table = range.SelectedElement as Table;
                            this.DeleteTableInternal(table, revisionInfo);
                        }
                    }
                    else
                    {
                        // Content is split into paragraph parts and table parts, then reversed so
                        // the parts are processed back to front, as the outer ranges are.
                        var ranges = SelectionRangeCollection.SplitRangeToParagraphsAndTables(range, false);
                        ranges.Reverse();

                        var deletedTablesToInsertDeleteRange = new List<Table>();
                        foreach (var r in ranges)
                        {
                            if (r.SelectedElement != null)
                            {
                                var table = r.SelectedElement as Table;
                                if (table != null)
                                {
                                    // A table whose rows are all tracked insertions is removed
                                    // outright by DeleteTableInternal, so only tables with at
                                    // least one pre-existing row are remembered for wrapping in a
                                    // delete range. For example, a table with rows inserted,
                                    // inserted, original is remembered; a table with only inserted
                                    // rows is not.
                                    if (!table.Rows.All(row => row.IsInserted))
                                    {
                                        deletedTablesToInsertDeleteRange.Add(table);
                                    }

                                    this.DeleteTableInternal(table, revisionInfo);
                                }
                            }
                            else
                            {
                                this.DeleteRangeWithTrackChanges(r, revisionInfo);
                            }
                        }

                        // Delete ranges around tables are inserted only after every part of this
                        // range has been processed.
                        foreach (Table deletedTable in deletedTablesToInsertDeleteRange)
                        {
                            this.InsertDeleteRangesForTable(deletedTable, revisionInfo);
                        }
                    }
                }

                // The marker is deleted only while it is still attached to a document; a marker
                // that is no longer attached is left alone.
                if (markerToDelete.GetRootDocument() != null)
                {
                    DocumentCommands.DeletePositionMarker.Execute(new DeletePositionMarkerCommandContext(this.Document, markerToDelete));
                }

                // When the caret sits at offset 0 of a span directly after an annotation start
                // whose SkipPositionAfter is set, the caret moves one position back.
                if (this.Document.CaretPosition.GetCurrentPositionInSpan() == 0)
                {
                    InlineLayoutBox previousInlineBox = this.Document.CaretPosition.GetPreviousInlineBox();
                    if (previousInlineBox != null && previousInlineBox.AssociatedDocumentElement is AnnotationRangeStart)
                    {
                        AnnotationRangeStart annotation = (AnnotationRangeStart)previousInlineBox.AssociatedDocumentElement;
                        if (annotation.SkipPositionAfter)
                        {
                            this.Document.CaretPosition.MoveToPrevious();
                        }
                    }
                }

                this.Selection.Clear();

                return true;
            }
        }

        /// <summary>
        /// Returns the PositionMarker inserted at the caret, looked up through the insert index
        /// that the insert command records. The anchor is a copy of the first range's start for
        /// backward delete and of the last range's end for forward delete, so the selection's own
        /// positions are not moved.
        /// </summary>
        private PositionMarker InsertPositionMarkerOnDeleteSelectionTrackChanges(bool deletePrevious)
        {
            DocumentPosition markerPosition = null;

            if (deletePrevious)
            {
                markerPosition = new DocumentPosition(this.Selection.Ranges.First.StartPosition, false);
                // When backward delete starts at offset 0 of a span right after a DeleteRangeEnd,
                // the anchor steps back one position before the marker is inserted.
                if (markerPosition.GetCurrentPositionInSpan() == 0 && markerPosition.GetPreviousInline() is DeleteRangeEnd)
                {
                    markerPosition.MoveToPrevious();
                }
            }
            else
            {
                markerPosition = new DocumentPosition(this.Selection.Ranges.Last.EndPosition, false);
            }

            this.Document.CaretPosition.MoveToPosition(markerPosition);
            InsertPositionMarkerCommandContext insertCommand = new InsertPositionMarkerCommandContext(this.Document);
            DocumentCommands.InsertPositionMarker.Execute(insertCommand);

            PositionMarker markerToDelete = insertCommand.InsertIndex.GetElement<PositionMarker>(this.Document);
            return markerToDelete;
        }

        /// <summary>
        /// Asks which annotation ranges the selection touches and splits the ranges around them. It
        /// then deletes only the annotations whose dictionary value is true, from highest Index to
        /// lowest. Annotations mapped to false are passed to the split but are not deleted here.
        /// </summary>
        private SelectionRangeCollection PreprocessAnnotationsTrackChanges(SelectionRangeCollection selectionRanges)
        {
            Dictionary<AnnotationRangeStart, bool> annotationRangesToSplitByAndDeleteTrackChanges = GetAnnotationRangesToSplitByAndDeleteTrackChanges(this.Document, selectionRanges);
            selectionRanges = SplitSelectionRangesDependingOnAnnotationRangesTrackChanges(selectionRanges, annotationRangesToSplitByAndDeleteTrackChanges);

            var annotations = from annotation in annotationRangesToSplitByAndDeleteTrackChanges
                              where annotation.Value
                              orderby annotation.Key.Index descending
                              select annotation.Key;

            this.DeleteAnnotationRanges(annotations);
            return selectionRanges;
        }

        /// <summary>
        /// Removes the selection outright inside one undo group and returns true. It throws
        /// InvalidOperationException when document protection is respected and a range covers an
        /// uneditable permission range.
        /// </summary>
        private bool DeleteSelectionNoTrackChanges(bool deletePrevious)
        {
            DocumentSelection documentSelection = this.Selection;
            SelectionRangeCollection sortedDescendingRangesCollection = documentSelection.Ranges.GetCopy().SortDescending();

            using (UndoGroupScope marker = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteCommand_Name")))
            {
                DocumentCommands.SaveParagraphStyle.Execute(new SaveParagraphStyleCommandContext(this.Document, true));

                // Annotation handling runs only when at least one annotation marker box lies in a
                // range; otherwise the ranges are used as copied.
                if (this.HasAnnotationRanges(sortedDescendingRangesCollection))
                {
                    sortedDescendingRangesCollection = this.PreprocessAnnotations(sortedDescendingRangesCollection);
                }

                // The protection check sees the ranges as returned by the annotation split.
                if (this.RespectDocumentProtection && DocumentSelection.ContainsProtectedPermissionRanges(this.Document, sortedDescendingRangesCollection))
                {
                    throw new InvalidOperationException("Selection contains uneditable ranges");
                }

                // Sorted again because annotation splitting rebuilds the collection, adding the
                // parts of one range in ascending order. For example, a range split into parts ab
                // and cd yields ab before cd. This sort restores descending order across all
                // parts, and it is harmless when no split ran.
                sortedDescendingRangesCollection.SortDescending();
                SelectionRangeCollection rangesToDelete = this.GetDeleteSelectionRangesDependingOnDeletePrevious(sortedDescendingRangesCollection, deletePrevious);
                foreach (SelectionRange range in rangesToDelete)
                {
                    if (range.SelectedElement != null && !(range.SelectedElement is TableCell))
                    {
                        if (range.SelectedElement is TableRow)
                        {
                            // A selected row removes the whole table when it is that table's only
                            // row.
                            ExecuteDeleteRowOrTableCommand((TableRow)range.SelectedElement);
                        }
                        else if (range.SelectedElement is Table)
                        {
                            DeleteTableCommandContext context = new DeleteTableCommandContext(this.Document, (Table)range.SelectedElement);
                            DocumentCommands.DeleteTable.Execute(context);
                        }
                    }
                    else
                    {
                        // Runs before the content is removed, while the start and end sections are
                        // still in place. The end section then stops inheriting a header or footer
                        // from the start section or from a section between the start and the end.
                        this.UnlinkHeadersFootersWhichSourceWillBeDeleted(range);

                        // Split as on the track-changes path but with true as the second argument;
                        // the parts are again processed back to front.
                        List<SelectionRange> ranges = SelectionRangeCollection.SplitRangeToParagraphsAndTables(range, true);
                        ranges.Reverse();
                        foreach (var r in ranges)
                        {
                            if (r.SelectedElement != null)
                            {
                                if (r.SelectedElement is Table)
                                {
                                    DeleteTableCommandContext context = new DeleteTableCommandContext(this.Document, (Table)r.SelectedElement);
                                    DocumentCommands.DeleteTable.Execute(context);
                                }
                            }
                            else
                            {
                                // Both contexts are built for the same part before either command
                                // runs. A successful section merge is followed by a paragraph
                                // merge. Otherwise a paragraph merge is tried alone, and only when
                                // that also fails is the part deleted as a range.
                                MergeSectionsCommandContext mergeSectionsContext = new MergeSectionsCommandContext(this.Document, r);
                                MergeParagraphsCommandContext mergeParagraphsContext = new MergeParagraphsCommandContext(this.Document, r);
                                if (DocumentCommands.MergeSections.Execute(mergeSectionsContext))
                                {
                                    DocumentCommands.MergeParagraphs.Execute(mergeParagraphsContext);
                                }
                                else if (!DocumentCommands.MergeParagraphs.Execute(mergeParagraphsContext))
                                {
                                    DeleteRangeCommandContext deleteRangeContext = new DeleteRangeCommandContext(this.Document, r);
                                    DocumentCommands.DeleteRange.Execute(deleteRangeContext);

                                    // After the range is deleted, a one-step range that starts at
                                    // its end is deleted too. This happens when the delete command
                                    // asks for it, or when the part is empty but selects the last
                                    // paragraph symbol.
                                    if (deleteRangeContext.ShouldEndPositionOfSelectionRangeMoveToNext ||
                                        (r.StartPosition == r.EndPosition && r.IsLastParagraphSymbolSelected))
                                    {
                                        SelectionRange selectionRangeRightAfter = new SelectionRange();
                                        selectionRangeRightAfter.StartPosition = new DocumentPosition(r.EndPosition, false);
                                        selectionRangeRightAfter.EndPosition = new DocumentPosition(r.EndPosition, false);
                                        selectionRangeRightAfter.EndPosition.MoveToNext();

                                        //selection ranges should not cross tables
                                        if (!selectionRangeRightAfter.EndPosition.IsPositionInsideTable)
                                        {
                                            DeleteRangeCommandContext nextParagraphDeletionContext = new DeleteRangeCommandContext(this.Document, selectionRangeRightAfter);
                                            DocumentCommands.DeleteRange.Execute(nextParagraphDeletionContext);
                                        }

                                        // Temporary ranges are unsubscribed once they are used; r
                                        // is unsubscribed after each part, whichever branch ran.
                                        selectionRangeRightAfter.UnsubscribeFromEvents();
                                    }
                                }
                            }

                            r.UnsubscribeFromEvents();
                        }
                    }
                }

                this.Selection.Clear();
                return true;
            }
        }

        /// <summary>
        /// Forward delete (deletePrevious false) gets a new collection from
        /// GetTransfromedSelectionElementsFromTableOrTableRowToTableCell; backward delete gets back
        /// the same instance it passed in.
        /// </summary>
        private SelectionRangeCollection GetDeleteSelectionRangesDependingOnDeletePrevious(SelectionRangeCollection selectionRanges, bool deletePrevious)
        {
            if (!deletePrevious)
            {
                SelectionRangeCollection transformedRanges = SelectionRangeCollection.GetTransfromedSelectionElementsFromTableOrTableRowToTableCell(selectionRanges);
                return transformedRanges;
            }

            return selectionRanges;
        }

        /// <summary>
        /// When a range crosses sections, the end section is unlinked from the previous section for
        /// each header or footer type whose source section index lies in the half-open interval
        /// from start section to end section. Example: with start index 1 and end index 3, a header
        /// sourced from section 1 or 2 is unlinked, while one sourced from section 3 or section 0
        /// stays linked. A range inside one section changes nothing.
        /// </summary>
        private void UnlinkHeadersFootersWhichSourceWillBeDeleted(SelectionRange range)
        {
            Section endPositionSection = range.EndPosition.GetCurrentSectionBox().AssociatedSection;
            Section startPositionSection = range.StartPosition.GetCurrentSectionBox().AssociatedSection;
            if (startPositionSection != endPositionSection)
            {
                foreach (HeaderFooterType itemType in Enum.GetValues(typeof(HeaderFooterType)))
                {
                    Section headerSourceSection = endPositionSection.GetHeaderSourceSection(itemType);
                    if (startPositionSection.ChildIndex <= headerSourceSection.ChildIndex && headerSourceSection.ChildIndex < endPositionSection.ChildIndex)
                    {
                        ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header> context = new ChangeSectionHeaderFooterLinkToPreviousCommandContext<Header>(this.Document, endPositionSection, itemType, false);
                        DocumentCommands.ChangeSectionHeaderLinkToPrevious.Execute(context);
                    }

                    Section footerSourceSection = endPositionSection.GetFooterSourceSection(itemType);
                    if (startPositionSection.ChildIndex <= footerSourceSection.ChildIndex && footerSourceSection.ChildIndex < endPositionSection.ChildIndex)
                    {
                        ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer> context = new ChangeSectionHeaderFooterLinkToPreviousCommandContext<Footer>(this.Document, endPositionSection, itemType, false);
                        DocumentCommands.ChangeSectionFooterLinkToPrevious.Execute(context);
                    }
                }
            }
        }

        /// <summary>
        /// With track changes off, or when every row is a tracked insertion, the table is removed
        /// with DeleteTable. Otherwise each row is deleted through DeleteTableRowInternal. All of
        /// it runs inside one undo group.
        /// </summary>
        private void DeleteTableInternal(Table table, RevisionInfo revisionInfo)
        {
            using (UndoGroupScope marker = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteTableCommand_Name")))
            {
                if (this.IsTrackChangesEnabled)
                {

                    if (table.Rows.All(row => row.IsInserted))
                    {
                        DeleteTableCommandContext context = new DeleteTableCommandContext(this.Document, table);
                        DocumentCommands.DeleteTable.Execute(context);
                    }
                    else
                    {
                        // The rows are copied to an array first because inserted rows are removed
                        // during the loop, and they are visited from last to first. Example: for
                        // rows original, inserted, the inserted row is removed with DeleteTableRow
                        // while the count is still 2, and then the original row is flagged
                        // deleted.
                        foreach (TableRow row in table.Rows.ToArray().Reverse())
                        {
                            DeleteTableRowInternal(row, revisionInfo);
                        }
                    }
                }
                else
                {
                    DeleteTableCommandContext context = new DeleteTableCommandContext(this.Document, table);
                    DocumentCommands.DeleteTable.Execute(context);
                }
            }
        }

        /// <summary>
        /// A row that is a tracked insertion, or any row when track changes are off, is removed
        /// physically. Otherwise the row's cell contents are deleted cell by cell, and the row is
        /// then flagged deleted with a copy of revisionInfo.
        /// </summary>
        private void DeleteTableRowInternal(TableRow row, RevisionInfo revisionInfo)
        {
            using (UndoGroupScope marker = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteTableRowCommand_Name")))
            {
                if (this.IsTrackChangesEnabled)
                {
                    if (row.IsInserted)
                    {
                        this.ExecuteDeleteRowOrTableCommand(row);
                    }
                    else
                    {
                        foreach (TableCell cell in row.Cells)
                        {
                            // For each cell, the shared selection is replaced by a single range
                            // spanning that cell's content. DeleteSelection(false) runs only when
                            // that range is not empty, so a cell whose start and end positions
                            // coincide is skipped.
                            this.Selection.Clear();
                            DocumentPosition position = new DocumentPosition(this.Document);
                            position.MoveToStartOfDocumentElement(cell);
                            this.Selection.AddSelectionStart(position);
                            position.MoveToEndOfDocumentElement(cell);
                            this.Selection.AddSelectionEnd(position);
                            if (!this.Selection.IsEmpty && this.Selection.Ranges.First != null && this.Selection.Ranges.First.StartPosition != this.Selection.Ranges.First.EndPosition)
                            {
                                this.DeleteSelection(false);
                            }
                        }

                        // The row itself stays in the table; only its revision info changes to
                        // deleted.
                        DocumentElementRevisionInfo deletedRevisionInfo = new DocumentElementRevisionInfo(revisionInfo) { IsDeleted = true };
                        ChangeTableRowRevisionInfoCommandContext context = new ChangeTableRowRevisionInfoCommandContext(this.Document, row, deletedRevisionInfo);
                        DocumentCommands.ChangeTableRowRevisionInfo.Execute(context);
                    }
                }
                else
                {
                    this.ExecuteDeleteRowOrTableCommand(row);
                }
            }
        }

        /// <summary>
        /// A table is never left with zero rows, because deleting its only row deletes the table
        /// instead. Example: when Rows.Count is 1, DeleteTable runs; when Rows.Count is 3,
        /// DeleteTableRow runs.
        /// </summary>
        private void ExecuteDeleteRowOrTableCommand(TableRow row)
        {
            if (row.Table.Rows.Count == 1)
            {
                DeleteTableCommandContext context = new DeleteTableCommandContext(this.Document, row.Table);
                DocumentCommands.DeleteTable.Execute(context);
            }
            else
            {
                DeleteTableRowCommandContext context = new DeleteTableRowCommandContext(this.Document, row);
                DocumentCommands.DeleteTableRow.Execute(context);
            }
        }

        /// <summary>
        /// Wraps a deleted table in one delete revision range that runs from the position before
        /// the table to the position after it. The new range is then merged with adjacent delete
        /// ranges whose revision info matches. Nothing is inserted or merged when the position
        /// before the table already lies inside a delete range.
        /// </summary>
        private void InsertDeleteRangesForTable(Table table, RevisionInfo revisionInfo)
        {
            DocumentPosition deleteRangeStartPosition = new DocumentPosition(this.Document, true);
            deleteRangeStartPosition.MoveToStartOfDocumentElement(table);
            deleteRangeStartPosition.MoveToPrevious();

            DocumentPosition deleteRangeEndPosition = new DocumentPosition(this.Document, true);
            deleteRangeEndPosition.MoveToEndOfDocumentElement(table);
            deleteRangeEndPosition.MoveToNext();

            bool isInsideDeleteRange = this.Document.IsInAnnotationRange<DeleteRangeStart>(deleteRangeStartPosition.GetCurrentInline(), false);

            if (isInsideDeleteRange)
            {
                return;
            }
            else
            {
                InsertRevisionRangeCommandContext insertDeleteRevisionCommand = new InsertRevisionRangeCommandContext(this.Document, deleteRangeStartPosition, deleteRangeEndPosition, revisionInfo);
                DocumentCommands.InsertDeleteRevisionRange.Execute(insertDeleteRevisionCommand);
            }

            // The start position is moved back again, and the inline before it is checked for a
            // DeleteRangeEnd. A matching one is merged at that position when ShouldMerge accepts
            // its revision info.
            deleteRangeStartPosition.MoveToPrevious();
            DeleteRangeEnd left = deleteRangeStartPosition.GetPreviousInline() as DeleteRangeEnd;
            if (left != null && RevisionInfo.ShouldMerge(left.RevisionInfo, revisionInfo))
            {
                MergeRevisionRangesCommandContext mergeStartDeleteRangesContext = new MergeRevisionRangesCommandContext(this.Document, deleteRangeStartPosition);
                DocumentCommands.MergeRevisionRanges.Execute(mergeStartDeleteRangesContext);
            }

            // On the right, a DeleteRangeStart at the end position is merged in the same way.
            DeleteRangeStart right = deleteRangeEndPosition.GetCurrentInline() as DeleteRangeStart;
            if (right != null && RevisionInfo.ShouldMerge(right.RevisionInfo, revisionInfo))
            {
                MergeRevisionRangesCommandContext mergeEndDeleteRangesContext = new MergeRevisionRangesCommandContext(this.Document, deleteRangeEndPosition);
                DocumentCommands.MergeRevisionRanges.Execute(mergeEndDeleteRangesContext);
            }
        }

        /// <summary>
        /// Unlike the track-changes variant, every annotation returned by
        /// GetAnnotationRangesToDeleteAndSplitBy is deleted after the split, highest Index first.
        /// </summary>
        private SelectionRangeCollection PreprocessAnnotations(SelectionRangeCollection selectionRanges)
        {
            HashSet<AnnotationRangeStart> rangesToDeleteAndSplitBy = GetAnnotationRangesToDeleteAndSplitBy(selectionRanges);
            selectionRanges = this.SplitSelectionRangesDependingOnAnnotationRanges(selectionRanges, rangesToDeleteAndSplitBy);

            var annotations = from annotation in rangesToDeleteAndSplitBy
                              orderby annotation.Index descending
                              select annotation;

            this.DeleteAnnotationRanges(annotations);
            return selectionRanges;
        }

        /// <summary>
        /// Returns true at the first annotation marker box found in any range; an empty collection,
        /// or ranges without marker boxes, give false.
        /// </summary>
        private bool HasAnnotationRanges(SelectionRangeCollection selectionRanges)
        {
            foreach (SelectionRange range in selectionRanges)
            {
                foreach (AnnotationMarkerLayoutBox box in DocumentSelection.GetSelectedBoxesInRange<AnnotationMarkerLayoutBox>(range))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Bookmarks and comments go through their own delete commands and any other annotation
        /// through DeleteAnnotationRange, in the order the caller supplies.
        /// </summary>
        private void DeleteAnnotationRanges(IEnumerable<AnnotationRangeStart> startAnnotationRanges)
        {
            foreach (AnnotationRangeStart annotationRangeStart in startAnnotationRanges)
            {
                if (annotationRangeStart is BookmarkRangeStart)
                {
                    DocumentCommands.DeleteBookmark.Execute(new DeleteBookmarkCommandContext(this.Document, (BookmarkRangeStart)annotationRangeStart));
                }
                else if (annotationRangeStart is CommentRangeStart)
                {
                    DocumentCommands.DeleteComment.Execute(new DeleteCommentCommandContext(this.Document, (CommentRangeStart)annotationRangeStart));
                }
                else
                {
                    DocumentCommands.DeleteAnnotationRange.Execute(new DeleteAnnotationRangeCommandContext(this.Document, annotationRangeStart));
                }
            }
        }

        /// <summary>
        /// Cuts each range so that the markers of annotations being kept are left out of the
        /// deleted parts, while the markers of annotations in rangesToDelete stay inside the parts.
        /// Example: a range over text ab, a kept bookmark start and text cd yields two parts, ab
        /// and cd, added in that order.
        /// </summary>
        private SelectionRangeCollection SplitSelectionRangesDependingOnAnnotationRanges(SelectionRangeCollection selectionRanges, HashSet<AnnotationRangeStart> rangesToDelete)
        {
            SelectionRangeCollection result = new SelectionRangeCollection();
            foreach (SelectionRange range in selectionRanges)
            {
                // startPosition starts out as the range's own StartPosition object, so moving it
                // before it is reassigned also moves the input range's start.
                DocumentPosition startPosition = range.StartPosition;
                foreach (AnnotationMarkerLayoutBox box in DocumentSelection.GetSelectedBoxesInRange<AnnotationMarkerLayoutBox>(range))
                {
                    AnnotationMarkerBase marker = box.AssociatedAnnotationMarker;
                    AnnotationRangeStart rangeStart = marker as AnnotationRangeStart;
                    // An end marker is resolved to its start, so both markers of one annotation
                    // are checked against the same key.
                    if (rangeStart == null && marker is AnnotationRangeEnd)
                    {
                        rangeStart = ((AnnotationRangeEnd)marker).Start;
                    }
                    if (rangeStart != null)
                    {
                        // A marker at the current start is simply skipped. If the next inline is
                        // that annotation's own end marker, as with an empty annotation, it is
                        // skipped as well.
                        if (startPosition.GetCurrentInlineBox() == box)
                        {
                            startPosition.MoveToNext();
                            if (startPosition.GetCurrentInline() == rangeStart.End)
                            {
                                startPosition.MoveToNext();
                            }
                        }
                        else if (!rangesToDelete.Contains(rangeStart))
                        {
                            // The part before the marker ends at offset 0 of the marker box and is
                            // added only when it is non-empty. Scanning resumes at a fresh
                            // position one step after the marker.
                            DocumentPosition normalizedStart = new DocumentPosition(startPosition, true);
                            DocumentPosition normalizedEnd = new DocumentPosition(startPosition, true);
                            normalizedEnd.MoveToInline(box, 0);
                            if (normalizedStart < normalizedEnd)
                            {
                                SelectionRange newRange = SelectionRange.CreateRangePart(normalizedStart, normalizedEnd, range);
                                result.AddSelectionRange(newRange);
                            }
                            startPosition = new DocumentPosition(normalizedEnd);
                            startPosition.MoveToNext();
                        }
                    }
                }

                // The tail after the last split point, up to the range's end, is added when it is
                // non-empty, so a range without kept markers comes back as a single part.
                DocumentPosition normalizedStartPosition = new DocumentPosition(startPosition, true);
                DocumentPosition normalizedEndPosition = new DocumentPosition(range.EndPosition, true);

                if (normalizedStartPosition < normalizedEndPosition)
                {
                    SelectionRange newRange = SelectionRange.CreateRangePart(normalizedStartPosition, normalizedEndPosition, range);
                    result.AddSelectionRange(newRange);
                }
            }

            return result;
        }

        #endregion
    }
}
