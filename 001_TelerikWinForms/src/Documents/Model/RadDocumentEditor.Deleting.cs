/*
 * Implements the editor's deletion keystrokes, table and code-block removal, annotation range
 * insert/split/delete, and helpers for revision ranges. The public Delete checks permissions and
 * document bounds, then either deletes a non-empty selection or turns a single backspace/delete
 * step into a one-range selection. It routes that selection through a track-changes path or a
 * plain path. Before deleting, both paths let floating blocks, annotation markers and field
 * markers redirect the keystroke by moving the caret or selecting something instead. The public
 * edits run their commands inside an UndoGroupScope, and the delete paths save position and
 * selection both before and after the change.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Annotations;
using Telerik.WinForms.Documents.Commands.Annotations.Revisions;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Gets a class to perform modification of a rad document.
    /// </summary>
    public partial class RadDocumentEditor : IDocumentEditor, ITextInputCommandsHandler
    {
        /// <summary>
        /// Only a paragraph already marked as deleted has its revision info cleared; any other
        /// paragraph is left untouched. The clearing goes through the ClearParagraphRevisionInfo
        /// command rather than editing the paragraph directly.
        /// </summary>
        void RejectParagraphRevision(Paragraph paragraph)
        {
            if (paragraph.IsDeleted)
            {
                ClearDocumentElementhRevisionInfoCommandContext<Paragraph> context = new ClearDocumentElementhRevisionInfoCommandContext<Paragraph>(this.Document, paragraph);
                DocumentCommands.ClearParagraphRevisionInfo.Execute(context);
            }
        }    

        /// <summary>
        /// Removes each delete revision range with its own command, in enumeration order. For the
        /// last range only, it also clears the revision info of the paragraph the range ends in,
        /// when the range ends exactly at that paragraph's end.
        /// </summary>
        void ExecuteRemoveDeleteRangesInScope(IEnumerable<DeleteRangeStart> deleteRangesToRemove)
        {
            foreach (DeleteRangeStart deleteRange in deleteRangesToRemove)
            {
                DocumentPosition endPosition = null;
                // The object casts force a reference comparison, so the last range is matched by
                // identity and not by any overridden equality.
                if ((object)deleteRange == (object)deleteRangesToRemove.Last())
                {
                    // The end position must be computed before the range is removed, because it is
                    // located through the range end marker's layout box.
                    endPosition = new DocumentPosition(this.Document, true);
                    // Places the position at offset 0 of the end marker's last layout box, then
                    // steps one position forward, past the marker.
                    endPosition.MoveToInline((InlineLayoutBox)deleteRange.End.LastLayoutBox, 0);
                    endPosition.MoveToNext();
                }
                DocumentCommands.DeleteDeleteRevisionRange.Execute(new DeleteRevisionRangeCommandContext(this.Document, deleteRange));
                // The check runs after the command has run, against the position captured
                // beforehand; endPosition is non-null only on the last iteration.
                if (endPosition != null && DocumentPosition.IsAtParagraphEnd(endPosition))
                {
                    Paragraph lastParagraph = endPosition.GetCurrentParagraphBox().AssociatedParagraph;
                    // The clear command runs only when the paragraph actually carries revisions.
                    if (lastParagraph.HasRevisions)
                    {
                        ClearDocumentElementhRevisionInfoCommandContext<Paragraph> contextParagraph = new ClearDocumentElementhRevisionInfoCommandContext<Paragraph>(this.Document, lastParagraph);
                        DocumentCommands.ClearParagraphRevisionInfo.Execute(contextParagraph);
                    }
                }
            }
        }

        /// <summary>
        /// Removes every insert revision range through DeleteInsertRevisionRange, one command per
        /// range in enumeration order.
        /// </summary>
        void ExecuteRemoveInsertRangesInScope(IEnumerable<InsertRangeStart> insertRangesToRemove)
        {
            foreach (InsertRangeStart insertRange in insertRangesToRemove)
            {
                DocumentCommands.DeleteInsertRevisionRange.Execute(new DeleteRevisionRangeCommandContext(this.Document, insertRange));
            }
        }

        /// <summary>
        /// Yields every row of each table that the revision range touches. It builds a temporary
        /// selection over the annotation range, leaving the user's selection alone, and flattens
        /// its ranges into sub-ranges. It keeps those owned by a Table whose DeepestRange is set,
        /// then expands each table into its rows. The LINQ query is deferred, so it runs when the
        /// caller enumerates it. There is no de-duplication: a table that owns several sub-ranges
        /// contributes its rows once per sub-range.
        /// </summary>
        IEnumerable<TableRow> GetTableRowsInRange(RevisionRangeStart revisionRangeStart)
        {
            DocumentSelection selection = new DocumentSelection(revisionRangeStart.GetRootDocument());
            selection.SelectAnnotationRange(revisionRangeStart);
            var tableRows = from range in selection.Ranges from r in range
                            where r.DeepestRange != null && r.RangeOwner is Table
                            select r.RangeOwner as Table into owner
                            from row in owner.Rows
                            select row;
            return tableRows;
        }

        /// <summary>
        /// Collects the RevisionRangeStart markers of type T found from the given start up to, but
        /// not including, its End marker. It walks inline by inline. The walk begins on
        /// revisionRangeStart itself, so the start is in the result whenever it is a T. For
        /// example, an InsertRangeStart containing one nested InsertRangeStart gives [outer,
        /// nested] when T is InsertRangeStart.
        /// </summary>
        IEnumerable<T> GetNestedRevisionsOfType<T>(RevisionRangeStart revisionRangeStart) where T : RevisionRangeStart
        {
            List<T> revisions = new List<T>();
            RadDocument document = revisionRangeStart.GetRootDocument();
            DocumentPosition position = new DocumentPosition(document);
            position.MoveToInline(revisionRangeStart);
            DocumentPosition endPosition = new DocumentPosition(document);
            endPosition.MoveToInline(revisionRangeStart.End);
            // The strict comparison stops the loop as soon as the position reaches the End marker,
            // so the end itself is never tested.
            while (position < endPosition)
            {
                T revisionRange = position.GetCurrentInline() as T;
                if (revisionRange != null)
                {
                    revisions.Add(revisionRange);
                }
                position.MoveToNextInline();
            }
            return revisions;
        }

        /// <summary>
        /// Inserts annotation range.
        /// </summary>
        /// <param name="rangeStart">>Gets the range start element.</param>
        /// <param name="rangeEnd">Gets the range end element.</param>
        /// <exception cref="ArgumentNullException">The parameter 'rangeStart' is null.</exception>
        /// <exception cref="ArgumentNullException">The parameter 'rangeEnd' is null.</exception>
        public void InsertAnnotationRange(AnnotationRangeStart rangeStart, AnnotationRangeEnd rangeEnd)
        {
            // Start and end come from the current selection, or from the caret when nothing is
            // selected.
            DocumentPosition startPosition = null;
            DocumentPosition endPosition = null;
            this.GetAnnotationStartEndPosition(out startPosition, out endPosition);

            // On missing permission the method returns silently; no undo group is opened and no
            // command runs.
            if (!this.permissionChecker.HasEditingPermissions(false, startPosition, endPosition))
            {
                return;
            }

            // The using block closes the undo group even if the command throws, so the insertion
            // forms one undo step named by the localized command text.
            using (UndoGroupScope scope = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_InsertCustomAnnotationRangeCommand_Name")))
            {
                InsertAnnotationRangeCommandContext context = new InsertAnnotationRangeCommandContext(this.Document, startPosition, endPosition, rangeStart, rangeEnd);
                DocumentCommands.InsertAnnotationRange.Execute(context);
            }
        }

        /// <summary>
        /// Splits an existing annotation range at the current caret position.
        /// </summary>
        /// <param name="rangeStart">The range start element.</param>
        /// <exception cref="ArgumentNullException">Thrown when a required parameter is null.</exception>
        public void SplitAnnotationRange(AnnotationRangeStart rangeStart)
        {
            // Uses the live caret position of the document as the split point.
            this.SplitAnnotationRange(rangeStart, this.Document.CaretPosition);
        }

        /// <summary>
        /// Splits an existing annotation range at the specified position.
        /// </summary>
        /// <param name="rangeStart">The range start element.</param>
        /// <param name="position">The position.</param>
        /// <exception cref="ArgumentNullException">Thrown when a required parameter is null.</exception>
        public void SplitAnnotationRange(AnnotationRangeStart rangeStart, DocumentPosition position)
        {
            // Permission is checked for the annotation range as a whole; when it is denied,
            // nothing is split and the method returns quietly.
            if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(rangeStart, false))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_SplitAnnotationRangeCommand_Name")))
            {
                // The context carries the document, the range start and the split position; the
                // command does the actual split inside the undo group.
                SplitAnnotationRangeCommandContext<AnnotationRangeStart> context = new SplitAnnotationRangeCommandContext<AnnotationRangeStart>(this.Document, rangeStart, position);
                DocumentCommands.SplitAnnotationRange.Execute(context);
            }
        }

        /// <summary>
        /// Deletes the annotation range, including the start, end and any other elements between them.
        /// </summary>
        /// <param name="rangeStart">The annotation range start.</param>
        /// <exception cref="ArgumentNullException">Thrown when a required parameter is null.</exception>
        /// <exception cref="ArgumentException">Thrown when the 'rangeStart' element does not belong to the document.</exception>
        public void DeleteAnnotationRange(AnnotationRangeStart rangeStart)
        {
            // When the range lies outside editable permission, the method returns without deleting
            // anything.
            if (!this.permissionChecker.HasEditingPermissionsForAnnotationRange(rangeStart, false))
            {
                return;
            }

            using (UndoGroupScope scope = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_DeletePermissionRangeCommand_Name")))
            {
                // The command removes the start, the end and everything between them as one
                // undoable group.
                DeleteAnnotationRangeCommandContext context = new DeleteAnnotationRangeCommandContext(this.Document, rangeStart);
                DocumentCommands.DeleteAnnotationRange.Execute(context);
            }
        }

        /// <summary>
        /// With an empty selection both outputs sit at the caret, which gives a zero-length range.
        /// Otherwise it uses the last selection range. When that range is a sub-range, it climbs
        /// exactly one level to its ParentRange, which widens a range inside a table cell to its
        /// enclosing range. New DocumentPosition objects are built, so the caller gets its own
        /// instances rather than the selection's.
        /// </summary>
        void GetAnnotationStartEndPosition(out DocumentPosition startPosition, out DocumentPosition endPosition)
        {
            startPosition = null;
            endPosition = null;
            if (this.Selection.IsEmpty)
            {
                startPosition = new DocumentPosition(this.CaretPosition, true);
                endPosition = new DocumentPosition(this.CaretPosition, true);
            }
            else
            {
                var range = this.Selection.Ranges.Last;
                if (range.ParentRange != null)
                {
                    range = range.ParentRange;
                }
                startPosition = new DocumentPosition(range.StartPosition, true);
                endPosition = new DocumentPosition(range.EndPosition, true);
            }
        }

        /// <summary>
        /// Deletes the previous or next character depending on the deletePrevious parameter.
        /// </summary>
        /// <param name="deletePrevious">A value indicating whether to delete the previous or the next character.</param>
        /// <returns>True if the delete operation is successful; otherwise, false.</returns>
        public bool Delete(bool deletePrevious)
        {
            // Permission is checked with no explicit selection or position passed; a denial
            // returns false before anything changes.
            if (!this.permissionChecker.HasEditingPermissions(true, (DocumentSelection)null, (DocumentPosition)null))
            {
                return false;
            }

            // Backspace into a protected region is refused up front; see CanDeletePrevious.
            if (deletePrevious && !this.CanDeletePrevious())
            {
                return false;
            }

            // The whole delete runs inside a CommandExecutionScope, including the early returns
            // below.
            using (var scope = new CommandExecutionScope(this.Document))
            {
                // A non-empty selection is deleted as a whole whatever the direction; the
                // direction is still passed on to the selection delete.
                if (!this.Document.Selection.IsEmpty)
                {
                    return this.DeleteSelection(deletePrevious);
                }

                // A freshly constructed position is compared before it is moved, so backspace with
                // the caret at that initial position returns false and does nothing.
                DocumentPosition lastDocumentPosition = new DocumentPosition(this.Document);
                if (deletePrevious && this.Document.CaretPosition == lastDocumentPosition)
                {
                    return false;
                }
                // The same object is then moved to the last position, so forward delete at the end
                // of the document returns false too.
                lastDocumentPosition.MoveToLastPositionInDocument();
                if (!deletePrevious && this.Document.CaretPosition == lastDocumentPosition)
                {
                    return false;
                }

                // From here the caret-only case splits on track changes; each branch builds its
                // own one-step selection.
                if (this.IsTrackChangesEnabled)
                {
                    return this.DeleteTrackChanges(deletePrevious);
                }

                return this.DeleteNoTrackChanges(deletePrevious);
            }
        }

        /// <summary>
        /// Deletes the current table.
        /// </summary>
        public void DeleteTable()
        {
            // Works only when the caret is inside a table cell; outside a table the call does
            // nothing.
            TableCellLayoutBox currentCell = this.Document.CaretPosition.GetCurrentTableCellBox();
            if (currentCell != null)
            {
                Table table = currentCell.AssociatedTableCell.Row.Table;
                this.DeleteTable(table);
            }
        }

        /// <summary>
        /// Deletes the specified table.
        /// </summary>
        /// <param name="table">The table.</param>
        public void DeleteTable(Table table)
        {
            // A temporary selection covering the whole table is used just for the permission
            // check; the user's selection is not touched.
            DocumentSelection selection = new DocumentSelection(this.Document);
            selection.AddDocumentElementToSelection(table);

            if (this.permissionChecker.HasEditingPermissions(true, selection, (DocumentPosition)null))
            {
                // A fresh revision info from the document is passed, so a tracked deletion can be
                // attributed.
                this.DeleteTableInternal(table, this.Document.CreateRevisionInfo());
            }
        }

        /// <summary>
        /// Deletes the specified table row.
        /// </summary>
        /// <param name="row">The row to delete.</param>
        /// <exception cref="ArgumentNullException">The parameter 'row' is null reference.</exception>
        public void DeleteTableRow(TableRow row)
        {
            // The row is deleted only when the checker grants editing permission for it; otherwise
            // the call is a silent no-op.
            if (this.permissionChecker.HasEditingPermissionsForTableRow(row, true))
            {
                this.DeleteTableRowInternal(row, this.Document.CreateRevisionInfo());
            }
        }

        /// <summary>
        /// Deletes the specified code annotation.
        /// </summary>
        /// <param name="rangeStart">The range start of the code annotation.</param>
        /// <exception cref="ArgumentNullException">The parameter 'rangeStart' is null reference.</exception>
        public void DeleteCodeBlock(CodeAnnotationRangeStart rangeStart)
        {
            // A null rangeStart throws ArgumentNullException before any undo group is opened.
            Telerik.WinForms.Documents.Utils.Guard.ThrowExceptionIfNull(rangeStart, "rangeStart");

            // The code block is removed by deleting the Table that contains rangeStart, and
            // DeleteTable performs its own permission check. When rangeStart has no Table
            // ancestor, nothing is deleted.
            using (UndoGroupScope scope = new UndoGroupScope(this.Document, this.GetDisplayText("Documents_Commands_DeleteCodeBlockCommand_Name")))
            {
                Table table = rangeStart.GetParentOfType<Table>();
                if (table != null)
                {
                    this.DeleteTable(table);
                }
            }
        }

        /// <summary>
        /// Backspace is blocked only when protection is respected, nothing is selected and the
        /// caret sits at offset 0 of its span. In that case the inline before the caret must lie in
        /// an editable permission range. Every other case returns true, including when there is no
        /// previous inline box at all.
        /// </summary>
        bool CanDeletePrevious()
        {
            if (this.RespectDocumentProtection && this.Document.Selection.IsEmpty && this.Document.CaretPosition.GetCurrentPositionInSpan() == 0)
            {
                InlineLayoutBox previousInlineBox = this.Document.CaretPosition.GetPreviousInlineBox();
                if (previousInlineBox != null)
                {
                    return this.Document.IsInEditablePermissionRange(previousInlineBox.AssociatedInline);
                }
            }
            return true;
        }

        /// <summary>
        /// On backspace at the start of a span, the caret is walked backward over every consecutive
        /// floating block. The character removed next is then the one before that run, not the
        /// floating block. Forward delete and non-empty selections are left alone.
        /// </summary>
        void HandleFloatingBlockOnDeletePrevious(bool deletePrevious)
        {
            if (deletePrevious && this.Selection.IsEmpty && this.CaretPosition.GetCurrentPositionInSpan() == 0)
            {
                InlineLayoutBox previousInlineBox = this.CaretPosition.GetPreviousInlineBox();
                while (previousInlineBox != null && previousInlineBox.AssociatedInline is FloatingBlock)
                {
                    this.CaretPosition.MoveToPrevious();
                    previousInlineBox = this.CaretPosition.GetPreviousInlineBox();
                }
            }
        }

        /// <summary>
        /// Picks the backspace or delete handler. A true result means the keystroke was used up by
        /// marker handling and nothing should be deleted.
        /// </summary>
        bool HandleAnnotationMarkerOnDelete(bool deletePrevious)
        {
            if (deletePrevious)
            {
                return this.HandleAnnotationMarkerOnDeletePrevious();
            }
            else
            {
                return this.HandleAnnotationMarkerOnDeleteNext();
            }
        }

        /// <summary>
        /// Reacts to the BackspaceBehavior of an annotation marker directly before the caret, but
        /// only when nothing is selected and the caret is at a span start. SelectAnnotationMarker
        /// selects around the marker and returns true. SkipAnnotationMarker moves the caret past
        /// the run of skip markers and returns false, so the normal deletion continues from the new
        /// caret. RemoveAnnotation deletes a hyperlink, and any other annotation type falls through
        /// to false.
        /// </summary>
        bool HandleAnnotationMarkerOnDeletePrevious()
        {
            if (this.Selection.IsEmpty && this.CaretPosition.GetCurrentPositionInSpan() == 0)
            {
                InlineLayoutBox previousInlineBox = this.CaretPosition.GetPreviousInlineBox();

                AnnotationMarkerBase annotation = null;
                if (previousInlineBox != null)
                {
                    annotation = previousInlineBox.AssociatedInline as AnnotationMarkerBase;
                }
                if (annotation == null)
                {
                    return false;
                }

                if (annotation.BackspaceBehavior == AnnotationMarkerDeleteBehavior.SelectAnnotationMarker)
                {
                    CreateSelectionAroundAnnotationMarker(this.Document);
                    return true;
                }
                else if (annotation.BackspaceBehavior == AnnotationMarkerDeleteBehavior.SkipAnnotationMarker)
                {
                    // The loop keeps going while each previous marker also wants to be skipped; a
                    // marker with another behavior stops it.
                    while (previousInlineBox != null && previousInlineBox.AssociatedInline is AnnotationMarkerBase &&
                        ((AnnotationMarkerBase)previousInlineBox.AssociatedInline).BackspaceBehavior == AnnotationMarkerDeleteBehavior.SkipAnnotationMarker)
                    {
                        this.CaretPosition.MoveToPrevious();
                        previousInlineBox = this.CaretPosition.GetPreviousInlineBox();
                    }
                }
                else if (annotation.BackspaceBehavior == AnnotationMarkerDeleteBehavior.RemoveAnnotation)
                {
                    AnnotationRangeStart annotationRangeStart = null;
                    bool moveToCurrentPosition = false;
                    annotationRangeStart = annotation as AnnotationRangeStart;
                    // When backspacing over an end marker, the range is resolved through its
                    // Start, and moveToCurrentPosition tells the hyperlink deletion that the caret
                    // was after the range.
                    if (annotationRangeStart == null && annotation is AnnotationRangeEnd)
                    {
                        annotationRangeStart = ((AnnotationRangeEnd)annotation).Start;
                        moveToCurrentPosition = true;
                    }

                    if (annotationRangeStart != null)
                    {
                        HyperlinkRangeStart hyperlinkRangeStart = annotationRangeStart as HyperlinkRangeStart;
                        if (hyperlinkRangeStart != null)
                        {
                            // Only hyperlinks are removed here; other annotation ranges with
                            // RemoveAnnotation fall through and return false.
                            bool result = this.DeleteHyperlinkInternal(hyperlinkRangeStart, moveToCurrentPosition);
                            return result;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Forward-delete counterpart that only handles markers whose DeleteBehavior is
        /// SelectAnnotationMarker. The selection start walks back from one step before the caret
        /// across any run of annotation markers. It stops early if MoveToPrevious fails at the
        /// document start. The end is placed two steps forward of the caret, and the selection is
        /// built so it respects table cell ends.
        /// </summary>
        bool HandleAnnotationMarkerOnDeleteNext()
        {
            if (this.Selection.IsEmpty && this.CaretPosition.GetCurrentPositionInSpan() == 0)
            {
                InlineLayoutBox currentInlineBox = this.CaretPosition.GetCurrentInlineBox();

                AnnotationMarkerBase annotation = null;
                if (currentInlineBox != null)
                {
                    annotation = currentInlineBox.AssociatedInline as AnnotationMarkerBase;
                }
                if (annotation == null)
                {
                    return false;
                }

                if (annotation.DeleteBehavior == AnnotationMarkerDeleteBehavior.SelectAnnotationMarker)
                {
                    DocumentPosition startPosition = new DocumentPosition(this.CaretPosition, true);
                    startPosition.MoveToPrevious();
                    while (startPosition.GetCurrentInline() is AnnotationMarkerBase)
                    {
                        if (!startPosition.MoveToPrevious())
                        {
                            break;
                        }
                    }
                    DocumentPosition endPosition = new DocumentPosition(this.CaretPosition, true);
                    endPosition.MoveToNext();
                    endPosition.MoveToNext();

                    this.CreateSelectionRespectingTableCellEnd(this.Selection, startPosition, endPosition);

                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Turns a backspace or delete next to a field into a selection of the whole field, from
        /// its start marker through the position just past its end marker, and returns true.
        /// Backspace with a field end marker directly before the caret picks that field, whatever
        /// its display mode. One step further back, only a field start in Code display mode counts.
        /// Forward delete picks a field start under the caret. One step further forward, only the
        /// end of a Code-mode field counts.
        /// </summary>
        bool HandleFieldMarkers(bool deletePrevious)
        {
            FieldRangeStartBase rangeStart = null;
            if (deletePrevious)
            {
                AnnotationMarkerLayoutBox annotationMarkerPrev = this.CaretPosition.GetPreviousInlineBox() as AnnotationMarkerLayoutBox;
                if (this.CaretPosition.GetCurrentPositionInSpan() == 0
                    && annotationMarkerPrev != null
                    && annotationMarkerPrev.AssociatedInline is FieldRangeEndBase)
                {
                    FieldRangeEndBase rangeEnd = (FieldRangeEndBase)annotationMarkerPrev.AssociatedInline;
                    rangeStart = (FieldRangeStartBase)rangeEnd.Start;
                }
                else
                {
                    // The one-step-back probe uses a copy, so the caret itself never moves while
                    // looking for a field.
                    DocumentPosition tempPosition = new DocumentPosition(this.CaretPosition);
                    tempPosition.MoveToPrevious();
                    annotationMarkerPrev = tempPosition.GetPreviousInlineBox() as AnnotationMarkerLayoutBox;
                    if (annotationMarkerPrev != null && tempPosition.GetCurrentPositionInSpan() == 0)
                    {
                        FieldRangeStart fieldRangeStart = annotationMarkerPrev.AssociatedInline as FieldRangeStart;
                        if (fieldRangeStart != null &&
                            fieldRangeStart.Field.DisplayMode == FieldDisplayMode.Code)
                        {
                            rangeStart = fieldRangeStart;
                        }
                    }
                }
            }
            else
            {
                FieldRangeStartBase fieldRangeStart = this.CaretPosition.GetCurrentInline() as FieldRangeStartBase;
                if (fieldRangeStart != null)
                {
                    rangeStart = fieldRangeStart;
                }
                else
                {
                    DocumentPosition tempPosition = new DocumentPosition(this.CaretPosition);
                    tempPosition.MoveToNext();
                    AnnotationMarkerLayoutBox annotationMarkerNext = tempPosition.GetCurrentInlineBox() as AnnotationMarkerLayoutBox;
                    if (annotationMarkerNext != null)
                    {
                        FieldRangeEnd rangeEnd = annotationMarkerNext.AssociatedInline as FieldRangeEnd;
                        if (rangeEnd != null && ((FieldRangeStart)rangeEnd.Start).Field.DisplayMode == FieldDisplayMode.Code)
                        {
                            rangeStart = (FieldRangeStart)rangeEnd.Start;
                        }
                    }
                }
            }

            if (rangeStart != null)
            {
                DocumentPosition newStart = new DocumentPosition(this.CaretPosition, true);
                newStart.MoveToStartOfDocumentElement(rangeStart);
                DocumentPosition newEnd = new DocumentPosition(newStart, true);
                newEnd.MoveToStartOfDocumentElement(rangeStart.End);
                // Moving past the end marker keeps the end marker inside the selection.
                newEnd.MoveToNext();
                this.Selection.AddSelectionStart(newStart);
                this.Selection.AddSelectionEnd(newEnd);

                return true;
            }
            return false;
        }

        /// <summary>
        /// Plain deletion of one step around the caret, run as one named undo group. The
        /// pre-handlers come first. When one of them takes the keystroke, the method returns false
        /// because nothing was deleted, though the caret or selection they set stays. Otherwise it
        /// builds a single-range selection from newSelectionStart to the caret, rejects it at table
        /// cell borders and protected ranges, and deletes it.
        /// </summary>
        bool DeleteNoTrackChanges(bool deletePrevious)
        {
            using (var scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteCommand_Name")))
            {
                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                this.HandleFloatingBlockOnDeletePrevious(deletePrevious);
                if (this.HandleAnnotationMarkerOnDelete(deletePrevious))
                {
                    return false;
                }
                if (this.HandleFieldMarkers(deletePrevious))
                {
                    return false;
                }

                // For backspace the start is one position before the caret; for delete it is one
                // position after. The range is always between that position and the caret.
                var newSelectionStart = new DocumentPosition(this.CaretPosition);
                var newSelectionEnd = new DocumentPosition(this.CaretPosition);
                if (deletePrevious)
                {
                    newSelectionStart.MoveToPrevious();
                    newSelectionEnd.MoveToPrevious();
                }
                else
                {
                    newSelectionStart.MoveToNext();
                }

                // On forward delete at an annotation marker, the start walks over the whole marker
                // run plus one more position. The deletion therefore takes the markers together
                // with the character that follows them.
                if (!deletePrevious && this.CaretPosition.GetCurrentInlineBox().AssociatedDocumentElement is AnnotationMarkerBase)
                {
                    while (newSelectionStart.GetCurrentInlineBox().AssociatedDocumentElement is AnnotationMarkerBase)
                    {
                        newSelectionStart.MoveToNext();
                    }
                    newSelectionStart.MoveToNext();

                    if (!this.permissionChecker.HasEditingPermissions(true, this.Selection, newSelectionStart))
                    {
                        return false;
                    }

                    this.CreateSelectionRespectingTableCellEnd(this.Selection, this.CaretPosition, newSelectionStart);
                }

                // Reached when no selection was built yet, which is the normal one-character case.
                if (this.Selection.IsEmpty)
                {
                    if (!this.permissionChecker.HasEditingPermissions(true, this.Selection, newSelectionStart))
                    {
                        return false;
                    }

                    bool isNextInlineBlockPosition = false;
                    // Forward delete at a paragraph end whose next position is inside a table
                    // collapses the start back onto the caret. It flags the end as the
                    // next-inline-block position, so the paragraph end before the table is handled
                    // as the deleted step.
                    if (!deletePrevious && DocumentPosition.IsAtParagraphEnd(this.CaretPosition) && newSelectionStart > this.CaretPosition && newSelectionStart.IsPositionInsideTable)
                    {
                        newSelectionStart.MoveToPosition(this.CaretPosition);
                        isNextInlineBlockPosition = true;
                    }

                    this.Selection.SetSelectionStart(newSelectionStart);
                    this.Selection.AddSelectionEndInternal(this.CaretPosition, false, isNextInlineBlockPosition);
                    // Anything other than exactly one range means the step crossed a structural
                    // boundary, so the selection is dropped and nothing is deleted.
                    if (this.Selection.Ranges.InternalCount != 1)
                    {
                        this.Selection.Clear();
                        return false;
                    }
                }

                // Deletions that would merge across table structure are refused: backspace at a
                // cell start, delete at a cell end, and backspace directly after a table. Each
                // clears the selection and returns false.
                if ((deletePrevious && DocumentPosition.IsAtCellStart(this.CaretPosition)) ||
                    (!deletePrevious && DocumentPosition.IsAtCellEnd(this.CaretPosition)) ||
                    (deletePrevious && DocumentPosition.IsAfterTableEnd(this.CaretPosition)))
                {
                    this.Selection.Clear();
                    return false;
                }

                // A selection that touches a protected permission range is cleared and the delete
                // is refused.
                if (this.Selection.ContainsProtectedPermissionRanges())
                {
                    this.Selection.Clear();
                    return false;
                }

                this.DeleteSelectionNoTrackChanges(deletePrevious);

                // When the caret lands at a span start right after an annotation start marker with
                // SkipPositionAfter set, it is moved back one step to sit before that marker.
                if (this.CaretPosition.GetCurrentPositionInSpan() == 0)
                {
                    var box = this.CaretPosition.GetPreviousInlineBox();
                    if (box != null && box.AssociatedDocumentElement is AnnotationRangeStart)
                    {
                        AnnotationRangeStart annotation = (AnnotationRangeStart)box.AssociatedDocumentElement;
                        if (annotation.SkipPositionAfter)
                        {
                            this.CaretPosition.MoveToPrevious();
                        }
                    }
                }

                // The position and selection are saved a second time, after the deletion, inside
                // the same undo group.
                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                return true;
            }
        }

        /// <summary>
        /// Track-changes variant of the marker dispatch; true means the keystroke was used up.
        /// </summary>
        bool HandleAnnotationMarkerOnDeleteWithTrackChanges(bool deletePrevious)
        {
            if (deletePrevious)
            {
                return this.HandleAnnotationMarkerOnDeletePreviousWithTrackChanges();
            }
            else
            {
                return this.HandleAnnotationMarkerOnDeleteNextWithTrackChanges();
            }
        }

        /// <summary>
        /// Like the plain backspace handler, but revision start and end markers are first skipped
        /// with a scratch position. They never count as the annotation to react to, and a revision
        /// marker found there returns false. The caret moves to the scratch position only when a
        /// behavior is applied. RemoveAnnotation on a hyperlink selects the whole hyperlink range
        /// instead of deleting it, so the tracked deletion can follow as a separate step.
        /// </summary>
        bool HandleAnnotationMarkerOnDeletePreviousWithTrackChanges()
        {
            if (this.Selection.IsEmpty && this.CaretPosition.GetCurrentPositionInSpan() == 0)
            {
                DocumentPosition position = new DocumentPosition(this.Document.CaretPosition);
                while (position.GetPreviousInline() != null && (position.GetPreviousInline() is RevisionRangeStart || position.GetPreviousInline() is RevisionRangeEnd))
                {
                    // MoveToPrevious returning false means the start of the document was reached,
                    // which ends the scan.
                    bool check = position.MoveToPrevious();
                    if (!check)
                    {
                        break;
                    }
                }

                InlineLayoutBox previousInlineBox = position.GetPreviousInlineBox();

                AnnotationMarkerBase annotation = null;
                if (previousInlineBox != null)
                {
                    annotation = previousInlineBox.AssociatedInline as AnnotationMarkerBase;
                }
                if (annotation == null || annotation is RevisionRangeStart || annotation is RevisionRangeEnd)
                {
                    return false;
                }

                if (annotation.BackspaceBehavior == AnnotationMarkerDeleteBehavior.SelectAnnotationMarker)
                {
                    CreateSelectionAroundAnnotationMarker(this.Document);
                    return true;
                }
                else if (annotation.BackspaceBehavior == AnnotationMarkerDeleteBehavior.SkipAnnotationMarker)
                {
                    this.Document.CaretPosition.MoveToPosition(position);

                    while (previousInlineBox != null && previousInlineBox.AssociatedInline is AnnotationMarkerBase &&
                        ((AnnotationMarkerBase)previousInlineBox.AssociatedInline).BackspaceBehavior == AnnotationMarkerDeleteBehavior.SkipAnnotationMarker)
                    {
                        this.Document.CaretPosition.MoveToPrevious();
                        previousInlineBox = this.Document.CaretPosition.GetPreviousInlineBox();
                    }
                }
                else if (annotation.BackspaceBehavior == AnnotationMarkerDeleteBehavior.RemoveAnnotation)
                {
                    AnnotationRangeStart annotationRangeStart = null;
                    annotationRangeStart = annotation as AnnotationRangeStart;
                    if (annotationRangeStart == null && annotation is AnnotationRangeEnd)
                    {
                        annotationRangeStart = ((AnnotationRangeEnd)annotation).Start;
                    }

                    if (annotationRangeStart != null && annotationRangeStart is HyperlinkRangeStart)
                    {
                        this.Document.CaretPosition.MoveToPosition(position);
                        this.Document.Selection.SelectAnnotationRange(annotationRangeStart);
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Forward-delete track-changes handler. It skips revision markers ahead of the caret with
        /// a scratch position. It reacts only to a marker whose DeleteBehavior is SelectAnnotation:
        /// the caret moves to that marker and its whole annotation range is selected, resolved
        /// through Start when the marker is an end.
        /// </summary>
        bool HandleAnnotationMarkerOnDeleteNextWithTrackChanges()
        {
            if (this.Selection.IsEmpty && this.Document.CaretPosition.GetCurrentPositionInSpan() == 0)
            {
                DocumentPosition position = new DocumentPosition(this.Document.CaretPosition);
                while (position.GetCurrentInlineBox() != null && (position.GetCurrentInline() is RevisionRangeStart || position.GetCurrentInline() is RevisionRangeEnd))
                {
                    bool check = position.MoveToNext();
                    if (!check)
                    {
                        break;
                    }
                }

                InlineLayoutBox currentInlineBox = position.GetCurrentInlineBox();

                AnnotationMarkerBase annotation = null;
                if (currentInlineBox != null)
                {
                    annotation = currentInlineBox.AssociatedInline as AnnotationMarkerBase;
                }
                if (annotation == null || annotation is RevisionRangeStart || annotation is RevisionRangeEnd)
                {
                    return false;
                }

                if (annotation.DeleteBehavior == AnnotationMarkerDeleteBehavior.SelectAnnotation)
                {
                    AnnotationRangeStart annotationRangeStart = null;
                    annotationRangeStart = annotation as AnnotationRangeStart;
                    if (annotationRangeStart == null && annotation is AnnotationRangeEnd)
                    {
                        annotationRangeStart = ((AnnotationRangeEnd)annotation).Start;
                    }

                    this.Document.CaretPosition.MoveToPosition(position);
                    this.Document.Selection.SelectAnnotationRange(annotationRangeStart);

                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Tracked deletion of one step, run as one named undo group. The step is taken by moving
        /// the real caret, with EnsureValidPositionCallback adjusting it. Two selections are built
        /// over the same span: the editor's Selection with the internal flag set to true, and a
        /// scratch defaultSelection with it false. The delete runs only when both give one
        /// identical range and no protected permission range is involved.
        /// </summary>
        bool DeleteTrackChanges(bool deletePrevious)
        {
            using (var scope = new UndoGroupScope(this.Document, GetDisplayText("Documents_Commands_DeleteCommand_Name")))
            {
                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                if (this.HandleAnnotationMarkerOnDeleteWithTrackChanges(deletePrevious))
                {
                    return false;
                }

                var deleteSelection = this.Selection;
                var defaultSelection = new DocumentSelection(this.Document);

                // startPosition keeps the original caret location for the table check below and is
                // disposed when the block ends.
                using (DocumentPosition startPosition = new DocumentPosition(this.CaretPosition, false))
                {
                    deleteSelection.AddSelectionStart(this.CaretPosition);
                    defaultSelection.AddSelectionStart(this.CaretPosition);

                    // Tree levels are recorded before and after the move, so a step that enters or
                    // leaves nested structure can be detected.
                    int treeLevelBefore = this.CaretPosition.GetCurrentInlineBox().TreeLevel;
                    if (deletePrevious)
                    {
                        this.CaretPosition.MoveToPrevious();
                        this.Document.EnsureValidPositionCallback(this.CaretPosition, () => { return IsTrackChangesEnabled == false; });
                    }
                    else
                    {
                        this.CaretPosition.MoveToNext();
                        this.Document.EnsureValidPositionCallback(this.CaretPosition, () => { return IsTrackChangesEnabled == false; });
                    }

                    int treeLevelAfter = this.CaretPosition.GetCurrentInlineBox().TreeLevel;
                    bool isNextInlineBlockPosition = false;
                    // Forward delete from a paragraph end outside a table into a table is allowed.
                    // The caret goes back to where it started and the end is flagged as the
                    // next-inline-block position.
                    if (!deletePrevious && !startPosition.IsPositionInsideTable && DocumentPosition.IsAtParagraphEnd(startPosition) && this.CaretPosition.IsPositionInsideTable)
                    {
                        this.CaretPosition.MoveToPosition(startPosition);
                        isNextInlineBlockPosition = true;
                    }
                    else if (treeLevelBefore != treeLevelAfter)
                    {
                        // Any other change of tree level cancels the undo group, and nothing is
                        // deleted.
                        scope.Cancel();
                        return false;
                    }

                    deleteSelection.AddSelectionEndInternal(this.CaretPosition, true, isNextInlineBlockPosition);
                    defaultSelection.AddSelectionEndInternal(this.CaretPosition, false, isNextInlineBlockPosition);
                }

                // A differing start or end between the two selections, or more than one range,
                // means the flagged construction adjusted the span, and the delete is abandoned.
                if (deleteSelection.Ranges.Count != 1
                    || deleteSelection.Ranges.First.StartPosition != defaultSelection.Ranges.First.StartPosition
                    || deleteSelection.Ranges.First.EndPosition != defaultSelection.Ranges.First.EndPosition)
                {
                    return false;
                }

                if (this.Selection.ContainsProtectedPermissionRanges())
                {
                    this.Selection.Clear();
                    return false;
                }

                // The result of the tracked selection delete is returned after the final position
                // save.
                bool result = this.DeleteSelectionTrackChanges(deletePrevious);

                DocumentCommands.SavePositionAndSelection.Execute(new SavePositionAndSelectionCommandContext(this.Document));
                return result;
            }
        }

        /// <summary>
        /// Deletes the current selection through the path that matches the track-changes setting;
        /// an empty selection returns false without doing anything.
        /// </summary>
        bool DeleteSelection(bool deletePrevious)
        {
            if (this.Selection.IsEmpty)
            {
                return false;
            }

            if (this.IsTrackChangesEnabled)
            {
                return this.DeleteSelectionTrackChanges(deletePrevious);
            }
            else
            {
                return this.DeleteSelectionNoTrackChanges(deletePrevious);
            }
        }
    }
}
