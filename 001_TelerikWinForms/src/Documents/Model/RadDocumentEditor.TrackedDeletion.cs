/*
 * Track-changes deletion and the editor's insert operations. A selection is split around
 * annotation ranges that are only partly selected. Deleted content is then marked with delete
 * revision ranges, except text that is itself a tracked insertion, which is removed outright.
 * Existing delete revisions are merged with the new one when their revision info allows it.
 * DeleteRangeWithTrackChanges runs in a fixed order: expand the range, fix the end, expand again,
 * walk the markers from last to first, then fix the start. The public Insert methods wrap their
 * content as text, a fragment or an inline and pass it to the internal insert routines, at the
 * caret or at a given position.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Annotations.Revisions;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Code;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    public partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler
    {
        /// <summary>
        /// Cuts each selection range into pieces so annotation markers are left out of the
        /// deletion. The dictionary decides how each marker is handled. A marker of an annotation
        /// that is not a key gets its own split: the piece before it is emitted and scanning
        /// resumes after it. A marker that sits exactly at the scan position is stepped over,
        /// unless it belongs to a revision range or its key maps to false. A marker whose key is
        /// present is otherwise kept inside the piece. Revision range markers are never split
        /// around.
        /// </summary>
        private SelectionRangeCollection SplitSelectionRangesDependingOnAnnotationRangesTrackChanges(SelectionRangeCollection selectionRanges, Dictionary<AnnotationRangeStart, bool> annotationRangesToSplitBy)
        {
            var splittedSelectionRanges = new SelectionRangeCollection();
            DocumentPosition start = null;
            DocumentPosition end = null;

            foreach (var range in selectionRanges)
            {
                // Scan cursor. It only moves forward, past markers that are skipped or split
                // around, so each emitted piece begins where the previous one stopped.
                var position = range.StartPosition;
                foreach (AnnotationMarkerLayoutBox annotationMarkerLayoutBox in range.GetSelectedBoxesInRange<AnnotationMarkerLayoutBox>())
                {
                    var annotationMarker = annotationMarkerLayoutBox.AssociatedAnnotationMarker;
                    // A range end marker is resolved to its start marker, because the dictionary
                    // is keyed by starts. Markers of other kinds give null and are ignored.
                    var annotationRange = annotationMarker as AnnotationRangeStart ?? (annotationMarker is AnnotationRangeEnd ? ((AnnotationRangeEnd)annotationMarker).Start : null);
                    if (annotationRange != null)
                    {
                        if (position.GetCurrentInlineBox() == annotationMarkerLayoutBox)
                        {
                            var splitByTrackChanges = !(annotationRange is RevisionRangeStart) &&
                                                      (!annotationRangesToSplitBy.ContainsKey(annotationRange) || annotationRangesToSplitBy[annotationRange]);
                            if (splitByTrackChanges)
                            {
                                position.MoveToNext();
                                // When the start marker is followed directly by its own end
                                // marker, both are skipped, so an empty annotation never opens a
                                // zero-length piece.
                                if (position.GetCurrentInline() == annotationRange.End) // skip empty annotation range
                                {
                                    position.MoveToNext();
                                }
                            }
                        }
                        else if (!(annotationRange is RevisionRangeStart) && !annotationRangesToSplitBy.Keys.Contains(annotationRange))
                        {
                            // Piece from the cursor up to this marker. It is added only when
                            // non-empty, so two adjacent markers produce no empty range.
                            start = new DocumentPosition(position, true);
                            end = new DocumentPosition(position, true);
                            end.MoveToInline(annotationMarkerLayoutBox, 0);

                            if (start < end)
                            {
                                var range1 = SelectionRange.CreateRangePart(start, end, range);
                                splittedSelectionRanges.AddSelectionRange(range1);
                            }

                            position = new DocumentPosition(end);
                            position.MoveToNext();
                        }
                    }
                }

                start = new DocumentPosition(position, true);
                end = new DocumentPosition(range.EndPosition, true);

                // A zero-length remainder is still kept when the range selects the last paragraph
                // symbol, so the paragraph mark can still be deleted.
                if (start < end || (start == end && range.IsLastParagraphSymbolSelected))
                {
                    var selectionRange = SelectionRange.CreateRangePart(start, end, range);
                    splittedSelectionRanges.AddSelectionRange(selectionRange);
                }
            }

            return splittedSelectionRanges;
        }

        /// <summary>
        /// Returns every annotation whose start and end markers both fall inside the same selection
        /// range, plus every annotation that has a marker set to RemoveAnnotation on delete. Starts
        /// are tracked per range, so a start in one range and an end in another do not pair up. For
        /// example, markers Start(A), End(A), End(B) in one range give {A}. B is added only if its
        /// own delete behavior is RemoveAnnotation.
        /// </summary>
        private static HashSet<AnnotationRangeStart> GetAnnotationRangesToDeleteAndSplitBy(SelectionRangeCollection selectionRanges)
        {
            var result = new HashSet<AnnotationRangeStart>();
            foreach (var selectionRange in selectionRanges)
            {
                var starts = new HashSet<AnnotationRangeStart>();
                foreach (AnnotationMarkerLayoutBox annotationMarkerLayoutBox in selectionRange.GetSelectedBoxesInRange<AnnotationMarkerLayoutBox>())
                {
                    var annotationMarker = annotationMarkerLayoutBox.AssociatedAnnotationMarker;

                    var start = annotationMarker as AnnotationRangeStart;
                    var end = annotationMarker as AnnotationRangeEnd;
                    if (start != null)
                    {
                        starts.Add(start);
                    }
                    if (end != null && starts.Contains(end.Start))
                    {
                        result.Add(end.Start);
                        // Removing the start after pairing means a second end marker of the same
                        // annotation in this range cannot add it again through the pairing branch.
                        starts.Remove(end.Start);
                    }
                    if (annotationMarker.DeleteSelectedBehavior == AnnotationMarkerDeleteBehavior.RemoveAnnotation)
                    {
                        var annotationStart = start ?? (end != null ? end.Start : null);
                        if (annotationStart != null)
                        {
                            result.Add(annotationStart);
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Same pairing rules as the untracked version, but revision ranges are excluded. The value
        /// for each annotation records whether its marker lies inside an insert revision range.
        /// True wins over false: a later false never overwrites an earlier true, and a later true
        /// replaces a false. The result has the dictionary shape that
        /// SplitSelectionRangesDependingOnAnnotationRangesTrackChanges takes.
        /// </summary>
        private static Dictionary<AnnotationRangeStart, bool> GetAnnotationRangesToSplitByAndDeleteTrackChanges(RadDocument document, SelectionRangeCollection selectionRanges)
        {
            var result = new Dictionary<AnnotationRangeStart, bool>();

            foreach (var selectionRange in selectionRanges)
            {
                var starts = new HashSet<AnnotationRangeStart>();
                foreach (AnnotationMarkerLayoutBox annotationMarkerLayoutBox in selectionRange.GetSelectedBoxesInRange<AnnotationMarkerLayoutBox>())
                {
                    var annotationMarker = annotationMarkerLayoutBox.AssociatedAnnotationMarker;

                    var start = annotationMarker as AnnotationRangeStart;
                    var end = annotationMarker as AnnotationRangeEnd;

                    if (start != null && !(start is RevisionRangeStart))
                    {
                        starts.Add(start);
                    }

                    if (end != null && !(end is RevisionRangeEnd) && starts.Contains(end.Start))
                    {
                        // Checked on the end marker. A pair whose end lies inside a tracked
                        // insertion is flagged true.
                        var isTrackedRange = document.IsInAnnotationRange<InsertRangeStart>(end, false);
                        if (isTrackedRange || !result.ContainsKey(end.Start))
                        {
                            result[end.Start] = isTrackedRange;
                        }
                        starts.Remove(end.Start);
                    }

                    if (annotationMarker.DeleteSelectedBehavior == AnnotationMarkerDeleteBehavior.RemoveAnnotation)
                    {
                        var annotationStart = start ?? (end != null ? end.Start : null);
                        if (annotationStart != null && !(annotationStart is RevisionRangeStart))
                        {
                            // For RemoveAnnotation markers the check uses the marker itself, which
                            // may be either the start or the end.
                            var isTrackedRange = document.IsInAnnotationRange<InsertRangeStart>(annotationMarker, false);
                            if (isTrackedRange || !result.ContainsKey(annotationStart))
                            {
                                result[annotationStart] = isTrackedRange;
                            }
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Turns one range into a tracked deletion. The final start and end positions are working
        /// copies that the fix-up steps move. Text that was itself a tracked insertion is deleted
        /// outright. Existing delete revisions are either merged into the new revision or left in
        /// place as separate ranges. If FixEndRangeIntersections returns false, it has already
        /// handled the whole range and nothing else runs.
        /// </summary>
        private void DeleteRangeWithTrackChanges(SelectionRange selectionRange, RevisionInfo revisionInfo)
        {
            this.ExpandSelectionRange(selectionRange);
            var finalDeleteRangeStart = new DocumentPosition(selectionRange.StartPosition, true);
            var finalDeleteRangeEnd = new DocumentPosition(selectionRange.EndPosition, true);

            bool fixExecuted = FixEndRangeIntersections(selectionRange, finalDeleteRangeEnd, revisionInfo);
            // Expanded again, because the end fix can change the document around the range
            // boundaries.
            ExpandSelectionRange(selectionRange);

            if (fixExecuted)
            {
                // Markers are walked from last to first. Each non-mergeable delete range therefore
                // trims finalDeleteRangeEnd back to its own start before the markers before it are
                // handled.
                foreach (var annotationMarkerLayoutBox in selectionRange.GetSelectedBoxesInRange<AnnotationMarkerLayoutBox>().Reverse())
                {
                    var annotationMarker = annotationMarkerLayoutBox.AssociatedAnnotationMarker;
                    if (annotationMarker is InsertRangeStart)
                    {
                        // Span from the insert start marker to just past its end marker. It is
                        // removed only when the whole insertion lies inside the selection.
                        var insertRevisionRange = CreateRangeFormAnnotationEnd((InsertRangeStart)annotationMarker);
                        if (insertRevisionRange.EndPosition <= selectionRange.EndPosition)
                        {
                            var context = new DeleteRangeCommandContext(Document, insertRevisionRange);
                            // Both starts are moved past the insertion before it is deleted, so
                            // they are not left pointing into removed content.
                            if (finalDeleteRangeStart == insertRevisionRange.StartPosition)
                            {
                                finalDeleteRangeStart.MoveToPosition(insertRevisionRange.EndPosition);
                            }
                            if (selectionRange.StartPosition == insertRevisionRange.StartPosition)
                            {
                                selectionRange.StartPosition.MoveToPosition(insertRevisionRange.EndPosition);
                            }
                            DocumentCommands.DeleteRange.Execute(context);
                        }
                    }
                    else if (annotationMarker is DeleteRangeStart)
                    {
                        var rangeStart = (DeleteRangeStart)annotationMarker;

                        var revisionRangeEndPosition = new DocumentPosition(Document);
                        revisionRangeEndPosition.MoveToInline(rangeStart.End);
                        revisionRangeEndPosition.MoveToNext();
                        // Only existing delete ranges that end inside the selection are handled
                        // here. A delete range that runs past the selection end was already
                        // handled by FixEndRangeIntersections.
                        if (revisionRangeEndPosition <= selectionRange.EndPosition)
                        {
                            // Revision infos that can merge: the old delete range markers are
                            // removed and the new range covers their content. Starts sitting on
                            // the removed marker are advanced first.
                            if (RevisionInfo.ShouldMerge(revisionInfo, rangeStart.RevisionInfo))
                            {
                                var context = new DeleteRevisionRangeCommandContext(Document, rangeStart);
                                if (finalDeleteRangeStart.GetCurrentInline() == rangeStart)
                                {
                                    finalDeleteRangeStart.MoveToNext();
                                }
                                if (selectionRange.StartPosition.GetCurrentInline() == rangeStart)
                                {
                                    selectionRange.StartPosition.MoveToNext();
                                }
                                DocumentCommands.DeleteDeleteRevisionRange.Execute(context);
                            }
                            else
                            {
                                // Revision infos that cannot merge: only the stretch from after
                                // the existing delete range to the current end is marked deleted.
                                // The end is then pulled back to that range's start, so the next
                                // segment ends there.
                                var insertRangeStart = new DocumentPosition(revisionRangeEndPosition, true);
                                var insertRangeEnd = new DocumentPosition(finalDeleteRangeEnd, true);
                                if (insertRangeStart < insertRangeEnd)
                                {
                                    var context = new InsertRevisionRangeCommandContext(Document, insertRangeStart, insertRangeEnd, revisionInfo);
                                    DocumentCommands.InsertDeleteRevisionRange.Execute(context);
                                }

                                finalDeleteRangeEnd.MoveToInline(rangeStart);
                            }
                        }
                    }
                }

                FixStartRangeIntersections(selectionRange, finalDeleteRangeStart, revisionInfo);

                // Boundaries that land on a position marker are moved inward, off the marker.
                if (finalDeleteRangeStart.GetCurrentInline() is PositionMarker)
                {
                    finalDeleteRangeStart.MoveToNext();
                }
                if (finalDeleteRangeEnd.GetCurrentInline() is PositionMarker)
                {
                    finalDeleteRangeEnd.MoveToPrevious();
                }

                if (finalDeleteRangeStart <= finalDeleteRangeEnd)
                {
                    bool delteEndOfParagraph = false;
                    bool isStartAtParagraphEnd = false;
                    bool isEndAtParagraphStart = false;
                    using (var endOfRangeEndPosition = new DocumentPosition(finalDeleteRangeStart, false))
                    {
                        endOfRangeEndPosition.MoveToPrevious();
                        // Checked on the position just before the start. Both checks use
                        // IsAtParagraphEnd.
                        isStartAtParagraphEnd = DocumentPosition.IsAtParagraphEnd(endOfRangeEndPosition);
                        isEndAtParagraphStart = DocumentPosition.IsAtParagraphEnd(finalDeleteRangeEnd);

                        // The paragraph mark counts as deleted only when the selection includes
                        // the last paragraph symbol and both boundaries sit at a paragraph end.
                        if (selectionRange.IsLastParagraphSymbolSelected && isStartAtParagraphEnd && isEndAtParagraphStart)
                        {
                            delteEndOfParagraph = true;
                        }
                    }

                    // Strictly less than. When start equals end, no delete revision range is
                    // inserted, but the paragraph mark may still be marked deleted below.
                    if (finalDeleteRangeStart < finalDeleteRangeEnd)
                    {
                        var context = new InsertRevisionRangeCommandContext(Document, finalDeleteRangeStart, finalDeleteRangeEnd, revisionInfo);
                        DocumentCommands.InsertDeleteRevisionRange.Execute(context);
                    }

                    if (delteEndOfParagraph)
                    {
                        var parToChange = finalDeleteRangeEnd.GetCurrentParagraphBox().AssociatedParagraph;
                        // The paragraph mark is tracked as deleted through the paragraph's
                        // revision info, marked IsDeleted, rather than through an inline range.
                        var parRevisionInfo = new DocumentElementRevisionInfo(revisionInfo) { IsDeleted = true };
                        var context = new ChangeDocumentElementRevisionInfoCommandContext<Paragraph>(Document, parToChange, parRevisionInfo);
                        DocumentCommands.ChangeParagraphRevisionInfo.Execute(context);
                    }
                }
            }
        }

        /// <summary>
        /// Adjusts the final start when the selection begins inside an existing revision range.
        /// Inside a delete range, the start moves to that range's start marker. If the revision
        /// infos merge, it then steps past the marker and the old range markers are removed. If
        /// they do not merge, it steps past the old range's end marker. Inside an insert range, the
        /// inserted text from the selection start to that range's end marker is deleted outright,
        /// and the final start moves past the end marker. A delete range is checked before an
        /// insert range.
        /// </summary>
        private void FixStartRangeIntersections(SelectionRange selectionRange, DocumentPosition finalDeleteRangeStart, RevisionInfo revisionInfo)
        {
            var startInline = selectionRange.StartPosition.GetCurrentInline();
            var deleteStart = this.Document.GetCurrentRevisionRangeInBlockContainer<DeleteRangeStart>(startInline, true);
            var insertStart = this.Document.GetCurrentRevisionRangeInBlockContainer<InsertRangeStart>(startInline, true);

            if (deleteStart != null)
            {
                finalDeleteRangeStart.MoveToInline(deleteStart);

                if (RevisionInfo.ShouldMerge(revisionInfo, deleteStart.RevisionInfo))
                {
                    finalDeleteRangeStart.MoveToNext();
                    var context = new DeleteRevisionRangeCommandContext(this.Document, deleteStart);
                    DocumentCommands.DeleteDeleteRevisionRange.Execute(context);
                }
                else
                {
                    finalDeleteRangeStart.MoveToInline(deleteStart.End);
                    finalDeleteRangeStart.MoveToNext();
                }
            }
            else if (insertStart != null && insertStart != startInline)
            {
                var insertRangeEnd = (InsertRangeEnd)insertStart.End;
                var startPosition = new DocumentPosition(selectionRange.StartPosition);
                var endPosition = new DocumentPosition(this.Document);
                endPosition.MoveToInline(insertRangeEnd);
                var range = new SelectionRange
                {
                    StartPosition = startPosition,
                    EndPosition = endPosition
                };

                if (range.StartPosition < range.EndPosition)
                {
                    var context = new DeleteRangeCommandContext(this.Document, range);
                    DocumentCommands.DeleteRange.Execute(context);
                }

                finalDeleteRangeStart.MoveToPosition(endPosition);
                finalDeleteRangeStart.MoveToNext();
            }
        }

        /// <summary>
        /// Adjusts the final end when the selection ends inside an existing revision range. Returns
        /// false when the whole request has already been handled, or needs no further work. That
        /// happens when the selection lies entirely inside one delete range, or entirely inside a
        /// tracked insertion, which is then deleted outright. Returns true when the caller should
        /// continue. In that case finalDeleteRangeEnd stops at the start marker of the revision
        /// range or, for a mergeable delete range, just past its end marker.
        /// </summary>
        private bool FixEndRangeIntersections(SelectionRange selectionRange, DocumentPosition finalDeleteRangeEnd,
            RevisionInfo revisionInfo)
        {
            Inline endInline = selectionRange.EndPosition.GetCurrentInline();
            var deleteAnnotation = this.Document.GetCurrentRevisionRangeInBlockContainer<DeleteRangeStart>(endInline, true);
            var insertAnnotation = this.Document.GetCurrentRevisionRangeInBlockContainer<InsertRangeStart>(endInline, true);

            if (deleteAnnotation != null)
            {
                finalDeleteRangeEnd.MoveToInline(deleteAnnotation);
                var deleteStartPosition = new DocumentPosition(this.Document);
                deleteStartPosition.MoveToInline(deleteAnnotation);
                // The enclosing delete range starts at or before the selection start, so the
                // selection is already deleted text and no new revision is needed.
                if (deleteStartPosition <= selectionRange.StartPosition)
                {
                    return false;
                }

                if (RevisionInfo.ShouldMerge(revisionInfo, deleteAnnotation.RevisionInfo))
                {
                    // The end is extended to just past the old range's end marker, and the old
                    // markers are removed, so the new revision swallows the old one.
                    finalDeleteRangeEnd.MoveToInline(deleteAnnotation.End);
                    finalDeleteRangeEnd.MoveToNext();
                    var context = new DeleteRevisionRangeCommandContext(Document, deleteAnnotation);
                    DocumentCommands.DeleteDeleteRevisionRange.Execute(context);
                }
                else
                {
                    finalDeleteRangeEnd.MoveToInline(deleteAnnotation);
                }
            }
            else if (insertAnnotation != null)
            {
                var originalEndRangeEndPosition = new DocumentPosition(finalDeleteRangeEnd, true);
                originalEndRangeEndPosition.MoveToInline(insertAnnotation);

                // The selection lies entirely inside a tracked insertion that began earlier, so
                // the whole selection is deleted outright.
                if (originalEndRangeEndPosition < selectionRange.StartPosition)
                {
                    var origianlRangeDeleteContext = new DeleteRangeCommandContext(Document, selectionRange);
                    DocumentCommands.DeleteRange.Execute(origianlRangeDeleteContext);
                    return false;
                }

                // The selection starts exactly on the insert start marker. A copy of the range
                // begins one step later, so the marker is kept while the inserted text is deleted.
                if (originalEndRangeEndPosition == selectionRange.StartPosition)
                {
                    var incrementedStartRangePosition = selectionRange.CreateCopy();
                    incrementedStartRangePosition.StartPosition.MoveToNext();

                    var context = new DeleteRangeCommandContext(Document, incrementedStartRangePosition);
                    DocumentCommands.DeleteRange.Execute(context);
                    return false;
                }

                // From just after the insert start marker to the selection end is inserted text,
                // so it is deleted outright.
                var insertRangeStart = new DocumentPosition(this.Document);
                insertRangeStart.MoveToInline(insertAnnotation);
                insertRangeStart.MoveToNext();
                var insertRangeEnd = new DocumentPosition(selectionRange.EndPosition);

                if (insertRangeStart < insertRangeEnd)
                {
                    var insertRange = new SelectionRange
                    {
                        StartPosition = insertRangeStart,
                        EndPosition = insertRangeEnd
                    };

                    var context = new DeleteRangeCommandContext(Document, insertRange);
                    DocumentCommands.DeleteRange.Execute(context);
                }

                finalDeleteRangeEnd.MoveToInline(insertAnnotation);
            }

            return true;
        }

        /// <summary>
        /// Widens the range by one step on each side in specific cases. The start moves back over a
        /// directly preceding delete range end marker, but only when the start is at offset 0 in
        /// its span. The end moves past an insert range end marker. Both cases let range checks see
        /// the whole adjacent revision range.
        /// </summary>
        private void ExpandSelectionRange(SelectionRange range)
        {
            if (range.StartPosition.GetCurrentPositionInSpan() == 0)
            {
                var lastBox = range.StartPosition.GetPreviousInlineBox() as AnnotationMarkerLayoutBox;
                if (lastBox != null && lastBox.AssociatedInline is DeleteRangeEnd)
                {
                    range.StartPosition.MoveToPrevious();
                }
            }

            if (range.EndPosition.GetCurrentInline() is InsertRangeEnd)
            {
                range.EndPosition.MoveToNext();
            }
        }

        /// <summary>
        /// Range from the start marker to just after its end marker, so both markers are included.
        /// </summary>
        private SelectionRange CreateRangeFormAnnotationEnd(RevisionRangeStart startRange)
        {
            var revisionRangeStart = new DocumentPosition(Document.DocumentLayoutBox, true);
            revisionRangeStart.MoveToInline(startRange);

            var revisionRangeEnd = new DocumentPosition(Document.DocumentLayoutBox, true);
            revisionRangeEnd.MoveToInline(startRange.End);
            revisionRangeEnd.MoveToNext();

            var revisionRange = new SelectionRange
            {
                StartPosition = revisionRangeStart,
                EndPosition = revisionRangeEnd
            };

            return revisionRange;
        }

        /// <summary>
        /// Selects from the last non-marker position before the caret to one step after it. It
        /// steps back over any run of annotation markers and stops at the first non-marker or when
        /// it can move back no further.
        /// </summary>
        private void CreateSelectionAroundAnnotationMarker(RadDocument document)
        {
            var caretPosition = new DocumentPosition(document.CaretPosition, true);
            caretPosition.MoveToPrevious();

            while (caretPosition.GetCurrentInline() is AnnotationMarkerBase)
            {
                bool movedToPrevious = caretPosition.MoveToPrevious();
                if (!movedToPrevious)
                {
                    break;
                }
            }

            var endCaretPosition = new DocumentPosition(document.CaretPosition, true);
            endCaretPosition.MoveToNext();

            this.CreateSelectionRespectingTableCellEnd(document.Selection, caretPosition, endCaretPosition);
        }

        /// <summary>
        /// Checks the position just before the end. If it is at a table cell end, the whole cell is
        /// selected instead of the text range.
        /// </summary>
        private void CreateSelectionRespectingTableCellEnd(DocumentSelection selection, DocumentPosition startPosition,
            DocumentPosition endPosition)
        {
            var cellEndCheckPosition = new DocumentPosition(endPosition);
            cellEndCheckPosition.MoveToPrevious();
            if (DocumentPosition.IsAtCellEnd(cellEndCheckPosition))
            {
                selection.AddTableCellToSelection(cellEndCheckPosition.GetCurrentTableCellBox().AssociatedTableCell);
            }
            else
            {
                selection.SetSelectionStart(startPosition);
                selection.AddSelectionEnd(endPosition);
            }
        }

        public void InsertFragment(DocumentFragment documentFragment)
        {
            // Inserts at the current caret position.
            this.InsertFragment(documentFragment, CaretPosition);
        }

        public void InsertFragment(DocumentFragment documentFragment, DocumentPosition documentPosition)
        {
            Guard.ThrowExceptionIfNull(documentPosition, "documentPosition");
            Guard.ThrowExceptionIfNull(documentFragment, "documentFragment");

            // The document is measured and arranged first, so the layout that the positions and
            // boxes rely on is current.
            this.Document.EnsureDocumentMeasuredAndArranged();

            this.InsertFragmentInternal(documentFragment, documentPosition);
        }

        public bool Insert(string text)
        {
            // The text takes the current span style.
            var currentSpanStyle = this.document.GetCurrentSpanStyle();
            return this.InsertTextInternal(text, currentSpanStyle);
        }

        public void InsertImage(Stream imageStream, string extension)
        {
            DocumentFragment imageFragment = new DocumentFragment();
            // The image is given Size.Empty and inserted at the caret as a one-inline fragment.
            ImageInline imageInline = new ImageInline(imageStream, Size.Empty, extension);
            imageFragment.Add(imageInline);
            this.InsertFragmentInternal(imageFragment);
        }

        public void InsertInline(Inline inline)
        {
            this.InsertInline(inline, this.CaretPosition);
        }

        public void InsertInline(Inline inline, DocumentPosition documentPosition)
        {
            Guard.ThrowExceptionIfNull(documentPosition, "documentPosition");
            Guard.ThrowExceptionIfNull(inline, "inline");

            // The inline is wrapped in a one-item fragment, so it goes through the same insert
            // path as fragments.
            DocumentFragment fragment = new DocumentFragment();
            fragment.Add(inline);
            this.InsertFragmentInternal(fragment, documentPosition);
        }

        public void InsertParagraph()
        {
            // A paragraph is inserted as the text "\r\n" through Insert.
            Insert("\r\n");
        }

        public void InsertLine(string text)
        {
            // One undo group, so a single undo removes both the text and the new paragraph.
            using (UndoGroupScope group = new UndoGroupScope(this.Document, GetInsertTextDisplayText(text)))
            {
                Insert(text);
                InsertParagraph();
            }
        }

        public void InsertLineBreak()
        {
            this.InsertInline(new Break(BreakType.LineBreak));
        }

        public void InsertPageBreak()
        {
            // Inside a table, a new paragraph is inserted instead of a page break.
            if (!this.CaretPosition.IsPositionInsideTable)
            {
                this.InsertInline(new Break(BreakType.PageBreak));
            }
            else
            {
                this.InsertParagraph();
            }
        }

        public void InsertSectionBreak()
        {
            this.InsertSectionBreak(SectionBreakType.NextPage);
        }

        public void InsertSectionBreak(SectionBreakType sectionBreakType)
        {
            // Uses the current span style, like Insert.
            this.InsertSectionBreak(sectionBreakType, this.Document.GetCurrentSpanStyle());
        }

        public void InsertCodeBlock(string code, CodeFormattingSettings settings)
        {
            this.Document.EnsureDocumentMeasuredAndArranged();
            // Without editing permission the method returns without a change.
            if (!this.permissionChecker.HasEditingPermissions(true))
            {
                return;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_InsertCodeBlockCommand_Name")))
            {
                // When the caret is inside a fixed-structure table, the code block starting at
                // that table's first code annotation start is deleted first, so the new block
                // replaces it.
                if (this.Document.CaretPosition.IsPositionInsideTable)
                {
                    TableLayoutBox tableBox = this.Document.CaretPosition.GetCurrentTableBox();
                    if (tableBox != null && tableBox.AssociatedTable != null && tableBox.AssociatedTable.HasFixedStructure)
                    {
                        CodeAnnotationRangeStart codeRangeStart = tableBox.AssociatedTable.EnumerateChildrenOfType<CodeAnnotationRangeStart>().FirstOrDefault();
                        this.DeleteCodeBlock(codeRangeStart);
                    }
                }

                DocumentFragment fragment = this.Document.CodeFormatter.GetFormattedFragment(code, settings);
                this.Document.FixStyleDefinitions(fragment);
                // The list id mapping is live only while this block's list styles and paragraphs
                // are being fixed. It is reset to null after the table is inserted.
                this.Document.ListManager.UsedDocumentListIdToNewDocumentListIds = new Dictionary<int, int>();
                this.Document.FixListStyles(fragment);
                Table table = fragment.DocumentElementsList.Where(item => item is Table).First() as Table;
                // The first table of the formatted fragment is deep-copied, and the copy's
                // paragraphs are fixed and inserted.
                Table tableCopy = table.CreateDeepCopy() as Table;

                foreach (var par in tableCopy.EnumerateChildrenOfType<Paragraph>())
                {
                    this.Document.FixListForParagraph(par);
                }

                this.InsertTable(tableCopy);
                this.Document.ListManager.UsedDocumentListIdToNewDocumentListIds = null;
            }
        }

        internal bool InsertSectionBreak(SectionBreakType type, Span currentSpanStyle)
        {
            // Returns false without changes when a section break cannot go at the caret, when the
            // editor does not accept returns, or when editing is not permitted.
            if (!CommandHelper.CanExecuteInsertSectionBreak(this.Document.CaretPosition) || !this.AcceptsReturn || !this.permissionChecker.HasEditingPermissions(true))
            {
                return false;
            }

            using (UndoGroupScope group = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_InsertSectionBreak_Name")))
            {
                this.ExecuteCommandsBeforeInsert();

                DocumentPosition documentPositionBeforeInsert = new DocumentPosition(this.Document.CaretPosition);
                // The pre-insert position is anchored to its box index and restored after the
                // command, so it stays valid after the insert and can be passed with the new caret
                // to the after-insert commands.
                documentPositionBeforeInsert.AnchorToCurrentBoxIndex();

                // Only the span's local properties are passed as the style.
                InsertSectionBreakCommandContext context = new InsertSectionBreakCommandContext(Document, type, currentSpanStyle.ExtractStyleFromLocalProperties());
                DocumentCommands.InsertSectionBreak.Execute(context);

                documentPositionBeforeInsert.RestorePositionFromBoxIndex();
                DocumentPosition documentPositionAfterInsert = new DocumentPosition(this.Document.CaretPosition);
                this.ExecuteCommandsAfterInsert(documentPositionBeforeInsert, documentPositionAfterInsert);

                return true;
            }
        }

        private bool InsertFragmentInternal(DocumentFragment fragment)
        {
            // Inserts at the current caret position.
            return this.InsertFragmentInternal(fragment, this.CaretPosition);
        }
    }
}
