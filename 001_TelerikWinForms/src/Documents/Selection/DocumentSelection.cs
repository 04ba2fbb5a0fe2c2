/*
 * Keeps the selection of one RadDocument as a list of ranges, and lets callers start, extend,
 * replace or clear those ranges. It can read text, layout boxes, paragraphs and annotation markers
 * out of the selection, build the highlight geometry, and copy the selection into a fragment or a
 * new document. Most methods that change the selection check that each position has an
 * InlineBoxPositionHandler, then call CallOnSelectionChanging and merge the ranges. They edit the
 * last range, drop ranges that overlap it, split again and call CallOnSelectionChanged. Both
 * notifications go through selectionEventsCounter, so BeginUpdate and EndUpdate can hold them
 * back. OnSelectionChanged clears four lazy flags, so the read-only, permission and non-deletable
 * queries recompute only after the selection has changed.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.RichTextEditor.UI;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Selection
{
    /// <summary>
    /// The last range in the collection is the active one: AddSelectionEnd and ChangeLastRange
    /// always edit that range, and the other ranges stay as extra selections.
    /// </summary>
    public class DocumentSelection
	{
        #region Fields

        /// <summary>
        /// Each pair below holds a lazily computed answer and its validity flag. InvalidateCaches
        /// clears the flags, and the matching Update method recomputes the value and sets the flag
        /// again.
        /// </summary>
        bool isContainsReadOnlyRangesCacheValid;
        bool containsReadOnlyRangesCache;

        bool isHasWrappingReadOnlyRangesCacheValid;
        bool hasWrappingReadOnlyRangesCache;

        bool isContainsProtectedPermissionRangesCacheValid;
        bool containsProtectedPermissionRangesCache;

        bool isContainsNonDeletableRangesCacheValid;
        bool containsNonDeletableRangesCache;

        /// <summary>
        /// Created once in the constructor and never replaced; every method here changes the
        /// selection through this collection.
        /// </summary>
        readonly SelectionRangeCollection ranges;
        readonly RadDocument document;
        /// <summary>
        /// Wraps OnSelectionChanging and OnSelectionChanged, so every notification is raised
        /// through it and can be suspended.
        /// </summary>
        readonly SuspendChangingAndChangedActionCounter selectionEventsCounter;

		#endregion

		#region Events

		public event EventHandler SelectionChanging;
		public event EventHandler SelectionChanged;

		#endregion

		#region Properties

		/// <summary>The range the user works in now (the last one added); null when there is none.</summary>
		public DocumentSelectionRange ActiveRange
		{
			// Each read wraps the last range in a new DocumentSelectionRange object, so two reads
			// never return the same reference.
			get { return this.Ranges.Last == null ? null : new DocumentSelectionRange(this.Ranges.Last); }
		}

		public SelectionRangeCollection Ranges
		{
			get { return this.ranges; }
		}

		public bool IsEmpty
		{
			// Tests Count, while Clear also checks InternalCount on its own, so the two counts are
			// treated as separate here.
			get { return this.Ranges.Count == 0; }
		}

        internal bool IsOnlyImageSelected
        {
            get
            {
                // False when GetSelectedSingleInline returns null, that is when the selection is
                // not exactly one inline.
                return this.GetSelectedSingleInline() is ImageInline;
            }
        }

		#endregion

		public DocumentSelection(RadDocument document)
		{
			this.document = document;
			this.ranges = new SelectionRangeCollection();
			// The counter receives the two virtual notifiers, so subclasses that override them are
			// still driven by the counter.
			this.selectionEventsCounter = new SuspendChangingAndChangedActionCounter(OnSelectionChanging, OnSelectionChanged);
		}

		public void SetSelectionStart(DocumentPosition position)
		{
			// A position with any other handler is ignored without notice; the current ranges stay
			// as they are.
			bool positionIsValid = position.CurrentPositionHandler is InlineBoxPositionHandler;

			if (!positionIsValid)
			{
				return;
			}

            // Changing and changed are raised only when there was something to clear. Adding the
            // new range below raises neither, so a later AddSelectionEnd is what reports the new
            // selection.
            bool rangesCountIsGreaterThanZero = this.ranges.Count > 0;

            if (rangesCountIsGreaterThanZero)
            {
                this.CallOnSelectionChanging();
            }
			
			this.ranges.Clear();
            
            if (rangesCountIsGreaterThanZero)
            {
                this.CallOnSelectionChanged();
            }

            // The new range has only a start; its end is filled in later by AddSelectionEnd or
            // ChangeLastRange.
            SelectionRange newSelectionBlock = CreateNewSelectionBlock(position);
            this.ranges.AddSelectionRange(newSelectionBlock);
		}

		private static SelectionRange CreateNewSelectionBlock(DocumentPosition position)
		{
            // Only StartPosition is set here, and only from the given position.
            SelectionRange range = new SelectionRange();
            range.StartPosition = new DocumentPosition(position, true);
			return range;
		}

		/// <summary>
		/// Adds another range next to the existing ones instead of replacing them; it raises no
		/// notifications of its own.
		/// </summary>
		public void AddSelectionStart(DocumentPosition position)
		{
			bool positionIsValid = position.CurrentPositionHandler is InlineBoxPositionHandler;
			if (!positionIsValid)
			{
				return;
			}

			// The merge before the edit and the split after it are the same pair used by every
			// other method here that changes ranges.
			this.Ranges.MergeSelectionRanges();
			this.Ranges.ClearInvalidBlocks();

			// Any existing range that holds the new start is dropped, so the new range does not
			// begin inside an older one.
			this.Ranges.RemoveWhere(range => range.ContainsPosition(position));

			SelectionRange newSelectionBlock = CreateNewSelectionBlock(position);
            this.ranges.AddSelectionRange(newSelectionBlock);

			this.Ranges.SplitSelectionRanges();
		}

		public void AddSelectionEnd(DocumentPosition position)
		{
            AddSelectionEndInternal(position, false, false);
        }

        /// <summary>
        /// Moves the free end of the last range to the given position and returns that end once the
        /// range has been put in order. Example: start at 10, then drag to 4. EndPosition becomes
        /// 4, the swap makes Start 4 and End 10 with IsReversed true, and 4 is returned. A later
        /// drag to 12 sets StartPosition to 12, the swap gives 10 and 12 with IsReversed false, and
        /// 12 is returned.
        /// </summary>
        internal DocumentPosition AddSelectionEndInternal(DocumentPosition position, bool shouldExpandRanges, bool isLastParagraphSymbolSelected = false)
        {
            bool positionIsValid = position.CurrentPositionHandler is InlineBoxPositionHandler;
            if (!positionIsValid)
            {
                return position;
            }

            // With no range there is no anchor to extend from, so the position comes back
            // unchanged and nothing is raised.
            if (this.ranges.InternalCount == 0)
            {
                return position;
            }

            this.CallOnSelectionChanging();

            this.Ranges.MergeSelectionRanges();

            // The range keeps its own DocumentPosition object built from the caller's position.
            DocumentPosition documentPosition = new DocumentPosition(position, true);

            SelectionRange lastSelectionBlock = this.ranges.InternalLast;
            // When the range is reversed, the anchor sits at EndPosition and the moving end is
            // StartPosition, so StartPosition is the end that gets updated.
            if (lastSelectionBlock.IsReversed)
            {
                lastSelectionBlock.StartPosition = documentPosition;
            }
            else
            {
                lastSelectionBlock.EndPosition = documentPosition;
            }
            // This flag is overwritten on every call; the public AddSelectionEnd always sets it to
            // false.
            lastSelectionBlock.IsLastParagraphSymbolSelected = isLastParagraphSymbolSelected;

            ReverseIfStartIsBeforeEnd(lastSelectionBlock);

            // Validity is checked only after the ends are in order.
            this.Ranges.UpdateBlockIsValid(lastSelectionBlock);

            // Only internal callers that pass true get the table cell and annotation expansions.
            if (shouldExpandRanges)
            {
                // The cell expansion runs first, so the annotation expansion sees the start
                // position it may have moved.
                ExpandRangeIfContainsCellEnd(lastSelectionBlock);
                ExpandRangeAccordingToAnnotationRanges(lastSelectionBlock);
            }

            // Any other range that now overlaps the edited range is removed, so the ranges never
            // overlap after the edit.
            this.Ranges.RemoveWhere((range) => range != lastSelectionBlock && AreRangesOverlapping(lastSelectionBlock, range));

            this.Ranges.SplitSelectionRanges();

            this.CallOnSelectionChanged();

            // Returns the moving end, which can differ from the given position when an expansion
            // moved the ends.
            return lastSelectionBlock.IsReversed ? lastSelectionBlock.StartPosition : lastSelectionBlock.EndPosition;
        }

        /// <summary>
        /// Widens the range so that a field, or an annotation range that cannot be edited or
        /// deleted, is never cut off at only one end. It fetches the matching annotation ranges
        /// that hold the start inline and the end inline, in the order
        /// GetContainingAnnotationRanges gives them.
        /// </summary>
        void ExpandRangeAccordingToAnnotationRanges(SelectionRange range)
        {
            InlineLayoutBox startBox = range.StartPosition.GetCurrentInlineBox();
            InlineLayoutBox endBox = range.EndPosition.GetCurrentInlineBox();

            var containingStartRanges = this.document.GetContainingAnnotationRanges<AnnotationRangeStart>(startBox.AssociatedInline, ShouldExpandSelectionArroundAnnotationRange, false)
                                                     .ToList();

            var containingEndRanges = this.document.GetContainingAnnotationRanges<AnnotationRangeStart>(endBox.AssociatedInline, ShouldExpandSelectionArroundAnnotationRange, false)
                                                   .ToList();

            // Drops the leading entries both lists share. Example: start list [A, B] and end list
            // [A] become [B] and [], so the start is moved to B's start and the end stays where it
            // is.
            while (containingStartRanges.Count > 0 && containingEndRanges.Count > 0 &&
                   containingStartRanges.First() == containingEndRanges.First())
            {
                containingStartRanges.RemoveAt(0);
                containingEndRanges.RemoveAt(0);
            }

            AnnotationRangeStart startRangeToExpandFrom = containingStartRanges.FirstOrDefault();
            AnnotationRangeStart endRangeToExpandFrom = containingEndRanges.FirstOrDefault();

            bool shouldSkipPositions = startRangeToExpandFrom != null && startRangeToExpandFrom.SkipPositionsInRange;
            // After the loop the two first entries differ unless both are null, so nothing moves
            // only when both lists were emptied.
            bool shouldUpdatePositions = startRangeToExpandFrom != endRangeToExpandFrom || shouldSkipPositions;

            if (shouldUpdatePositions)
            {
                AnnotationRangeStart startAnnotation = null;
                AnnotationRangeEnd endAnnotation = null;

                // When both ends sit in different ranges, the start goes to the start range. The
                // end goes past whichever of the two end markers comes later by hierarchical
                // index, so both ranges end up fully inside the selection.
                if (startRangeToExpandFrom != null && endRangeToExpandFrom != null)
                {
                    startAnnotation = startRangeToExpandFrom;

                    var startRangeHierarchicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(startRangeToExpandFrom.End.FirstLayoutBox, 0);
                    var endRangeHierarchicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(endRangeToExpandFrom.End.FirstLayoutBox, 0);
                    if (startRangeHierarchicalIndex.CompareTo(endRangeHierarchicalIndex) > 0)
                    {
                        endAnnotation = startRangeToExpandFrom.End;
                    }
                    else
                    {
                        endAnnotation = endRangeToExpandFrom.End;
                    }
                }
                else if (startRangeToExpandFrom != null)
                {
                    startAnnotation = startRangeToExpandFrom;
                }
                else
                {
                    // Reached only when the start range is null and the end range is not, because
                    // the two differ.
                    endAnnotation = endRangeToExpandFrom.End;
                }

                if (startAnnotation != null)
                {
                    range.StartPosition.MoveToStartOfDocumentElement(startAnnotation);
                }

                if (endAnnotation != null)
                {
                    range.EndPosition.MoveToStartOfDocumentElement(endAnnotation);
                    // The step past the end marker puts the marker itself inside the selection.
                    range.EndPosition.MoveToNext();
                }
            }
        }

        private static bool ShouldExpandSelectionArroundAnnotationRange(AnnotationRangeStart rangeStart)
        {
            // Field ranges, and ranges that are not editable or not deletable, are the ones the
            // selection must cover whole.
            return rangeStart is FieldRangeStartBase || !rangeStart.IsRangeEditable || !rangeStart.IsRangeDeletable;
        }

        /// <summary>
        /// Replaces both ends of the last range at once, with the same merge, overlap removal and
        /// split as AddSelectionEndInternal, but with no expansions.
        /// </summary>
        internal void ChangeLastRange(DocumentPosition start, DocumentPosition end)
        {
            bool positionIsValid = start.CurrentPositionHandler is InlineBoxPositionHandler && end.CurrentPositionHandler is InlineBoxPositionHandler;
            if (!positionIsValid)
            {
                return;
            }

            if (this.ranges.InternalCount == 0)
            {
                return;
            }

            this.CallOnSelectionChanging();

            this.Ranges.MergeSelectionRanges();

            DocumentPosition startPosition;
            DocumentPosition endPosition;
            // The ends are put in order here, so the swap below never fires and IsReversed keeps
            // its previous value; equal ends give an empty range.
            if (end > start)
            {
                startPosition = new DocumentPosition(start, true);
                endPosition = new DocumentPosition(end, true);
            }
            else
            {
                startPosition = new DocumentPosition(end, true);
                endPosition = new DocumentPosition(start, true);
            }

            SelectionRange lastSelectionBlock = this.ranges.InternalLast;
            lastSelectionBlock.StartPosition = startPosition;
            lastSelectionBlock.EndPosition = endPosition;

            ReverseIfStartIsBeforeEnd(lastSelectionBlock);

            this.Ranges.UpdateBlockIsValid(lastSelectionBlock);

            this.Ranges.RemoveWhere((range) => range != lastSelectionBlock && AreRangesOverlapping(lastSelectionBlock, range));

            this.Ranges.SplitSelectionRanges();

            this.CallOnSelectionChanged();
        }

        /// <summary>
        /// Selects from the start marker through the end marker; the MoveToNext step puts the end
        /// marker inside the range.
        /// </summary>
        public void SelectAnnotationRange(AnnotationRangeStart annotationStart)
        {
            var start = new DocumentPosition(this.document.DocumentLayoutBox, true);
            start.MoveToStartOfDocumentElement(annotationStart);

            var end = new DocumentPosition(this.document.DocumentLayoutBox, true);
            end.MoveToStartOfDocumentElement(annotationStart.End);
            end.MoveToNext();

            // The range replaces whatever was selected before.
            this.Clear();
            this.AddSelectionStart(start);
            this.AddSelectionEnd(end);
        }

		/// <summary>
		/// True when any range holds the position; an empty selection is always false.
		/// </summary>
		internal bool ContainsPosition(DocumentPosition position)
		{
			if (this.IsEmpty)
			{
				return false;
			}

            using (var enumerator = this.Ranges.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    var range = enumerator.Current;
                    if (RangeContainsPosition(range, position))
                    {
                        return true;
                    }
                }
            }
            

			return false;
		}

        /// <summary>
        /// The text test is half-open: with Start 5 and End 9, position 5 is inside and 9 is not. A
        /// range that selects a whole element also holds any position whose inline box has that
        /// element as an ancestor in the layout tree.
        /// </summary>
        static bool RangeContainsPosition(SelectionRange range, DocumentPosition position)
        {
            if (range.StartPosition <= position && range.EndPosition > position)
            {
                return true;
            }

            if (range.SelectedElement != null)
            {
                LayoutBox parent = position.GetCurrentInlineBox();
                while (parent != null)
                {
                    if (parent.AssociatedDocumentElement == range.SelectedElement)
                    {
                        return true;
                    }
                    parent = parent.Parent;
                }
            }

            return false;
        }

        /// <summary>
        /// When the start paragraph lies in a table cell and the end paragraph has a different
        /// parent, the start is pulled back to the first position of its cell. The end is not
        /// changed.
        /// </summary>
        private void ExpandRangeIfContainsCellEnd(SelectionRange range)
        {
            var start = range.StartPosition.GetCurrentParagraphBox().AssociatedParagraph;
            var end = range.EndPosition.GetCurrentParagraphBox().AssociatedParagraph;

            bool belongToDifferentCell = start.Parent is TableCell && start.Parent != end.Parent;
            if (belongToDifferentCell)
            {
                range.StartPosition.MoveToFirstPositionInTableCell();
            }
        }

        /// <summary>
        /// True when the second range starts inside the first, ends inside the first, or covers it
        /// whole. Ranges that only touch do not count: with a first range of 5 to 9, a second range
        /// of 9 to 12 or 1 to 5 is not overlapping.
        /// </summary>
        bool AreRangesOverlapping(SelectionRange firstRange, SelectionRange secondRange)
        {
            if (secondRange.StartPosition >= firstRange.StartPosition
                && secondRange.StartPosition < firstRange.EndPosition)
            {
                return true;
            }

            if (secondRange.EndPosition > firstRange.StartPosition
                && secondRange.EndPosition <= firstRange.EndPosition)
            {
                return true;
            }

            if (secondRange.StartPosition <= firstRange.StartPosition
                && secondRange.EndPosition >= firstRange.EndPosition)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Swaps the ends only when the start lies after the end, and flips IsReversed each time,
        /// so IsReversed tracks which end is the anchor.
        /// </summary>
        void ReverseIfStartIsBeforeEnd(SelectionRange selectionBlock)
        {
            if (selectionBlock.StartPosition > selectionBlock.EndPosition)
            {
                var tempToSave = selectionBlock.StartPosition;
                selectionBlock.StartPosition = selectionBlock.EndPosition;
                selectionBlock.EndPosition = tempToSave;
                selectionBlock.IsReversed = !selectionBlock.IsReversed;
            }
        }

        /// <summary>
        /// Returns the box text from startIndex, and a length of -1 means to the end. Example: text
        /// "Hello" with startIndex 2 gives length 3 and "llo". A list-item prefix is added only
        /// when lists are wanted, the slice starts at 0, and the box is the first child of the
        /// paragraph's first layout box in a list paragraph.
        /// </summary>
        static string GetInlineBoxTextSubstring(InlineLayoutBox inlineBox, bool includeListsText, int startIndex = 0, int length = -1)
        {
            string prefixText = string.Empty;

            if (includeListsText && startIndex == 0 && inlineBox.IsFirstBox && inlineBox.Parent != null)
            {
                // The parent of a first box is cast to a paragraph box, so it must be one.
                var paragraphBox = ((ParagraphLayoutBox)inlineBox.Parent);
                var paragraph = paragraphBox.AssociatedParagraph;
                if (paragraph.IsInList && paragraph.GetAssociatedLayoutBoxes().First().ChildLayoutBoxes.First == inlineBox)
                {
                    prefixText = paragraph.GetRootDocument().ListManager.GetListItemString(paragraph, false);
                }
            }

            var text = Span.GetInlineBoxText(inlineBox, true);
            if (length == -1)
            {
                length = text.Length - startIndex;
            }

            return prefixText + text.Substring(startIndex, length);
        }

		public string GetSelectedText()
		{
            return this.GetSelectedText(true);
        }

        /// <summary>
        /// Joins the text of the ranges with "\r\n" between them, with none before the first; an
        /// empty selection gives an empty string.
        /// </summary>
        internal string GetSelectedText(bool includeListsText)
        {
            StringBuilder result = new StringBuilder();
            foreach (var range in this.Ranges)
            {
                if (result.Length > 0)
                {
                    result.Append("\r\n");
                }
                result.Append(GetTextInRange(range, includeListsText));
            }

            return result.ToString();
        }

        /// <summary>
        /// Builds a temporary range that is not added to any selection, only to reuse the per-range
        /// text logic.
        /// </summary>
        internal static string GetTextInRange(DocumentPosition fromPosition, DocumentPosition toPosition,
            bool includeListsText = true)
        {
            SelectionRange range = new SelectionRange();
            range.StartPosition = fromPosition;
            range.EndPosition = toPosition;
            return GetTextInRange(range, includeListsText);
        }

        /// <summary>
        /// When both ends fall in one inline box, the result is the slice between their span
        /// offsets; start 2 and end 5 give 3 characters. Otherwise it joins the tail of the first
        /// box, each whole box in between and the head of the last box.
        /// </summary>
        static string GetTextInRange(SelectionRange selectionBlock, bool includeListsText)
		{
			StringBuilder result = new StringBuilder();

			// A new DocumentPosition object is advanced here, so the range's own StartPosition is
			// not moved.
			DocumentPosition relativePosition = new DocumentPosition(selectionBlock.StartPosition);
			DocumentPosition endPos = selectionBlock.EndPosition;
			
			if (relativePosition.GetCurrentInlineBox() == endPos.GetCurrentInlineBox())
			{
				int startIndex = relativePosition.GetCurrentPositionInSpan();
				int length = endPos.GetCurrentPositionInSpan() - startIndex;
				result.Append(GetInlineBoxTextSubstring(relativePosition.GetCurrentInlineBox(), includeListsText, startIndex, length));
				
				return result.ToString();
			}

			string inlineBoxText = GetInlineBoxTextSubstring(relativePosition.GetCurrentInlineBox(), includeListsText,
				relativePosition.GetCurrentPositionInSpan());
			result.Append(inlineBoxText);

			relativePosition.MoveToNextInline();
			// Boxes are compared, not offsets. The loop stops on reaching the end box, or when no
			// next inline exists.
			while (!PositionsAreEqual(relativePosition, endPos))
			{
				result.Append(GetInlineBoxTextSubstring(relativePosition.GetCurrentInlineBox(), includeListsText));
				if (!relativePosition.MoveToNextInline())
				{
					break;
				}
			}

			inlineBoxText = GetInlineBoxTextSubstring(endPos.GetCurrentInlineBox(), includeListsText, 0,
				endPos.GetCurrentPositionInSpan());
			result.Append(inlineBoxText);
			return result.ToString();
		}

        /// <summary>
        /// Matches GetSelectedBoxesInRange, which returns nothing for a range with an end anchored
        /// to the next formatting symbol.
        /// </summary>
        public bool CanGetSelectedBoxes
        {
            get
            {
                foreach (var range in this.Ranges)
                {
                    if (range.StartPosition.IsAnchoredToNextFormattingSymbol || range.EndPosition.IsAnchoredToNextFormattingSymbol)
                    {
                        return false;
                    }
                }

                return true;
            }
        }

		public IEnumerable<InlineLayoutBox> GetSelectedBoxes()
		{
			return GetSelectedBoxes<InlineLayoutBox>(this.Ranges);
		}

		public IEnumerable<T> GetSelectedBoxes<T>() where T : InlineLayoutBox
		{
            return GetSelectedBoxes<T>(this.Ranges);
		}

        /// <summary>
        /// Runs lazily: the boxes of each range come one range after another, in collection order.
        /// </summary>
        internal static IEnumerable<T> GetSelectedBoxes<T>(SelectionRangeCollection rangeCollection) where T : InlineLayoutBox
        {
            if (rangeCollection.Count == 0)
            {
                yield break;
            }

            foreach (var currentRange in rangeCollection)
            {
                foreach (var item in GetSelectedBoxesInRange<T>(currentRange))
                {
                    yield return item;
                }
            }
        }

        /// <summary>
        /// Walks from the start box to the end box with MoveToNextInline, yielding each box of type
        /// T that passes the filter. An end that is anchored to a formatting symbol yields nothing
        /// at all.
        /// </summary>
        internal static IEnumerable<T> GetSelectedBoxesInRange<T>(SelectionRange selectionRange, System.Func<T, bool> filter = null)
            where T : InlineLayoutBox
        {
            var startPosition = selectionRange.StartPosition;
            var endPos = selectionRange.EndPosition;

            if (startPosition.IsAnchoredToNextFormattingSymbol
                || endPos.IsAnchoredToNextFormattingSymbol)
            {
                yield break;
            }

            DocumentPosition position = new DocumentPosition(startPosition);
            while (!PositionsAreEqual(position, endPos))
            {
                T currentInlineBox = position.CurrentPositionHandler.Box as T;
                if (currentInlineBox != null && (filter == null || filter.Invoke(currentInlineBox)))
                {
                    yield return currentInlineBox;
                }

                // When the document runs out of inlines, the walk ends without checking the end
                // box.
                if (!position.MoveToNextInline())
                {
                    yield break;
                }
            }

            // The end box is included only when the loop never ran, so start and end share a box,
            // or when the end lies past the box's first offset. An end at offset 0 of box X leaves
            // X out.
            if (PositionsAreEqual(position, selectionRange.StartPosition) || endPos.GetCurrentPositionInSpan() != 0)
            {
                bool currentBoxIsValid = position.CurrentPositionHandler.Box is T;
                if (!currentBoxIsValid)
                {
                    // A final box that is not a T ends the sequence without yielding.
                    yield break;
                }

                T currentInlineBox = (T)position.CurrentPositionHandler.Box;
                if (filter == null || filter.Invoke(currentInlineBox))
                {
                    yield return currentInlineBox;
                }
            }
        }

		/// <summary>
		/// Notifications are raised only when IsEmpty is false. Otherwise any leftover ranges
		/// counted by InternalCount are cleared without raising anything.
		/// </summary>
		public void Clear()
		{
			if (this.IsEmpty)
			{
				if (this.ranges.InternalCount > 0)
				{
					this.ranges.Clear();
				}
				return;
			}

			this.CallOnSelectionChanging();
			this.ranges.Clear();
			this.CallOnSelectionChanged();
		}

        /// <summary>
        /// Equal means same inline box; the offsets inside the box are not compared.
        /// </summary>
        static bool PositionsAreEqual(DocumentPosition position, DocumentPosition endPos)
        {
            return position.CurrentPositionHandler.Box == endPos.CurrentPositionHandler.Box;
        }

        static LayoutBox GetPositionParentBox(DocumentPosition position)
        {
            // Returns null for positions not backed by an inline box handler.
            InlineBoxPositionHandler handler = position.CurrentPositionHandler as InlineBoxPositionHandler;
            if (handler == null)
            {
                return null;
            }

            return DocumentStructureCollection.GetParent(handler.Box);
        }

        public Geometry GetFullSelectionGeometry()
        {
            // A rectangle at the origin sized float.MaxValue each way, so the visibility test
            // excludes only boxes lying wholly above or left of the origin.
            return GetVisibleSelectionGeometry(new RectangleF(0, 0, float.MaxValue, float.MaxValue));
        }

        /// <summary>
        /// A range that selects a table row gets one highlight per cell, and any other element
        /// range highlights that element's layout boxes. Text ranges are split into paragraph and
        /// table pieces, and each piece is drawn as an element or as a run of paragraphs.
        /// </summary>
        public Geometry GetVisibleSelectionGeometry(RectangleF visibleRectangle)
        {
            PathGeometry result = new PathGeometry();
            SelectionUiPathBuilder pathBuilder = new SelectionUiPathBuilder(result);
            
            foreach (var selectionBlock in this.Ranges)
            {
                if (selectionBlock.SelectedElement != null)
                {
                    if (selectionBlock.SelectedElement is TableRow)
                    {
                        foreach (var cell in ((TableRow)selectionBlock.SelectedElement).Cells)
                        {
                            CreateGeometryForSelectedElement(cell, visibleRectangle, pathBuilder);
                        }
                    }
                    else
                    {
                        CreateGeometryForSelectedElement(selectionBlock.SelectedElement, visibleRectangle, pathBuilder);
                    }
                    continue;
                }

                List<SelectionRange> splitRanges = SelectionRangeCollection.SplitRangeToParagraphsAndTables(selectionBlock, false);
                foreach (var innerRange in splitRanges)
                {
                    if (innerRange.SelectedElement != null)
                    {
                        CreateGeometryForSelectedElement(innerRange.SelectedElement, visibleRectangle, pathBuilder);
                        continue;
                    }

                    CreateGeometryForParagraphsInRange(innerRange, visibleRectangle, pathBuilder);
                }
            }

            // Closes whatever figure is still open, so the last shape is part of the result.
            pathBuilder.CloseCurrentFigureAndStartNew();

            return result;
        }

        /// <summary>
        /// Each visible layout box of the element becomes its own closed figure; the first close
        /// ends any open text figure before the boxes are added.
        /// </summary>
        void CreateGeometryForSelectedElement(DocumentElement selectedElement, RectangleF visibleRectangle, SelectionUiPathBuilder pathBuilder)
        {
            pathBuilder.CloseCurrentFigureAndStartNew();
            foreach (var element in selectedElement.GetAssociatedLayoutBoxes())
            {
                var corectBoundingBox = element.ClippedControlBoundingRectangle;
                if (corectBoundingBox.IntersectsWith(visibleRectangle))
                {
                    pathBuilder.AddBoxSelection(element);
                    pathBuilder.CloseCurrentFigureAndStartNew();
                }
            }
        }

        /// <summary>
        /// The first paragraph is drawn from start to end position, middle paragraphs whole, and
        /// the last paragraph from its own start to the end position.
        /// </summary>
        void CreateGeometryForParagraphsInRange(SelectionRange innerRange, RectangleF visibleRectangle, SelectionUiPathBuilder pathBuilder)
        {
            DocumentPosition startPosition = new DocumentPosition(innerRange.StartPosition, false);
            DocumentPosition endPosition = new DocumentPosition(innerRange.EndPosition, false);
            
            // The end is moved one step when the range has the paragraph mark before a table or
            // the last paragraph of a section, so that mark is highlighted too.
            if (innerRange.ContainsParagraphSymbolBeforeTable || innerRange.IsLastParagraphInSectionSelected)
            {
                endPosition.MoveToNext();
            }

            // The parents of the inline boxes are cast to paragraph boxes, so both ends must sit
            // in paragraphs.
            var currentParagraphLayoutBox = (ParagraphLayoutBox)startPosition.GetCurrentInlineBox().Parent;
            var lastParagraphLayoutBox = (ParagraphLayoutBox)endPosition.GetCurrentInlineBox().Parent;

            RectangleF correctCoordinates = currentParagraphLayoutBox.ClippedControlBoundingRectangle;

            if (correctCoordinates.IntersectsWith(visibleRectangle))
            {
                pathBuilder.AddPositionParagraphSelection((ParagraphLayoutBox)currentParagraphLayoutBox,
                                                      startPosition,
                                                      endPosition);
            }

            bool moreThanOneParagraphsSelected = currentParagraphLayoutBox != lastParagraphLayoutBox;
            bool isParagraphInBoundingRectangle = false;

            LayoutBox currentParagraphParent = currentParagraphLayoutBox.Parent;
            // Paragraphs before the visible area are skipped. Once a visible paragraph has been
            // drawn, the first paragraph out of view stops the walk, on the rule that later
            // paragraphs stay out of view too.
            while (currentParagraphLayoutBox != null && currentParagraphLayoutBox != lastParagraphLayoutBox)
            {
                currentParagraphLayoutBox = (ParagraphLayoutBox)DocumentStructureCollection.GetNextElementOfSameType(currentParagraphLayoutBox);
                if (currentParagraphLayoutBox == null)
                {
                    break;
                }

                correctCoordinates = currentParagraphLayoutBox.ClippedControlBoundingRectangle;

                if (!correctCoordinates.IntersectsWith(visibleRectangle))
                {
                    if (isParagraphInBoundingRectangle)
                        break;
                    continue;
                }

                // Moving to a paragraph with a different parent layout box closes the figure, so
                // shapes are never joined across parents.
                if (currentParagraphLayoutBox.Parent != currentParagraphParent)
                {
                    pathBuilder.CloseCurrentFigureAndStartNew();
                    currentParagraphParent = currentParagraphLayoutBox.Parent;
                }
                isParagraphInBoundingRectangle = true;

                // The last paragraph is left out here because it is drawn only up to endPosition
                // below.
                if (currentParagraphLayoutBox != lastParagraphLayoutBox)
                {
                    pathBuilder.AddParagraphBoxSelection((ParagraphLayoutBox)currentParagraphLayoutBox);
                }
            }

            // Only when the range spans more than one paragraph; a single paragraph was drawn
            // whole by the first call.
            if (moreThanOneParagraphsSelected)
            {
                correctCoordinates = lastParagraphLayoutBox.ClippedControlBoundingRectangle;

                if (correctCoordinates.IntersectsWith(visibleRectangle))
                {
                    pathBuilder.AddPositionParagraphSelection(lastParagraphLayoutBox,
                                                              null,
                                                              endPosition, false);
                }
            }

            pathBuilder.CloseCurrentFigureAndStartNew();
        }

        public void SelectAll()
        {
            // The document must be laid out before positions can be placed at its first and last
            // points.
            document.EnsureDocumentMeasuredAndArranged();

            using (DocumentPosition position = new DocumentPosition(document.DocumentLayoutBox, false))
            using (DocumentPosition endPos = new DocumentPosition(document.DocumentLayoutBox, false))
            {
                endPos.MoveToLastPositionInDocument();

                // SetSelectionStart drops every existing range, so the result is one range
                // covering the document.
                this.SetSelectionStart(position);

                this.AddSelectionEnd(endPos);
            }
        }

        public void SelectTableRow(TableRow row)
        {
            // This outer pair wraps Clear and each cell add, which raise their own notifications
            // inside it; how the nested calls combine depends on the counter.
            this.CallOnSelectionChanging();

            if (row.GetRootDocument() != this.document)
            {
                throw new InvalidOperationException("Row must be from the same document.");
            }

            this.Clear();

            foreach (var cell in row.Cells)
            {
                this.AddTableCellToSelection(cell);
            }

            this.CallOnSelectionChanged();
        }

        /// <summary>
        /// In each row, picks the cell whose grid span covers the column. Example: a cell at grid
        /// column 1 with ColumnSpan 2 covers columns 1 and 2. A row with no cell over the column
        /// adds nothing.
        /// </summary>
        public void SelectTableColumn(Table table, int gridColumnIndex)
        {
            this.CallOnSelectionChanging();

            if (table.GetRootDocument() != this.document)
            {
                throw new InvalidOperationException("Cell must be from the same document.");
            }

            this.Clear();

            foreach (var row in table.Rows)
            {
                TableCell foundCell = null;
                foreach (var cell in row.Cells)
                {
                    if (gridColumnIndex >= cell.GridColumnIndex && gridColumnIndex < cell.GridColumnIndex + cell.ColumnSpan)
                    {
                        foundCell = cell;
                        break;
                    }
                }

                if (foundCell != null)
                {
                    this.AddTableCellToSelection(foundCell);
                }
            }

            this.CallOnSelectionChanged();
        }

        public void SelectTableColumn(TableCell cell)
        {
            // Uses the cell's first grid column, so a cell that spans several columns selects the
            // column where it starts.
            this.SelectTableColumn(cell.Row.Table, cell.GridColumnIndex);
        }

        public void AddTableCellToSelection(TableCell cell)
        {
            this.AddDocumentElementToSelection(cell);
        }

        internal void AddDocumentElementToSelection(DocumentElement element)
        {
            // Table cells, rows and tables become element ranges; any other element becomes a text
            // range from its start to just past its end.
            if (element is TableCell || element is TableRow || element is Table)
            {
                CreateRangeForElementAndAddToSelection(element);
                return;
            }
            
            // The same position object is moved for the start and then for the end, in that order.
            DocumentPosition position = new DocumentPosition(this.document);
            position.MoveToStartOfDocumentElement(element);
            this.AddSelectionStart(position);

            position.MoveToEndOfDocumentElement(element);
            // The step past the element's end puts its last position inside the range.
            position.MoveToNext();
            this.AddSelectionEnd(position);
        }

        private void CreateRangeForElementAndAddToSelection(DocumentElement element)
        {
            SelectionRange newRange = this.Ranges.CreateSelectionRangeForDocumentElement(element);
            this.AddSelectionRange(newRange, true);
        }

        internal void AddSelectionRange(SelectionRange range)
        {
            this.AddSelectionRange(range, false);
        }

        /// <summary>
        /// Without merging, the range is simply appended and checked for validity. With merging,
        /// ranges that overlap the new one are also removed before the split.
        /// </summary>
        internal void AddSelectionRange(SelectionRange newRange, bool mergeAndSplitRanges)
        {
            this.CallOnSelectionChanging();

            if (mergeAndSplitRanges)
            {
                this.Ranges.MergeSelectionRanges();
            }

            this.Ranges.AddSelectionRange(newRange);
            this.Ranges.UpdateBlockIsValid(newRange);

            if (mergeAndSplitRanges)
            {
                this.Ranges.RemoveWhere((range) => range != newRange && AreRangesOverlapping(newRange, range));

                this.Ranges.SplitSelectionRanges();
            }

            this.CallOnSelectionChanged();
        }

        /// <summary>
        /// Replaces the whole selection with one range from start to end.
        /// </summary>
        internal void SetSelection(DocumentPosition start, DocumentPosition end)
        {
            this.SetSelectionStart(start);
            this.AddSelectionEnd(end);
        }

        /// <summary>
        /// Pins both ends of each range to the next formatting symbol. While pinned,
        /// GetSelectedBoxes yields nothing for those ranges and CanGetSelectedBoxes is false, until
        /// RemoveSelectionPositionsAnchor runs.
        /// </summary>
        public void AnchorSelectionPositions()
        {
            foreach (var range in this.Ranges)
            {
                range.StartPosition.AnchorToNextFormattingSymbol();
                range.EndPosition.AnchorToNextFormattingSymbol();
            }
        }

        public void RemoveSelectionPositionsAnchor()
        {
            foreach (var range in this.Ranges)
            {
                range.StartPosition.RemoveAnchorFromNextFormattingSymbol();
                range.EndPosition.RemoveAnchorFromNextFormattingSymbol();
            }
        }

        /// <summary>
        /// Suspends notifications through the counter; pair each call with EndUpdate.
        /// </summary>
        public void BeginUpdate()
        {
            this.selectionEventsCounter.Suspend();
        }

        public void EndUpdate()
        {
            // Resumes with true, so the counter is asked to report the changes held back during
            // the update.
            this.selectionEventsCounter.Resume(true);
        }

        [Obsolete("Use BeginUpdate() method instead.")]
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public void BeginUpdate(bool notifyChanges)
        {
            // Raises changing right away, before the counter is suspended.
            if (notifyChanges)
            {
                this.CallOnSelectionChanging();
            }
            this.selectionEventsCounter.Suspend();
        }

        [Obsolete("Use EndUpdate() method instead.")]
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public void EndUpdate(bool notifyChanged)
        {
            this.selectionEventsCounter.Resume(notifyChanged);
        }

        /// <summary>
        /// The new document is measured and arranged at the maximum size before the insert and
        /// again after it; an empty selection returns it empty but laid out.
        /// </summary>
        public RadDocument CreateDocumentFromSelection(bool replaceFieldsWithResults = false)
        {
            RadDocument result = new RadDocument();
            result.Measure(RadDocument.MAX_DOCUMENT_SIZE);
            result.Arrange(new RectangleF(PointF.Empty, RadDocument.MAX_DOCUMENT_SIZE));

            if (this.IsEmpty)
            {
                return result;
            }

            DocumentFragment elementToCopy = null;

            // With field replacement the copy holds each field's result in place of the field.
            if (replaceFieldsWithResults)
            {
                elementToCopy = this.CopySelectedDocumentElementsWithFieldResults();
            }
            else
            {
                elementToCopy = this.CopySelectedDocumentElements();
            }

            result.InsertFragmentPublicSubstitute(elementToCopy);

            result.Measure(RadDocument.MAX_DOCUMENT_SIZE);
            result.Arrange(new RectangleF(PointF.Empty, RadDocument.MAX_DOCUMENT_SIZE));

            return result;
        }

        /// <summary>
        /// Only clears the flags; each value is recomputed the next time it is read.
        /// </summary>
        internal void InvalidateCaches()
        {
            this.isContainsReadOnlyRangesCacheValid = false;
            this.isHasWrappingReadOnlyRangesCacheValid = false;
            this.isContainsProtectedPermissionRangesCacheValid = false;
            this.isContainsNonDeletableRangesCacheValid = false;
        }

        /// <summary>
        /// Each of these four getters recomputes its value at most once between two selection
        /// changes.
        /// </summary>
        internal bool ContainsNonDeletableRanges()
        {
            if (!this.isContainsNonDeletableRangesCacheValid)
            {
                this.UpdateContainsNonDeletableRangesCache();
            }

            return this.containsNonDeletableRangesCache;
        }

        internal bool ContainsProtectedPermissionRanges()
        {
            if (!this.isContainsProtectedPermissionRangesCacheValid)
            {
                this.UpdateContainsProtectedPermissionRangesCache();
            }

            return this.containsProtectedPermissionRangesCache;
        }

        internal bool ContainsReadOnlyRanges()
        {
            if (!this.isContainsReadOnlyRangesCacheValid)
            {
                this.UpdateContainsReadOnlyRangesCache();
            }

            return this.containsReadOnlyRangesCache;
        }

        internal bool HasWrappingReadOnlyRanges()
        {
            if (!this.isHasWrappingReadOnlyRangesCacheValid)
            {
                this.UpdateHasWrappingReadOnlyRangesCache();
            }

            return this.hasWrappingReadOnlyRangesCache;
        }

        /// <summary>
        /// Looks only at the inline at each range's start: true when any of them lies inside a
        /// non-editable range.
        /// </summary>
        void UpdateHasWrappingReadOnlyRangesCache()
        {
            this.hasWrappingReadOnlyRangesCache = false;
            foreach (var range in this.ranges)
            {
                if (this.document.IsInNonEditableRange(range.StartPosition.GetCurrentInline()))
                {
                    this.hasWrappingReadOnlyRangesCache = true;
                    break;
                }
            }
            this.isHasWrappingReadOnlyRangesCacheValid = true;
        }

        /// <summary>
        /// Converts each range's end boxes to hierarchical indexes and asks the document whether a
        /// non-editable range lies between them; the first hit stops the scan.
        /// </summary>
        void UpdateContainsReadOnlyRangesCache()
        {
            this.containsReadOnlyRangesCache = false;
            foreach (var range in this.ranges)
            {
                var startHierarhicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(range.StartPosition.GetCurrentInlineBox(), 0);
                var endHierarhicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(range.EndPosition.GetCurrentInlineBox(), 0);

                if (this.document.ContainsNonEditableRange(startHierarhicalIndex, endHierarhicalIndex))
                {
                    this.containsReadOnlyRangesCache = true;
                    break;
                }
            }

            this.isContainsReadOnlyRangesCacheValid = true;
        }

        void UpdateContainsProtectedPermissionRangesCache()
        {
            // Same check the static overload runs for any range collection, with the result cached
            // here.
            this.containsProtectedPermissionRangesCache = ContainsProtectedPermissionRanges(this.document, this.ranges);
            this.isContainsProtectedPermissionRangesCacheValid = true;
        }

        void UpdateContainsNonDeletableRangesCache()
        {
            this.containsNonDeletableRangesCache = false;
            foreach (var range in this.ranges)
            {
                if (this.RangeContainsNonDeletableRangeStart(range))
                {
                    this.containsNonDeletableRangesCache = true;
                    break;
                }
            }

            this.isContainsNonDeletableRangesCacheValid = true;
        }

        /// <summary>
        /// Takes the non-deletable ranges between the range's ends and removes those that already
        /// hold the start inline. Any that are left make this true.
        /// </summary>
        private bool RangeContainsNonDeletableRangeStart(SelectionRange range)
        {
            var startBox = range.StartPosition.GetCurrentInlineBox();
            var endBox = range.EndPosition.GetCurrentInlineBox();

            var startHierarhicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(startBox, 0);
            var endHierarhicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(endBox, 0);
            
            var containingRanges = this.document.GetContainingNonDeletableRanges(startHierarhicalIndex, endHierarhicalIndex);
            var inlineRanges = this.document.GetContainingNonDeletableRanges(startBox.AssociatedInline);

            if (containingRanges.Except(inlineRanges).Any())
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// True as soon as one selected inline box lies outside an editable permission range; an
        /// empty collection returns false.
        /// </summary>
        internal static bool ContainsProtectedPermissionRanges(RadDocument document, SelectionRangeCollection selectionRanges)
        {
            foreach (var box in DocumentSelection.GetSelectedBoxes<InlineLayoutBox>(selectionRanges))
            {
                if (!document.IsInEditablePermissionRange(box.AssociatedInline))
                {
                    return true;
                }
            }

            return false;
        }

        public DocumentFragment CopySelectedDocumentElements(bool expandPartialRevisionRanges = false)
        {
            return new DocumentFragment(this, false, expandPartialRevisionRanges);
        }

        /// <summary>
        /// Copies the selection into a new document and lists its field starts. Each one still in
        /// the layout is selected, deleted with its annotation range, and replaced by the result
        /// fragment of the field at the same index in this selection.
        /// </summary>
        internal DocumentFragment CopySelectedDocumentElementsWithFieldResults(bool expandPartialRevisionRanges = false)
        {
            var documentWithReplacedFields = this.CreateDocumentFromSelection(false);
            // Collected before any edits, so the index i pairs each field here with the i-th
            // selected field start in box order.
            var fieldStartsBefore = documentWithReplacedFields.EnumerateChildrenOfType<FieldRangeStart>().ToArray();
            var fieldStarts =
                this.GetSelectedBoxes()
                .Where(box => box.AssociatedDocumentElement is FieldRangeStart)
                .Select(box => (FieldRangeStart)box.AssociatedDocumentElement)
                .ToArray();

            for (int i = 0; i < fieldStartsBefore.Length; i++)
            {
                // A field whose layout box was removed by an earlier replacement is skipped.
                if (!fieldStartsBefore[i].FirstLayoutBox.IsRemoved)
                {
                    documentWithReplacedFields.Selection.Clear();

                    documentWithReplacedFields.Selection.SelectAnnotationRange(fieldStartsBefore[i]);
                    documentWithReplacedFields.DeletePublicSubstitute(true);
                    documentWithReplacedFields.DeleteAnnotationRangePublicSubstitute(fieldStartsBefore[i]);

                    // When this selection has fewer field starts than the copy, the field is
                    // deleted with nothing put in its place.
                    if (fieldStarts.Length > i)
                    {
                        documentWithReplacedFields.InsertFragmentPublicSubstitute(fieldStarts[i].Field.GetFragmentByDisplayMode(FieldDisplayMode.Result));
                    }
                }
            }

            // Copies the whole edited document as the fragment to return.
            documentWithReplacedFields.Selection.SelectAll();

            return documentWithReplacedFields.Selection.CopySelectedDocumentElements(expandPartialRevisionRanges);
        }

        public static DocumentFragment CopySelectedDocumentElements(SelectionRange range)
        {
            return new DocumentFragment(range, false, false);
        }

        public IEnumerable<Paragraph> GetSelectedParagraphs()
        {
            // Distinct drops paragraphs listed twice, across ranges or through table enumeration.
            return this.GetSelectedParagraphsInternal().Distinct();
        }

        private IEnumerable<Paragraph> GetSelectedParagraphsInternal()
        {
            foreach (var range in this.Ranges)
            {
                var startParagraphPosition = new DocumentPosition(range.StartPosition, false);
                var endParagraphPosition = new DocumentPosition(range.EndPosition, false);

                // A composite text range whose end sits at the start of a paragraph has its end
                // moved back one step, so that paragraph is not listed.
                if (DocumentPosition.IsAtParagraphStart(endParagraphPosition) &&
                    startParagraphPosition != endParagraphPosition &&
                    range.RangeType == SelectionRangeType.Composite &&
                    range.SelectedElement == null)
                {
                    endParagraphPosition.MoveToPrevious();
                }

                var startParagraph = startParagraphPosition.GetCurrentParagraphBox().AssociatedParagraph;
                var endParagraph = endParagraphPosition.GetCurrentParagraphBox().AssociatedParagraph;

                // Walks sibling paragraphs from start to end, yielding each one. When start and
                // end are the same paragraph, only the end paragraph is yielded, once.
                while (startParagraph != endParagraph)
                {
                    yield return startParagraph;

                    Paragraph nextParagraph = null;
                    var paragraphOrTable = startParagraph.NextSibling;
                    if (paragraphOrTable != null)
                    {
                        if (paragraphOrTable is Paragraph)
                        {
                            nextParagraph = (Paragraph)paragraphOrTable;
                        }
                        else if (paragraphOrTable is Table)
                        {
                            // if we have nested tables we need to enumerate all paragraphs in them
                            Table table = (Table)paragraphOrTable;
                            // Every paragraph inside the table is yielded, nested tables included,
                            // and the last one becomes the point from which the walk goes on.
                            foreach (Paragraph paragraph in table.EnumerateChildrenOfType<Paragraph>())
                            {
                                yield return paragraph;
                                nextParagraph = paragraph;
                            }
                        }
                    }

                    // With no sibling to follow, or a table with no paragraphs, the next paragraph
                    // is found by stepping past the end of the current one.
                    if (nextParagraph == null)
                    {
                        startParagraphPosition.MoveToEndOfDocumentElement(startParagraph);
                        startParagraphPosition.MoveToNext();
                        nextParagraph = startParagraphPosition.GetCurrentParagraphBox().AssociatedParagraph;
                    }

                    startParagraph = nextParagraph;
                }

                yield return endParagraph;
            }
        }
        /// <summary>
        /// Lazily yields the matching annotation markers of each range, in range order.
        /// </summary>
        public IEnumerable<T> GetAnnotationMarkersOfType<T>() where T : AnnotationMarkerBase
        {
            foreach (var range in this.Ranges)
            {
                foreach (var box in GetSelectedAnnotationsInRange<T>(range))
                {
                    yield return box;
                }
            }
        }

        /// <summary>
        /// Stops at the first match, so the markers are not all gathered.
        /// </summary>
        public bool ContainsAnnotationMarkersOfType<T>() where T : AnnotationMarkerBase
        {
            return this.GetAnnotationMarkersOfType<T>().Any();
        }

        /// <summary>
        /// Returns the start inline only when there is exactly one range and a single step to the
        /// next inline lands on its end. Example: a range around one image returns the ImageInline.
        /// Anything else returns null.
        /// </summary>
        public Inline GetSelectedSingleInline()
        {
            bool isOneElementSelelectedInside = false;

            Inline singleInline = null;

            if (this.Ranges.Count == 1)
            {
                DocumentPosition nextInlinePosition = new DocumentPosition(this.Ranges.First.StartPosition);

                nextInlinePosition.MoveToNextInline();
                isOneElementSelelectedInside = nextInlinePosition == this.Ranges.First.EndPosition;
                singleInline = this.Ranges.First.StartPosition.GetCurrentInline();
            }
            
            if (isOneElementSelelectedInside)
            {
                return singleInline;
            }

            return null;
        }

		/// <summary>
		/// Includes list-item prefixes, as the parameterless GetSelectedText does.
		/// </summary>
		public override string ToString()
		{
			return this.GetSelectedText();
		}

        /// <summary>
        /// For each range, places positions at the paragraph's start and end. The paragraph counts
        /// as whole when both lie within the range, ends included.
        /// </summary>
        internal bool IsWholeParagraphSelected(Paragraph paragraph)
        {
            foreach(var range in this.Ranges)
            {
                var startParagraphPosition = new DocumentPosition(range.StartPosition);
                var endParagraphPosition = new DocumentPosition(range.EndPosition);

                startParagraphPosition.MoveToStartOfDocumentElement(paragraph);
                endParagraphPosition.MoveToEndOfDocumentElement(paragraph);

                if (startParagraphPosition >= range.StartPosition && endParagraphPosition <= range.EndPosition)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the first hyperlink start marker in the range and sets info from it; when none
        /// is found, info is left as it was passed in.
        /// </summary>
        internal static AnnotationRangeStart GetSelectedHyperlink(SelectionRange selectionRange, ref HyperlinkInfo info)
        {
            var selectedHyperlink = GetSelectedAnnotationsInRange<HyperlinkRangeStart>(selectionRange).FirstOrDefault();
            if (selectedHyperlink != null)
            {
                info = selectedHyperlink.HyperlinkInfo;
                return selectedHyperlink;
            }

            return null;
        }

        /// <summary>
        /// Keeps the annotation marker boxes whose marker is a T and passes the optional predicate,
        /// then returns the markers themselves.
        /// </summary>
        internal static IEnumerable<T> GetSelectedAnnotationsInRange<T>(SelectionRange selectionRange, Predicate<T> filter = null)
            where T : AnnotationMarkerBase
        {
            return GetSelectedBoxesInRange<AnnotationMarkerLayoutBox>(selectionRange, 
                x => x.AssociatedAnnotationMarker is T && (filter != null ? filter((T)x.AssociatedAnnotationMarker) : true))
                .Select(x => (T)x.AssociatedAnnotationMarker);
        }

		#region Events

        private void CallOnSelectionChanging()
        {
            // Goes through the counter rather than the event, so updates that are suspended can
            // hold the notification back.
            this.selectionEventsCounter.InvokeChanging();
		}

		private void CallOnSelectionChanged()
		{
            this.selectionEventsCounter.InvokeChanged();
		}

		protected virtual void OnSelectionChanging()
		{
			if (this.SelectionChanging != null)
			{
				this.SelectionChanging(this, EventArgs.Empty);
			}
		}

		protected virtual void OnSelectionChanged()
		{
            // The caches are cleared before handlers run, so a handler that queries them gets
            // values for the new selection.
            this.InvalidateCaches();

            if (this.SelectionChanged != null)
			{
				this.SelectionChanged(this, EventArgs.Empty);
			}
		}
		#endregion
	}
}
