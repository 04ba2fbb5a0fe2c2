/*
 * Handles two things on the document: the paragraph style that the caret or selection shows, and
 * the annotation ranges that mark part of the content. Comments, revisions, permissions, bookmarks
 * and hyperlinks are each added as a start and end inline marker pair through
 * InsertAnnotationRange, and their data object is stored on one of the two markers. The navigation
 * methods walk AnnotationMarkerLayoutBox layout boxes forward or backward from the caret, or read
 * the revisions, bookmark and annotation caches. All of this shares the document's CaretPosition
 * and Selection. Several paths suspend caret position validation and resume it in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Styles;
using System.Windows.Markup;
using Telerik.WinForms.Documents.Selection;
using System.Collections;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Cache;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.History;


namespace Telerik.WinForms.Documents.Model
{
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
        #region CurrentParagraphStyle

        /// <summary>
        /// Builds a detached Paragraph whose style properties hold only the values common to every
        /// paragraph under the selection. Properties whose values differ are cleared. With an empty
        /// selection it returns a copy of the caret's paragraph.
        /// </summary>
        internal Paragraph GetCurrentParagraphStyle()
        {
            // Layout is forced first because the caret and the selection ranges are turned into
            // paragraphs through their paragraph layout boxes.
            EnsureDocumentMeasuredAndArranged();

            DocumentSelection selection = this.Selection;
            if (selection.IsEmpty)
            {
                Paragraph currentParagraph = CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
                Paragraph resultParagraph = new Paragraph(currentParagraph);
                //The paragraph constructor will copy all inline and paragraph style properties 
                //Bring back only the style inherited properties:
                resultParagraph.Style = currentParagraph.ExtractStyleFromProperties();
                return resultParagraph;
            }

            // iterationsCount is shared by all ranges and never reset, so once it passes 30 each
            // later range stops at its first paragraph as well.
            int iterationsCount = 0;
            bool isCurrentParagraphStyleUnknown = false;

            // Paragraph that receives the aggregated values; its property list drives the final
            // copy loop.
            Paragraph currentParagraphStyle = new Paragraph();

            // aggregatedPropertyValues keeps the first value seen for each property definition;
            // uniqueProperties collects definitions whose value differs between at least two
            // visited paragraphs.
            Dictionary<IStylePropertyDefinition, object> aggregatedPropertyValues = new Dictionary<IStylePropertyDefinition, object>();
            HashSet<IStylePropertyDefinition> uniqueProperties = new HashSet<IStylePropertyDefinition>();

            foreach (SelectionRange range in selection.Ranges)
            {
                Paragraph currentParagraph = range.StartPosition.GetCurrentParagraphBox().AssociatedParagraph;
                Paragraph lastParagraphOfRange = range.EndPosition.GetCurrentParagraphBox().AssociatedParagraph;
                // Shifting the end to the next sibling makes the walk include the range's last
                // paragraph. When that paragraph has no following Paragraph sibling, the stop
                // value is null and the walk runs until the sibling chain ends.
                lastParagraphOfRange = lastParagraphOfRange.NextSibling as Paragraph; // to leave the condition to check if the paragraph is valid

                while ((currentParagraph != lastParagraphOfRange) && currentParagraph != null)
                {
                    iterationsCount++;
                    // On the 31st paragraph visited the result is marked unknown, and the copy
                    // loop below then clears every property instead of trusting a partial
                    // aggregation.
                    if (iterationsCount > 30)
                    {
                        isCurrentParagraphStyleUnknown = true;
                        break;
                    }

                    foreach (StylePropertyBase currentProperty in currentParagraph.Properties.StyleProperties)
                    {
                        IStylePropertyDefinition propertyDefinition = currentProperty.PropertyDefinition;
                        // A property already known to differ cannot become common again, so later
                        // paragraphs skip it.
                        if (uniqueProperties.Contains(propertyDefinition))
                        {
                            continue;
                        }

                        object value = currentProperty.GetValueAsObject(null);

                        object aggregatedPropertyValue;
                        // The first paragraph seeds the value; later ones only compare. Example:
                        // spacing values 10, 10, 12 keep 10 stored until the third paragraph adds
                        // the definition to uniqueProperties, and the result then clears spacing.
                        if (aggregatedPropertyValues.TryGetValue(propertyDefinition, out aggregatedPropertyValue))
                        {
                            //Check if the property is unique (if there is at least one paragraph for which it has different value)
                            if ((aggregatedPropertyValue == null) ^ (value == null) ||
                                                            //at least one of them is not  null
                                    (aggregatedPropertyValue != null &&
                                        !aggregatedPropertyValue.Equals(value)))
                            {
                                uniqueProperties.Add(propertyDefinition);
                            }
                        }
                        else
                        {
                            aggregatedPropertyValues.Add(currentProperty.PropertyDefinition, value);
                        }
                    }

                    // This check runs after the current paragraph's properties have been compared,
                    // so the paragraph that first makes ListId differ is handled in the same pass.
                    int currentListId = currentParagraph.ListId;
                    //Exception is the list id property:
                    if (uniqueProperties.Contains(Paragraph.ListIdProperty) && currentListId != -1)
                    {
                        //If not -1, use the list id from the current paragraph!
                        if (currentListId != (int)aggregatedPropertyValues[Paragraph.ListIdProperty])
                        {
                            //If not the first list id found, ignore the list!
                            aggregatedPropertyValues[Paragraph.ListIdProperty] = -1;
                        }
                    }

                    currentParagraph = currentParagraph.NextSibling as Paragraph;
                }
            }

            // With no paragraphs visited nothing was aggregated, and the new paragraph keeps its
            // default values.
            if (aggregatedPropertyValues.Count != 0) //single or multiple paragraphs, no direct check
            {
                foreach (var property in currentParagraphStyle.Properties.StyleProperties)
                {
                    // Only properties that are common to all visited paragraphs, and only when the
                    // 30-paragraph cap was not hit, receive a value; every other property is
                    // cleared.
                    if (!isCurrentParagraphStyleUnknown && !uniqueProperties.Contains(property.PropertyDefinition))
                    {
                        property.SetValue(aggregatedPropertyValues[property.PropertyDefinition]);
                    }
                    else
                    {
                        property.ClearValue();
                    }
                }
            }

            //Special case for the ListId property, if:
            //-1 is found it will remain in the aggregatedPropertyValues
            //if uniqueProperties does not contain listid, all paragraphs either have the same list id, or are without a list.
            currentParagraphStyle.SetPropertyValue(Paragraph.ListIdProperty, aggregatedPropertyValues[Paragraph.ListIdProperty]);
            return currentParagraphStyle;
        }
        #endregion

        #region Annotations

        /// <summary>
        /// Inserts one annotation marker at the caret inside a structure-change bracket.
        /// EndStructureChange gets false here, while the range inserters pass true.
        /// </summary>
        internal void InsertAnnotationMarker(AnnotationMarkerBase marker)
        {
            ClearStackIfDirectChange(false);
            BeginStructureChange();

            InsertInlineInternal(marker);

            EndStructureChange(false);
        }

        /// <summary>
        /// Deletes a single marker through its first layout box, so the marker must already have
        /// been laid out for the cast and removal to work.
        /// </summary>
        internal void DeleteAnnotationMarker(AnnotationMarkerBase marker)
        {
            ClearStackIfDirectChange(false);
            BeginStructureChange();

            RemoveAnnotationMarkerLayoutBox((AnnotationMarkerLayoutBox)marker.FirstLayoutBox);

            EndStructureChange(false);
        }

        /// <summary>
        /// Shared insertion path for every paired annotation. It links the end marker to its start,
        /// orders the two positions, then inserts the start marker and the end marker by moving the
        /// caret. The caret is left at the end position afterwards.
        /// </summary>
        internal void InsertAnnotationRange(DocumentPosition startPosition, DocumentPosition endPosition, AnnotationRangeStart annotationStart, AnnotationRangeEnd annotationEnd)
        {
            ClearStackIfDirectChange(false);
            BeginStructureChange();

            // Pairing happens before insertion, so the end marker already knows its start when it
            // enters the document.
            annotationEnd.PairWithStart(annotationStart);

            // Callers may pass the positions in either order; after the swap the start marker
            // always precedes the end marker.
            if (startPosition > endPosition)
            {
                TelerikUtils.Swap(ref startPosition, ref endPosition);
            }
            startPosition = new DocumentPosition(startPosition, true);
            endPosition = new DocumentPosition(endPosition, true);

            CaretPosition.MoveToPosition(startPosition);
            InsertInlineInternal(annotationStart);

            // Validation stays suspended while the caret is placed at the end position and the end
            // marker is inserted there, and it is resumed right after.
            CaretPosition.SuspendPositionValidation();
            CaretPosition.MoveToPosition(endPosition);
            InsertInlineInternal(annotationEnd);
            CaretPosition.ResumePositionValidation();

            EndStructureChange(true);
        }

        /// <summary>
        /// Removes a marker's layout box, then lets the span before it merge with its new
        /// neighbour. The previous sibling is read before removal, while the marker is still in the
        /// structure. Merging is attempted only when that sibling is a SpanLayoutBox.
        /// </summary>
        void RemoveAnnotationMarkerLayoutBox(AnnotationMarkerLayoutBox annotationMarkerBox)
        {
            SpanLayoutBox prevSpanBox = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(annotationMarkerBox, null) as SpanLayoutBox;
            annotationMarkerBox.Remove();
            if (prevSpanBox != null)
            {
                MergeSpansWithSameStyle(prevSpanBox);
            }
        }

        /// <summary>
        /// Removes both markers of a range but leaves the content between them in place. The end
        /// marker is read from the start before either box is removed.
        /// </summary>
        internal void DeleteAnnotationRangePublicSubstitute(AnnotationRangeStart annotationStart)
        {
            ClearStackIfDirectChange(false);
            BeginStructureChange();
            AnnotationRangeEnd annotationEnd = annotationStart.End;

            RemoveAnnotationMarkerLayoutBox((AnnotationMarkerLayoutBox)annotationStart.FirstLayoutBox);
            RemoveAnnotationMarkerLayoutBox((AnnotationMarkerLayoutBox)annotationEnd.FirstLayoutBox);

            EndStructureChange(true);
        }

        #endregion

        #region Comments

        /// <summary>
        /// The Comment object is attached to the end marker, not the start. That is why
        /// GetCommentRangeStartByComment searches end markers.
        /// </summary>
        internal CommentRangeStart InsertCommentPublicSubstitute(DocumentPosition startPosition, DocumentPosition endPosition, Comment comment)
        {
            CommentRangeStart commentRangeStart = new CommentRangeStart();
            CommentRangeEnd commentRangeEnd = new CommentRangeEnd();
            commentRangeEnd.Comment = comment;
            InsertAnnotationRange(startPosition, endPosition, commentRangeStart, commentRangeEnd);

            return commentRangeStart;
        }

        /// <summary>
        /// Picks the span a new comment should cover. With no selection it expands the caret to the
        /// surrounding word. Otherwise it uses the last selection range, or that range's
        /// ParentRange when one is set.
        /// </summary>
        internal void GetCommentStartEndPosition(out DocumentPosition startPosition, out DocumentPosition endPosition)
        {
            startPosition = null;
            endPosition = null;

            if (Selection.IsEmpty)
            {
                startPosition = new DocumentPosition(CaretPosition, true);
                endPosition = new DocumentPosition(CaretPosition, true);

                startPosition.MoveToCurrentWordStart();
                endPosition.MoveToCurrentWordEnd();
            }
            else
            {
                SelectionRange range = Selection.Ranges.Last;
                if (range.ParentRange != null)
                    range = range.ParentRange;
                startPosition = new DocumentPosition(range.StartPosition, true);
                endPosition = new DocumentPosition(range.EndPosition, true);
            }
        }

        /// <summary>
        /// Moves the caret to the end of a non-empty selection, then scans forward for the next
        /// comment end marker and returns its paired start. The caret stays at that selection end
        /// even when nothing is found.
        /// </summary>
        public CommentRangeStart GetNextComment()
        {
            this.CaretPosition.SuspendPositionValidation();
            try
            {
                if (!this.Selection.IsEmpty)
                {
                    this.CaretPosition.MoveToPosition(this.Selection.Ranges.Last.EndPosition);
                }
                InlineLayoutBox box = this.CaretPosition.GetCurrentInlineBox();
                // This loop tests the caret's own box before advancing. A comment whose end marker
                // is at or after the caret, including one that encloses the caret, is therefore
                // found.
                while (box != null && (!(box.AssociatedInline is CommentRangeEnd)))
                {
                    box = (InlineLayoutBox)DocumentStructureCollection.GetNextElementOfType(box, typeof(AnnotationMarkerLayoutBox));
                }

                if (box == null)
                {
                    return null;
                }

                CommentRangeEnd rangeEnd = box.AssociatedInline as CommentRangeEnd;
                if (rangeEnd == null)
                    return null;

                return (CommentRangeStart)rangeEnd.Start;
            }
            finally
            {
                this.CaretPosition.ResumePositionValidation();
            }
        }

        /// <summary>
        /// Mirror of GetNextComment that starts from the selection start. Its do-while skips the
        /// caret's own box, then stops at the first CommentRangeStart found going backward.
        /// </summary>
        public CommentRangeStart GetPreviousComment()
        {
            this.CaretPosition.SuspendPositionValidation();
            try
            {
                if (!this.Selection.IsEmpty)
                {
                    this.CaretPosition.MoveToPosition(this.Selection.Ranges.Last.StartPosition);
                }
                InlineLayoutBox box = this.CaretPosition.GetCurrentInlineBox();
                do
                {
                    box = (InlineLayoutBox)DocumentStructureCollection.GetPreviousElementOfType(box, typeof(AnnotationMarkerLayoutBox));
                } while (box != null && (!(box.AssociatedInline is CommentRangeStart)));

                if (box == null)
                {
                    return null;
                }

                CommentRangeStart rangeStart = box.AssociatedInline as CommentRangeStart;
                return rangeStart;
            }
            finally
            {
                this.CaretPosition.ResumePositionValidation();
            }
        }

        /// <summary>
        /// Linear search over the document's comment end markers, matching the Comment by
        /// reference. It returns null when no marker holds the comment.
        /// </summary>
        public CommentRangeStart GetCommentRangeStartByComment(Comment comment)
        {
            CommentRangeStart commentRangeStart = null;
            foreach (CommentRangeEnd range in this.EnumerateChildrenOfType<CommentRangeEnd>())
            {
                if (range.Comment == comment)
                {
                    commentRangeStart = (CommentRangeStart)range.Start;
                    break;
                }
            }
            return commentRangeStart;
        }

        public void GoToComment(Comment comment)
        {
            CommentRangeStart commentRangeStart = this.GetCommentRangeStartByComment(comment);
            if (commentRangeStart != null)
            {
                this.GoToComment(commentRangeStart);
            }
        }

        /// <summary>
        /// Puts the caret just after the comment's end marker, then replaces the selection with the
        /// whole comment range.
        /// </summary>
        public void GoToComment(CommentRangeStart commentRangeStart)
        {
            this.CaretPosition.SuspendPositionValidation();
            try
            {
                // The caret is placed at the end marker and then stepped once forward. Validation
                // is suspended so the caret can stand on the marker itself; the finally block
                // restores it even if a move throws.
                this.CaretPosition.MoveToStartOfDocumentElement(commentRangeStart.End);
                this.CaretPosition.MoveToNext();
            }
            finally
            {
                this.CaretPosition.ResumePositionValidation();
            }
            this.Selection.Clear();
            this.Selection.SelectAnnotationRange(commentRangeStart);
        }

        /// <summary>
        /// Returns the comment it moved to, or null. With null the selection is not changed, though
        /// the search may already have moved the caret to the selection start.
        /// </summary>
        public CommentRangeStart GoToPreviousComment()
        {
            CommentRangeStart comment = this.GetPreviousComment();
            if (comment != null)
            {
                this.GoToComment(comment);
            }
            return comment;
        }

        /// <summary>
        /// Same as GoToPreviousComment, but forward from the selection end.
        /// </summary>
        public CommentRangeStart GoToNextComment()
        {
            CommentRangeStart comment = this.GetNextComment();
            if (comment != null)
            {
                this.GoToComment(comment);
            }

            return comment;
        }

        #endregion

        #region Footnote

        /// <summary>
        /// Each of these four wrappers runs the note insertion through ExecuteDirectChange. The
        /// overloads without an argument pass null as the note.
        /// </summary>
        internal void InsertFootnotePublicSubstitute()
        {
            this.ExecuteDirectChange(() => this.InsertFootnoteInternal(null, FootnoteType.DocumentMeasurement));
        }

        internal void InsertFootnotePublicSubstitute(Model.Notes.Note footnote)
        {
            this.ExecuteDirectChange(() => this.InsertFootnoteInternal(footnote, FootnoteType.DocumentMeasurement));
        }

        internal void InsertEndnotePublicSubstitute()
        {
            this.ExecuteDirectChange(() => this.InsertEndnoteInternal(null, FootnoteType.DocumentMeasurement));
        }

        internal void InsertEndnotePublicSubstitute(Model.Notes.Note endnote)
        {
            this.ExecuteDirectChange(() => this.InsertEndnoteInternal(endnote, FootnoteType.DocumentMeasurement));
        }

        public void GoToNextFootnote()
        {
            this.GoToNextAnnotation<Model.Notes.FootnoteRangeStart>();
        }

        public void GoToPreviousFootnote()
        {
            this.GoToPreviousAnnotation<Model.Notes.FootnoteRangeStart>();
        }

        public void GoToNextEndnote()
        {
            this.GoToNextAnnotation<Model.Notes.EndnoteRangeStart>();
        }

        public void GoToPreviousEndnote()
        {
            this.GoToPreviousAnnotation<Model.Notes.EndnoteRangeStart>();
        }

        /// <summary>
        /// Scans forward from the caret's box for the next annotation marker whose inline is of
        /// type T. The do-while skips the box the caret is already in. When a match is found, the
        /// caret is placed at offset 0 of that marker box; otherwise it does not move.
        /// </summary>
        private void GoToNextAnnotation<T>()
        {
            InlineLayoutBox box = this.CaretPosition.GetCurrentInlineBox();
            do
            {
                box = (InlineLayoutBox)DocumentStructureCollection.GetNextElementOfType(box, typeof(AnnotationMarkerLayoutBox));
            } while (box != null && (!(box.AssociatedInline is T)));

            if (box != null)
            {
                this.CaretPosition.MoveToInline(box,0);
            }
        }

        /// <summary>
        /// Backward counterpart of GoToNextAnnotation, with the same skip of the current box and
        /// the same unchanged caret on no match.
        /// </summary>
        private void GoToPreviousAnnotation<T>()
        {
            InlineLayoutBox box = this.CaretPosition.GetCurrentInlineBox();
            do
            {
                box = (InlineLayoutBox)DocumentStructureCollection.GetPreviousElementOfType(box, typeof(AnnotationMarkerLayoutBox));
            } while (box != null && (!(box.AssociatedInline is T)));

            if (box != null)
            {
                this.CaretPosition.MoveToInline(box, 0);
            }
        }

        #endregion

        #region Revisions

        /// <summary>
        /// Puts the caret at the revision's end position, then replaces the selection with the
        /// revision range and splits the selection ranges.
        /// </summary>
        public void GoToRevision(Revision revision)
        {
            this.CaretPosition.SuspendPositionValidation();
            try
            {
                this.CaretPosition.MoveToPosition(revision.SelectionRange.EndPosition);
            }
            finally
            {
                this.CaretPosition.ResumePositionValidation();
            }
            this.Selection.Clear();
            this.Selection.AddSelectionRange(revision.SelectionRange);
            this.Selection.Ranges.SplitSelectionRanges();
        }

        /// <summary>
        /// Returns the revision that was selected, or null, in which case the caret and selection
        /// are left unchanged.
        /// </summary>
        public Revision GoToPreviousRevision()
        {
            Revision revision = this.GetPreviousRevision();
            if (revision != null)
            {
                this.GoToRevision(revision);
            }

            return revision;
        }

        public Revision GoToNextRevision()
        {
            Revision revision = this.GetNextRevision();
            if (revision != null)
            {
                this.GoToRevision(revision);
            }

            return revision;
        }

        /// <summary>
        /// Finds the revision at the caret, or at the start of the selection when there is one. The
        /// revision cache is validated first because it is read directly. An exact-match case
        /// returns at once; otherwise the last revision containing the position is returned.
        /// </summary>
        public Revision GetCurrentRevision()
        {
            this.revisionsCache.AssureValid();

            DocumentPosition currentPosition = this.CaretPosition;
            if (!this.Selection.IsEmpty)
            {
                currentPosition = this.Selection.Ranges.Last.StartPosition;
            }

            List<Revision> containingRevisions = new List<Revision>();
            foreach (Revision revision in this.revisionsCache.Revisions)
            {
                // The loop stops at the first revision that starts after the position, so
                // revisions listed after it are never considered.
                if (revision.SelectionRange.StartPosition > currentPosition)
                {
                    break;
                }

                // Return order: a paragraph revision starting exactly at the position, then a
                // table revision that contains the position with both ends included, then a
                // revision whose ranges equal the current selection.
                if (revision.Type == RevisionType.Paragraph && revision.SelectionRange.StartPosition == currentPosition)
                {
                    return revision;
                }
                else if (revision.Type == RevisionType.Table
                    && currentPosition >= revision.SelectionRange.StartPosition
                    && currentPosition <= revision.SelectionRange.EndPosition)
                {
                    return revision;
                }
                else if (this.RevisionMatchesSelection(revision))
                {
                    return revision;
                }
                else if (revision.SelectionRange.ContainsPosition(currentPosition))
                {
                    containingRevisions.Add(revision);
                }
            }

            // Example: nested revisions A over characters 0-20 and B over 5-10, with the caret at
            // 7. Both contain the position, and the later one in cache order, B, is returned. With
            // no containing revision the result is null.
            Revision selectedRevision = containingRevisions.LastOrDefault();
            return selectedRevision;
        }

        /// <summary>
        /// Returns the first cached revision that starts at or after the reference position. A
        /// revision whose selection equals the current selection is skipped, so after one revision
        /// is selected the next call can move past it.
        /// </summary>
        public Revision GetNextRevision()
        {
            Revision nextRevision = null;
            this.revisionsCache.AssureValid();

            DocumentPosition currentPosition = this.CaretPosition;
            if (!this.Selection.IsEmpty)
            {
                currentPosition = this.Selection.Ranges.Last.StartPosition;
            }

            foreach (Revision revision in this.revisionsCache.Revisions)
            {
                SelectionRange revisionRange = revision.SelectionRange;
                if (currentPosition <= revisionRange.StartPosition)
                {
                    if (!RevisionMatchesSelection(revision))
                    {
                        nextRevision = revision;
                        break;
                    }
                }
            }

            return nextRevision;
        }

        /// <summary>
        /// Returns the last revision before the reference position. The scan stops at the first
        /// revision that starts at or after the position, or that exactly matches the current
        /// selection. It returns null when the first cached revision already meets that condition.
        /// </summary>
        public Revision GetPreviousRevision()
        {
            Revision previousRevision = null;
            this.revisionsCache.AssureValid();

            DocumentPosition currentPosition = this.CaretPosition;
            if (!this.Selection.IsEmpty)
            {
                currentPosition = this.Selection.Ranges.Last.StartPosition;
            }

            foreach (Revision revision in this.revisionsCache.Revisions)
            {
                if (revision.SelectionRange.StartPosition >= currentPosition || RevisionMatchesSelection(revision))
                {
                    //we have passed the revision containing the current caret position
                    break;
                }

                previousRevision = revision;
            }

            return previousRevision;
        }

        /// <summary>
        /// Hands out the cache's own collection after validating it, not a copy.
        /// </summary>
        public IEnumerable<Revision> GetAllRevisions()
        {
            this.revisionsCache.AssureValid();
            return this.revisionsCache.Revisions;
        }

        /// <summary>
        /// True only when the document selection and the revision's selection have the same number
        /// of ranges and every pair, taken in order, has equal start and end positions. An empty
        /// document selection never matches.
        /// </summary>
        private bool RevisionMatchesSelection(Revision revision)
        {
            if (this.Selection.IsEmpty)
            {
                return false;
            }

            if (revision.Selection.Ranges.Count != this.Selection.Ranges.Count)
            {
                return false;
            }

            // The range collections are copied to lists so the two can be compared by index.
            List<SelectionRange> documentSelectionRanges = this.Selection.Ranges.ToList();
            List<SelectionRange> revisionSelectionRanges = revision.Selection.Ranges.ToList();

            for (int i = 0; i < this.Selection.Ranges.Count; i++)
            {
                if (documentSelectionRanges[i].StartPosition != revisionSelectionRanges[i].StartPosition ||
                    documentSelectionRanges[i].EndPosition != revisionSelectionRanges[i].EndPosition)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// The RevisionInfo goes on the start marker. Insertion uses the shared
        /// InsertAnnotationRange path, so the positions may be given in either order.
        /// </summary>
        internal DeleteRangeStart InsertDeleteRevisionRange(DocumentPosition startPosition, DocumentPosition endPosition, RevisionInfo revisionInfo)
        {
            DeleteRangeStart rangeStart = new DeleteRangeStart();
            DeleteRangeEnd rangeEnd = new DeleteRangeEnd();
            rangeStart.RevisionInfo = revisionInfo;

            InsertAnnotationRange(startPosition, endPosition, rangeStart, rangeEnd);
            return rangeStart;
        }

        internal InsertRangeStart InsertInsertRevisionRange(DocumentPosition startPosition, DocumentPosition endPosition, RevisionInfo revisionInfo)
        {
            InsertRangeStart rangeStart = new InsertRangeStart();
            InsertRangeEnd rangeEnd = new InsertRangeEnd();
            rangeStart.RevisionInfo = revisionInfo;

            InsertAnnotationRange(startPosition, endPosition, rangeStart, rangeEnd);
            return rangeStart;
        }

        /// <summary>
        /// Joins two adjacent revision ranges into one. The later range's end marker is re-paired
        /// with the earlier range's start, and then the two inner markers are removed. Example: [A
        /// ... A'][B ... B'] becomes [A ... B'].
        /// </summary>
        internal void MergeRevisionRanges(RevisionRangeEnd prevRangeEnd, RevisionRangeStart nextRangeStart)
        {
            RevisionRangeStart prevRangeStart = prevRangeEnd.Start as RevisionRangeStart;
            RevisionRangeEnd endMarker = nextRangeStart.End as RevisionRangeEnd;

            endMarker.PairWithStart(prevRangeStart);

            RemoveAnnotationMarkerLayoutBox((AnnotationMarkerLayoutBox)prevRangeEnd.FirstLayoutBox);
            RemoveAnnotationMarkerLayoutBox((AnnotationMarkerLayoutBox)nextRangeStart.FirstLayoutBox);
        }

        internal void InvalidateRevisionsCache()
        {
            this.revisionsCache.Invalidate();
        }
        #endregion

        #region Permissions

        /// <summary>
        /// The HashSet removes duplicates, so an info object shared by several permission ranges
        /// appears only once.
        /// </summary>
        public IEnumerable<PermissionRangeInfo> GetAllPermissionInfos()
        {
            IEnumerable<PermissionRangeStart> startMarkers = this.cache.GetAnnotationMarkersOfType<PermissionRangeStart>();
            return new HashSet<PermissionRangeInfo>(startMarkers.Select(start => start.Info));
        }

        /// <summary>
        /// Same span choice as GetCommentStartEndPosition, except that an empty selection gives a
        /// zero-length span at the caret with no word expansion.
        /// </summary>
        internal void GetPermissionStartEndPosition(out DocumentPosition startPosition, out DocumentPosition endPosition)
        {
            startPosition = null;
            endPosition = null;

            if (Selection.IsEmpty)
            {
                startPosition = new DocumentPosition(CaretPosition, true);
                endPosition = new DocumentPosition(CaretPosition, true);
            }
            else
            {
                SelectionRange range = Selection.Ranges.Last;
                if (range.ParentRange != null)
                    range = range.ParentRange;
                startPosition = new DocumentPosition(range.StartPosition, true);
                endPosition = new DocumentPosition(range.EndPosition, true);
            }
        }

        /// <summary>
        /// The PermissionRangeInfo goes on the start marker; that is where GetPermissions and
        /// GetAllPermissionInfos read it from.
        /// </summary>
        internal PermissionRangeStart InsertPermissionRangePublicSubstitute(DocumentPosition startPosition, DocumentPosition endPosition, PermissionRangeInfo permissionInfo)
        {
            PermissionRangeStart permissionRangeStart = new PermissionRangeStart
            {
                Info = permissionInfo,
            };

            PermissionRangeEnd permissionRangeEnd = new PermissionRangeEnd();
            InsertAnnotationRange(startPosition, endPosition, permissionRangeStart, permissionRangeEnd);

            return permissionRangeStart;
        }

        /// <summary>
        /// Gets a sequence of PermissionInfo 
        /// </summary>
        public IEnumerable<PermissionRangeInfo> GetPermissions(Inline inline)
        {
            HashSet<PermissionRangeInfo> permissions = new HashSet<PermissionRangeInfo>();

            HierarchicalIndex index = HierarchicalIndex.GetHierarchicalIndexByBox(inline.FirstLayoutBox, 0);

            // Collects the info of every permission range that the annotation cache reports as
            // containing the inline. Duplicates are removed by the set.
            foreach (PermissionRangeStart rangeStart in this.cache.GetContainingAnnotationRanges<PermissionRangeStart>(inline, true))
            {
                permissions.Add(rangeStart.Info);
            }

            return permissions;
        }

        /// <summary>
        /// With a selection, only permissions that apply to every distinct selected inline are
        /// returned. Marker boxes are ignored, and an inline split over several boxes is counted
        /// once.
        /// </summary>
        public IEnumerable<PermissionRangeInfo> GetCurrentPermissions()
        {
            if (Selection.IsEmpty)
            {
                return GetPermissions(CaretPosition.GetCurrentInline());
            }
            else
            {
                int totalCount = 0;
                Dictionary<PermissionRangeInfo, int> rangeCount = new Dictionary<PermissionRangeInfo, int>();
                HashSet<Inline> processedInline = new HashSet<Inline>();
                foreach (InlineLayoutBox box in Selection.GetSelectedBoxes())
                {
                    if (box is AnnotationMarkerLayoutBox)
                    {
                        continue;
                    }
                    if (processedInline.Add(box.AssociatedInline))
                    {
                        totalCount++;
                        foreach (PermissionRangeInfo permissionInfo in GetPermissions(box.AssociatedInline))
                        {
                            int count;
                            rangeCount.TryGetValue(permissionInfo, out count);
                            count++;
                            rangeCount[permissionInfo] = count;
                        }
                    }
                }

                // Example: three selected inlines, with permission P covering all three and Q
                // covering two, return only P. The filter is lazy and is evaluated when the caller
                // enumerates it.
                return rangeCount.Where(x => x.Value == totalCount).Select(x => x.Key);
            }
        }

        #endregion

        #region Bookmarks

        /// <summary>
        /// The name is taken out of the reserved set because a bookmark now uses it, so
        /// GenerateBookmarkName can check it against the cache instead.
        /// </summary>
        internal BookmarkRangeStart InsertBookmarkPublicSubstitute(DocumentPosition startPosition, DocumentPosition endPosition, string bookmarkName)
        {
            BookmarkRangeStart bookmarkStart = new BookmarkRangeStart(bookmarkName);
            this.generatedUnusedBookmarkNames.Remove(bookmarkName);

            BookmarkRangeEnd bookmarkEnd = new BookmarkRangeEnd();
            InsertAnnotationRange(startPosition, endPosition, bookmarkStart, bookmarkEnd);

            return bookmarkStart;
        }

        /// <summary>
        /// Returns a new list filled from the bookmark cache, after forcing layout, so changes to
        /// the cache do not alter a list already handed out.
        /// </summary>
        public IEnumerable<BookmarkRangeStart> GetAllBookmarks()
        {
            this.EnsureDocumentMeasuredAndArranged();
            List<BookmarkRangeStart> list = new List<BookmarkRangeStart>();
            list.AddRange(this.bookmarksCache.Values);
            return list;
        }

        /// <summary>
        /// Looks the name up in the bookmark cache after forcing layout; it returns null when no
        /// bookmark has that name.
        /// </summary>
        public BookmarkRangeStart GetBookmarkByName(string bookmarkName)
        {
            this.EnsureDocumentMeasuredAndArranged();
            BookmarkRangeStart bookmark = null;
            this.bookmarksCache.TryGetValue(bookmarkName, out bookmark);
            return bookmark;
        }

        /// <summary>
        /// Moves caret to position that is after the bookmark range start position
        /// </summary>
        /// <param name="bookmarkName">The bookmark name</param>
        public void GoToBookmark(string bookmarkName)
        {
            BookmarkRangeStart bookmark = this.GetBookmarkByName(bookmarkName);
            if (bookmark != null)
            {
                this.GoToBookmark(bookmark);
            }
        }

        /// <summary>
        /// Moves caret to position that is after the bookmark range start position
        /// </summary>
        /// <param name="bookmarkStart">The bookmark start</param>
        public void GoToBookmark(BookmarkRangeStart bookmarkStart)
        {
            // All three caret moves run with validation suspended, and the finally block restores
            // it even if a move throws.
            this.CaretPosition.SuspendPositionValidation();
            try
            {
                this.CaretPosition.MoveToStartOfDocumentElement(bookmarkStart.End);
                this.CaretPosition.MoveToStartOfDocumentElement(bookmarkStart);
                this.CaretPosition.MoveToNext();
            }
            finally
            {
                this.CaretPosition.ResumePositionValidation();
            }
        }

        /// <summary>
        /// Builds a name from the prefix and a number, and raises the number until no bookmark and
        /// no earlier generated name uses it. Example: prefix "_Ref" and a start of 1000 give
        /// "_Ref1000", or "_Ref1001" if that name is taken.
        /// </summary>
        internal string GenerateBookmarkName(string prefix)
        {
            DateTime referenceDate = new DateTime(2012, 1, 1);
            // The starting number is the absolute count of whole seconds between a fixed reference
            // date and the current time, so it changes from one call to another.
            TimeSpan timeSpan = referenceDate - DateTime.Now;
            int index = Math.Abs((int)timeSpan.TotalSeconds);
            string bookmarkName = prefix + index.ToString();
            while (this.GetBookmarkByName(bookmarkName) != null || this.generatedUnusedBookmarkNames.Contains(bookmarkName))
            {
                index = index + 1;
                index = Math.Abs(index);
                bookmarkName = prefix + index.ToString();
            }

            // The name is reserved so a second call made before the first bookmark is inserted
            // cannot return the same name.
            this.generatedUnusedBookmarkNames.Add(bookmarkName);

            return bookmarkName;
        }

        #endregion

        #region Hyperlinks

        /// <summary>
        /// The HyperlinkInfo goes on the start marker, and the range is inserted through the shared
        /// InsertAnnotationRange path.
        /// </summary>
        internal HyperlinkRangeStart InsertHyperlinkPublicSubstitute(DocumentPosition startPosition, DocumentPosition endPosition, HyperlinkInfo hyperlinkInfo)
        {
            HyperlinkRangeStart hyperlinkStart = new HyperlinkRangeStart();
            HyperlinkRangeEnd hyperlinkEnd = new HyperlinkRangeEnd();
            hyperlinkStart.HyperlinkInfo = hyperlinkInfo;

            InsertAnnotationRange(startPosition, endPosition, hyperlinkStart, hyperlinkEnd);

            return hyperlinkStart;
        }
        #endregion
    }
}
