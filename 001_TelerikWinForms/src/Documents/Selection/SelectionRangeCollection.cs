/*
 * Keeps an ordered list of selection ranges in which ranges flagged invalid stay stored but are
 * hidden from the public view: First, Last, Count, enumeration and CopyTo all skip them, and
 * invalidItemsCount keeps Count in step. Contents change only through Clear and the internal
 * methods, because the public Add and Remove throw. SplitSelectionRanges replaces each range that
 * crosses tables with separate ranges for whole tables, rows, cells and the text between them,
 * passing the original as their parent range, and MergeSelectionRanges folds those children back
 * into their parents. The static SplitRangeToParagraphsAndTables cuts one range at table
 * boundaries into text, table and paragraph-mark ranges and caches the result on that range. After
 * UnsubscribeFromDocumentChangeEvents, each later split or merge also releases the document-change
 * subscriptions of the positions it keeps.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Selection
{
    /// <summary>
    /// Public members present only the valid ranges, while the Internal* members and the split,
    /// merge and removal methods work on the raw list, invalid entries included.
    /// </summary>
    public class SelectionRangeCollection : ICollection<SelectionRange>
    {
        /// <summary>
        /// All stored ranges, valid and invalid alike, in insertion order unless SortDescending or
        /// a split or merge rebuilds the list.
        /// </summary>
        private readonly LinkedList<SelectionRange> innerList;

        /// <summary>
        /// Number of entries in innerList whose IsValid is false. AddSelectionRange,
        /// RemoveSelectionRange and SetBlockValid adjust it, and every rebuild of innerList resets
        /// it to zero before re-adding entries, so that Count can be innerList.Count minus this
        /// value.
        /// </summary>
        private int invalidItemsCount;
        /// <summary>
        /// Set only by UnsubscribeFromDocumentChangeEvents and never cleared; once set, each later
        /// split or merge releases the position subscriptions of the ranges it leaves stored.
        /// </summary>
        private bool shouldUnsubscribeFromDocumentChangeEvents;

        public SelectionRangeCollection()
        {
            this.innerList = new LinkedList<SelectionRange>();
        }

        public SelectionRange First
        {
            get
            {
                // skip invalid blocks
                var current = this.innerList.First;
                for (; current != null && !current.Value.IsValid; current = current.Next)
                {
                }

                // The walk ran off the end without finding a valid range, either because the list
                // is empty or because every stored range is invalid.
                if (current == null)
                {
                    return null;
                }

                return current.Value;
            }
        }

        public SelectionRange Last
        {
            get
            {
                // skip invalid blocks
                var current = this.innerList.Last;
                // Same walk as First, but backward from the tail, so it yields the last valid
                // range in list order or null.
                for (; current != null && !current.Value.IsValid; current = current.Previous)
                {
                }

                if (current == null)
                {
                    return null;
                }

                return current.Value;
            }
        }

        /// <summary>
        /// Gets number of the items contained in the collection
        /// </summary>
        public int Count
        {
            get
            {
                // Invalid entries are subtracted: with 5 stored ranges of which 2 are invalid,
                // Count is 3 while InternalCount stays 5.
                return this.innerList.Count - this.invalidItemsCount;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the collection is read-only.
        /// </summary>
        public bool IsReadOnly
        {
            get
            {
                // Matches the throwing public Add and Remove; the contents still change through
                // Clear and the internal methods.
                return true;
            }
        }

        /// <summary>
        /// True after MergeSelectionRanges and false after SplitSelectionRanges; while it is true,
        /// RemoveSelectionRange also unsubscribes the removed range from its events.
        /// </summary>
        internal bool AreRangesMerged { get; set; }

        /// <summary>
        /// Raw size of the list including invalid ranges, unlike Count.
        /// </summary>
        internal int InternalCount
        {
            get
            {
                return this.innerList.Count;
            }
        }

        /// <summary>
        /// Head of the raw list even when that range is invalid; null only when the list is empty.
        /// InternalLast below does the same for the tail.
        /// </summary>
        internal SelectionRange InternalFirst
        {
            get
            {
                return this.innerList.First == null ? null : this.innerList.First.Value;
            }
        }
        
        internal SelectionRange InternalLast
        {
            get
            {
                return this.innerList.Last == null ? null : this.innerList.Last.Value;
            }
        }

        public void Add(SelectionRange item)
        {
            // Ranges enter only through the internal AddSelectionRange, which keeps the
            // invalid-range counter in step.
            throw new InvalidOperationException("SelectionRangeCollection is readonly!");
        }

        /// <summary>
        /// Removes the specified block from the collection.
        /// </summary>
        /// <param name="item">The block to remove.</param>
        /// <returns>true if item was successfully removed from the collection;
        /// otherwise, false. This method also returns false if item is not found in the original collection.</returns>
        public bool Remove(SelectionRange item)
        {
            // Removal goes through the internal RemoveSelectionRange, which also adjusts the
            // counter.
            throw new InvalidOperationException("SelectionRangeCollection is readonly!");
        }

        /// <summary>
        /// Removes all blocks from the collection.
        /// </summary>
        public void Clear()
        {
            // Parent ranges are gathered before the list is emptied, because they are reachable
            // only through the stored children's ParentRange; the Contains check lists each parent
            // once even when it has several children.
            List<SelectionRange> toUnsubscribe = new List<SelectionRange>();
            foreach (var item in this.innerList)
            {
                if (item.ParentRange != null && !toUnsubscribe.Contains(item.ParentRange))
                {
                    toUnsubscribe.Add(item.ParentRange);
                }
            }

            // Reset together with the list, so Count reads zero afterwards.
            this.invalidItemsCount = 0;
            foreach (var item in this.innerList)
            {
                // Every stored range, invalid ones included, is unsubscribed before the list drops
                // it.
                item.UnsubscribeFromEvents();
            }

            this.innerList.Clear();

            // Parents are unsubscribed last, after all their children.
            foreach (var item in toUnsubscribe)
            {
                item.UnsubscribeFromEvents();
            }
        }

        public bool Contains(SelectionRange item)
        {
            // Searches the raw list, so a stored invalid range also gives true even though
            // enumeration never yields it.
            return this.innerList.Contains(item);
        }

        /// <summary>
        /// Copies the blocks of the collection to an array, starting at a particular array index.
        /// </summary>
        /// <param name="array">The one-dimensional array that is the destination of the elements copied
        /// from the collection. The array must have zero-based indexing.</param>
        /// <param name="arrayIndex">The zero-based index in array at which copying begins.</param>
        public void CopyTo(SelectionRange[] array, int arrayIndex)
        {
            // Compares only the number of valid ranges with the array length.
            if (this.Count > array.Length)
            {
                throw new ArgumentException("Insufficient space in the target location to copy the information.");
            }

            int i = 0;
            int index = 0;
            foreach (var item in this.innerList)
            {
                // Invalid ranges are skipped and do not advance index.
                if (item.IsValid)
                {
                    if (index >= arrayIndex)
                    {
                        // Each slot receives the result of CreateCopy rather than the stored range
                        // object.
                        array[i] = item.CreateCopy();
                        i++;
                    }

                    index++;
                }
            }
        }

        public SelectionRangeCollection SortDescending()
        {
            // The arguments are compared as b against a, so later starts come first. The same
            // items are only reordered, invalid ones included, so the invalid counter needs no
            // change; returning this allows chaining.
            this.Sort((a, b) => b.StartPosition.CompareTo(a.StartPosition));
            return this;
        }

        #region IEnumerable Members

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>A System.Collections.IEnumerator object that can be used to iterate
        /// through the collection.</returns>
        public IEnumerator<SelectionRange> GetEnumerator()
        {
            foreach (var range in this.innerList)
            {
                // Invalid ranges stay stored but are never yielded.
                if (range.IsValid)
                {
                    yield return range;
                }
            }
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        #endregion

        /// <summary>
        /// Splits the range to list of ranges of type: 
        /// - end of paragraph symbol, 
        /// - cursor with table selected.
        /// </summary>
        internal static List<SelectionRange> SplitRangeToParagraphsAndTables(SelectionRange selectionRange, bool splitForDeleteOperation = false)
        {
            // A cached list is returned as it is, without being rebuilt or re-marked; only the
            // table-crossing path further down fills this cache.
            if (selectionRange.RangeSplitToParagraphsAndTablesCache != null)
            {
                return selectionRange.RangeSplitToParagraphsAndTablesCache;
            }

            List<SelectionRange> result = new List<SelectionRange>();
            // The lowest element holding both ends' paragraph boxes decides the path: a paragraph
            // means both ends lie in one paragraph, so at most its paragraph mark needs splitting
            // off.
            var commonRangeParent = LowestCommonParent(
                selectionRange.StartPosition.GetCurrentParagraphBox(),
                selectionRange.EndPosition.GetCurrentParagraphBox());

            if (commonRangeParent is Paragraph)
            {
                // Writes back onto the original range: during a delete that selects a paragraph
                // mark and ends exactly at a section end, the range is marked as selecting the
                // section's last paragraph, which also enables the split below.
                selectionRange.IsLastParagraphInSectionSelected = selectionRange.IsLastParagraphInSectionSelected ||
                    (selectionRange.IsLastParagraphSymbolSelected && splitForDeleteOperation && DocumentPosition.IsAtSectionEnd(selectionRange.EndPosition));

                // Splits only for delete operations on a non-empty range that selects a paragraph
                // mark. Example: such a range from A to B yields, after the reversal in
                // GetSplitedRangesBeforeTable, first a collapsed range at B carrying the
                // paragraph-mark flags, then a plain range from A to B.
                Func<bool> shouldSplitRange = () => splitForDeleteOperation && (selectionRange.IsLastParagraphInSectionSelected || selectionRange.IsLastParagraphSymbolSelected) && (selectionRange.StartPosition != selectionRange.EndPosition);
                result.AddRange(GetSplitedRangesBeforeTable(shouldSplitRange, selectionRange));
                return result;
            }

            // Separate position objects, so moving them below leaves the range's own StartPosition
            // and EndPosition untouched.
            DocumentPosition startPosition = new DocumentPosition(selectionRange.StartPosition, false);
            DocumentPosition endPosition = new DocumentPosition(selectionRange.EndPosition, false);

            //just to be sure that the end position is at prevoius box from next
            var endPositionBox = endPosition.GetCurrentInlineBox();
            endPositionBox = (InlineLayoutBox)DocumentStructureCollection.GetNextSiblingForDocumentElement(endPositionBox, null);

            // deepNavigationPosition scans forward until it reaches the end's inline box, while
            // startPosition marks where the next text segment begins.
            var deepNavigationPosition = new DocumentPosition(startPosition);
            while (deepNavigationPosition.GetCurrentInlineBox() != endPosition.GetCurrentInlineBox())
            {
                LayoutBox paragraphBox = deepNavigationPosition.GetCurrentParagraphBox();

                // True when the current paragraph is not a direct child of the common parent,
                // which the code below handles as a paragraph inside a table; for a document
                // common parent the check looks one box level higher, since paragraphs sit in
                // sections.
                if (!(commonRangeParent is RadDocument ? paragraphBox.Parent.Parent.AssociatedDocumentElement == commonRangeParent : paragraphBox.Parent.AssociatedDocumentElement == commonRangeParent))
                {
                    // Text gathered between startPosition and the table is emitted first; when the
                    // table comes right at startPosition there is nothing to emit.
                    if (startPosition != deepNavigationPosition)
                    {
                        using (DocumentPosition currentBoxPosition = new DocumentPosition(deepNavigationPosition, false))
                        {
                            // Steps back one inline, so currentBoxPosition sits on the last inline
                            // before the table.
                            currentBoxPosition.MoveToPreviousInline();

                            Paragraph para = startPosition.GetCurrentParagraphBox().AssociatedParagraph;
                            Paragraph lastBoxPara = currentBoxPosition.GetCurrentParagraphBox().AssociatedParagraph;

                            var paraSection = para.GetParentOfType<Section>();
                            var lastBoxSection = deepNavigationPosition.GetCurrentSectionBox().AssociatedSection;
                            var sectionLastPara = paraSection.Blocks.Last as Paragraph;
                            // The paragraph just before the table is the last block of the start
                            // paragraph's section, and either the range already selects a
                            // section's last paragraph or the table lies in another section than
                            // the start. The preceding part is then cut at that paragraph's end
                            // and split from its paragraph mark, with the two pieces reversed only
                            // for delete operations.
                            if ((selectionRange.IsLastParagraphInSectionSelected || paraSection != lastBoxSection) && sectionLastPara == lastBoxPara)
                            {
                                Func<bool> shouldSplitRange = () => true;
                                DocumentPosition startPositionCopy = new DocumentPosition(startPosition, false);
                                DocumentPosition endPositionCopy = new DocumentPosition(startPosition, false);
                                endPositionCopy.MoveToEndOfDocumentElement(lastBoxPara);
                                result.AddRange(GetSplitedRangesBeforeTable(startPositionCopy, endPositionCopy, shouldSplitRange, selectionRange, true, splitForDeleteOperation));
                            }
                            else
                            {
                                // Otherwise one range from startPosition to the last inline before
                                // the table, flagged as holding the paragraph mark that precedes
                                // the table.
                                SelectionRange lastPartOfRange = new SelectionRange();
                                lastPartOfRange.StartPosition = new DocumentPosition(startPosition, true);
                                lastPartOfRange.EndPosition = new DocumentPosition(deepNavigationPosition, true);
                                lastPartOfRange.EndPosition.MoveToPreviousInline();
                                lastPartOfRange.IsReversed = selectionRange.IsReversed;
                                lastPartOfRange.ContainsParagraphSymbolBeforeTable = true;
                                lastPartOfRange.IsLastParagraphSymbolSelected = true;
                                lastPartOfRange.IsLastParagraphInSectionSelected = selectionRange.IsLastParagraphInSectionSelected;
                                result.Add(lastPartOfRange);
                            }
                        }
                    }

                    //in this case go up when no new inlines to obtain the table that is common parent
                    while (!(commonRangeParent is RadDocument ? paragraphBox.Parent.Parent.AssociatedDocumentElement == commonRangeParent : paragraphBox.Parent.AssociatedDocumentElement == commonRangeParent))
                    {
                        paragraphBox = paragraphBox.Parent;
                    }

                    // The loop above climbed from the paragraph box until its parent (or
                    // grandparent for a document) is the common parent; the box reached is cast as
                    // the table.
                    var table = (Table)paragraphBox.AssociatedDocumentElement;
                    SelectionRange tableRange = new SelectionRange();
                    tableRange.StartPosition = new DocumentPosition(deepNavigationPosition, true);
                    // The table range runs from the table's first inline to the position just
                    // after its end, and the scan continues from there.
                    deepNavigationPosition.MoveToEndOfDocumentElement(table);
                    deepNavigationPosition.MoveToNext();
                    tableRange.EndPosition = new DocumentPosition(deepNavigationPosition, true);
                    tableRange.IsReversed = selectionRange.IsReversed;
                    tableRange.SelectedElement = table;

                    result.Add(tableRange);
                    // The next text segment starts right after the table.
                    startPosition.MoveToPosition(deepNavigationPosition);
                }
                else
                {
                    // The current inline and the end inline hang under different elements, so the
                    // scan jumps to the end of the current element instead of stepping through
                    // each of its inlines.
                    if (deepNavigationPosition.GetCurrentInlineBox().Parent.AssociatedDocumentElement != endPosition.GetCurrentInlineBox().Parent.AssociatedDocumentElement)
                    {
                        //end of some table
                        deepNavigationPosition.MoveToEndOfDocumentElement(deepNavigationPosition.GetCurrentInlineBox().Parent.AssociatedDocumentElement);
                    }

                    deepNavigationPosition.MoveToNext();
                }
            }

            // Remaining text after the last table, if any; it is split from its paragraph mark
            // only for delete operations that end at a paragraph end, with the mark range listed
            // first.
            if (startPosition != endPosition)
            {
                Func<bool> shouldSplitRange = () => splitForDeleteOperation && (selectionRange.IsLastParagraphSymbolSelected || selectionRange.IsLastParagraphInSectionSelected) && DocumentPosition.IsAtParagraphEnd(endPosition);
                result.AddRange(GetSplitedRangesBeforeTable(startPosition, endPosition, shouldSplitRange, selectionRange, false, true));  
            }

            // The cache holds its own list, though the ranges in it are the same objects as in the
            // returned result.
            selectionRange.RangeSplitToParagraphsAndTablesCache = new List<SelectionRange>(result);
            // Only the final piece inherits the IsLastRange flag of the original range.
            if (selectionRange.IsLastRange && result.Count > 0)
            {
                result[result.Count - 1].IsLastRange = true;
            }

            return result;
        }

        /// <summary>
        /// Gets the copy of the current collection: the element of type row converted to element of type cell, the element of type table converted to the list of elements of type cell.
        /// </summary>
        internal static SelectionRangeCollection GetTransfromedSelectionElementsFromTableOrTableRowToTableCell(SelectionRangeCollection selectionRanges)
        {
            // Adds one range per cell, revalidating each only after it is stored so the new
            // collection's invalid counter stays consistent.
            Action<TableRow, SelectionRangeCollection> addRangesForCellsFromRow = (row, newRanges) =>
                {
                    foreach (var cell in row.Cells)
                    {
                        var newRange = SelectionRange.CreateSelectionRangeForDocumentElement(cell, null, false);
                        newRanges.AddSelectionRange(newRange);
                        newRanges.UpdateBlockIsValid(newRange);
                    }
                };
            SelectionRangeCollection newSelectedElements = new SelectionRangeCollection();
            // Both tests compare a count of valid ranges with Count; an empty collection passes
            // the first test and yields a new, empty collection.
            if (selectionRanges.Where(range => range.SelectedElement is TableRow).Count() == selectionRanges.Count)
            {
                foreach (SelectionRange range in selectionRanges)
                {
                    var row = range.SelectedElement as TableRow;
                    addRangesForCellsFromRow(row, newSelectedElements);
                }

                return newSelectedElements;
            }
            else if (selectionRanges.Where(range => range.SelectedElement is Table).Count() == selectionRanges.Count)
            {
                foreach (SelectionRange range in selectionRanges)
                {
                    var table = range.SelectedElement as Table;
                    foreach (TableRow row in table.Rows)
                    {
                        addRangesForCellsFromRow(row, newSelectedElements);
                    }
                }

                return newSelectedElements;
            }
            else
            {
                // A mixed selection comes back as the same instance, not as a copy.
                return selectionRanges;
            }
        }

        /// <summary>
        /// Derives the counter change from the old and new flag: valid to invalid adds 1, invalid
        /// to valid subtracts 1, an unchanged flag adds 0.
        /// </summary>
        internal void SetBlockValid(SelectionRange block, bool valid)
        {
            bool sameStatus = block.IsValid == valid;

            int delta = 0;
            if (valid == false)
            {
                if (!sameStatus)
                {
                    delta = +1;
                }
            }
            else
            {
                if (!sameStatus)
                {
                    delta = -1;
                }
            }

            // The flag changes even for a block that is not stored here, but the counter moves
            // only for stored blocks, so a range must be added before it is revalidated, as
            // GetCopy and SplitSelectionRanges do.
            block.IsValid = valid;

            if (this.innerList.Contains(block))
            {
                this.invalidItemsCount = this.invalidItemsCount + delta;
            }
        }

        internal void ClearInvalidBlocks()
        {
            // ToList takes a snapshot, because removing nodes while enumerating the linked list
            // itself would throw.
            var invalidBlocks = this.innerList.Where(range => !range.IsValid).ToList();
            foreach (SelectionRange range in invalidBlocks)
            {
                this.RemoveSelectionRange(range);
            }
        }

        internal void AddSelectionRange(SelectionRange item)
        {
            // A range that arrives flagged invalid is counted at once; a later UpdateBlockIsValid
            // corrects the count once it is stored. Example: adding an invalid entry raises the
            // counter to 1, and revalidating it as valid brings it back to 0.
            if(!item.IsValid)
            {
                this.invalidItemsCount++;
            }

            this.innerList.AddLast(item);
        }

        /// <summary>
        /// Removes the specified block from the collection.
        /// </summary>
        /// <param name="item">The block to remove.</param>
        /// <returns>true if item was successfully removed from the collection;
        /// otherwise, false. This method also returns false if item is not found in the original collection.</returns>
        internal bool RemoveSelectionRange(SelectionRange item)
        {
            // The counter is lowered only when the range was actually stored and is flagged
            // invalid.
            bool removeSucceded = this.innerList.Remove(item);
            if (removeSucceded)
            {
                if (!item.IsValid)
                {
                    this.invalidItemsCount--;
                }

                // Event subscriptions are released here only in merged mode.
                if (this.AreRangesMerged)
                {
                    item.UnsubscribeFromEvents();
                }
            }

            return removeSucceded;
        }

        /// <summary>
        /// Creates a deep copy of the collection and the containing SelectionRange objects
        /// </summary>
        internal SelectionRangeCollection GetCopy()
        {
            SelectionRangeCollection copiedEntities = new SelectionRangeCollection();
            // Enumerates valid ranges only, so the copy holds no invalid entries; each copy is
            // revalidated after it is added.
            foreach (SelectionRange range in this)
            {
                SelectionRange copiedRange = range.CreateCopy();
                copiedEntities.AddSelectionRange(copiedRange);
                copiedEntities.UpdateBlockIsValid(copiedRange);
            }

            return copiedEntities;
        }

        /// <summary>
        /// The predicate sees valid ranges only; matches are gathered first and removed afterwards,
        /// so the list is not changed while it is being enumerated.
        /// </summary>
        internal void RemoveWhere(Func<SelectionRange, bool> predicate)
        {
            List<SelectionRange> toRemove = new List<SelectionRange>();
            foreach (SelectionRange range in this)
            {
                if (predicate(range))
                {
                    toRemove.Add(range);
                }
            }

            foreach (SelectionRange range in toRemove)
            {
                this.RemoveSelectionRange(range);
            }
        }

        internal void SplitSelectionRanges()
        {
            // Leaves merged mode, so RemoveSelectionRange stops unsubscribing removed ranges.
            // SplitRange then turns each stored range into its pieces, keeping invalid ranges and
            // ranges that already select an element as they are.
            this.AreRangesMerged = false;
            LinkedList<SelectionRange> ranges = new LinkedList<SelectionRange>();
            foreach (SelectionRange selectionRange in this.innerList)
            {
                this.SplitRange(selectionRange, ranges);
            }

            // The old list is cleared and the counter reset before the pieces are re-added through
            // AddSelectionRange and revalidated, so the counter matches the new contents.
            this.innerList.Clear();
            this.invalidItemsCount = 0;
            foreach (SelectionRange range in ranges)
            {
                // Only the final piece is marked as the last range; every other piece has the flag
                // cleared.
                range.IsLastRange = ranges.Last.Value == range;
                this.AddSelectionRange(range);
                this.UpdateBlockIsValid(range);
            }

            this.CheckForDocumentChangeEventsSubscription();
        }

        /// <summary>
        /// Replaces each range that selects a table row with one range per cell of that row,
        /// keeping all other ranges in place; the cell ranges take the row range's ParentRange as
        /// their parent.
        /// </summary>
        internal void SplitRowRanges()
        {
            LinkedList<SelectionRange> ranges = new LinkedList<SelectionRange>();
            foreach (SelectionRange selectionRange in this.innerList)
            {
                if (selectionRange.SelectedElement != null &&
                    selectionRange.SelectedElement is TableRow)
                {
                    this.SplitRowRange(selectionRange, ranges);
                }
                else
                {
                    ranges.AddLast(selectionRange);
                }
            }

            this.innerList.Clear();
            this.invalidItemsCount = 0;
            foreach (SelectionRange range in ranges)
            {
                this.AddSelectionRange(range);
                this.UpdateBlockIsValid(range);
            }

            this.CheckForDocumentChangeEventsSubscription();
        }

        internal void MergeSelectionRanges()
        {
            // Reverses a split: each run of adjacent child ranges is replaced by their
            // ParentRange, inserted before the first child of the run, while ranges without a
            // parent stay.
            this.AreRangesMerged = true;
            var current = this.innerList.First;
            SelectionRange currentParent = null;
            while (current != null)
            {
                if (current.Value.ParentRange == null)
                {
                    current = current.Next;
                    continue;
                }
                else
                {
                    // A parent is inserted once per run of adjacent children; if its children are
                    // separated by other ranges, it is inserted again.
                    if (current.Value.ParentRange != currentParent)
                    {
                        currentParent = current.Value.ParentRange;
                        this.innerList.AddBefore(current, currentParent);
                    }

                    // Revalidation happens while the child is still stored, so the counter
                    // reflects the new flag before the removal below.
                    if (current.Value.RangeType != SelectionRangeType.None)
                    {
                        current.Value.RangeType = SelectionRangeType.Composite;
                        this.UpdateBlockIsValid(current.Value);
                    }

                    // The child leaves the list without going through RemoveSelectionRange, so its
                    // invalid entry is uncounted here by hand.
                    if (!current.Value.IsValid)
                    {
                        this.invalidItemsCount--;
                    }

                    current.Value.UnsubscribeFromEvents();

                    // Next is read before the node is removed, because a removed LinkedListNode no
                    // longer links to its successor.
                    var oldCurrent = current;
                    current = current.Next;
                    this.innerList.Remove(oldCurrent);
                }
            }

            this.CheckForDocumentChangeEventsSubscription();
        }

        internal void UpdateBlockIsValid(SelectionRange selectionRange)
        {
            // Valid only if both positions exist and the range is not empty.
            bool isValid = selectionRange.StartPosition != null && selectionRange.EndPosition != null && !selectionRange.IsEmpty;
            this.SetBlockValid(selectionRange, isValid);
        }

        internal SelectionRange CreateSelectionRangeForDocumentElement(DocumentElement element, SelectionRange parentRange = null, bool moveEndToNext = false)
        {
            return SelectionRange.CreateSelectionRangeForDocumentElement(element, parentRange, moveEndToNext);
        }

        internal void UnsubscribeFromDocumentChangeEvents()
        {
            // The flag is never reset, so this also applies to every later split or merge.
            shouldUnsubscribeFromDocumentChangeEvents = true;
            CheckForDocumentChangeEventsSubscription();
        }

        /// <summary>
        /// Splits a range using working copies of its own positions, with the default arguments: no
        /// forced paragraph-mark flags and reversed output.
        /// </summary>
        private static IEnumerable<SelectionRange> GetSplitedRangesBeforeTable(Func<bool> shouldSplitRangeFunc, SelectionRange rangeToSplit)
        {
            DocumentPosition startPosition = new DocumentPosition(rangeToSplit.StartPosition, false);
            DocumentPosition endPosition = new DocumentPosition(rangeToSplit.EndPosition, false);
            return GetSplitedRangesBeforeTable(startPosition, endPosition, shouldSplitRangeFunc, rangeToSplit);
        }

        /// <summary>
        /// Returns one range, or two when shouldSplitRangeFunc answers true: a range from start to
        /// end without flags, then a collapsed range at the end carrying the paragraph-mark flags,
        /// forced true when forceIsLastSectionSymbolSelected is set and otherwise copied from
        /// rangeToSplit.
        /// </summary>
        private static IEnumerable<SelectionRange> GetSplitedRangesBeforeTable(DocumentPosition startPosition, DocumentPosition endPosition, Func<bool> shouldSplitRangeFunc, SelectionRange rangeToSplit, bool forceIsLastSectionSymbolSelected = false, bool? shouldReverseResultRanges = true)
        {
            List<SelectionRange> result = new List<SelectionRange>();

            // Evaluated once, here, after the caller has finished updating the flags the function
            // reads.
            bool shouldSplitRange = shouldSplitRangeFunc();
            if (shouldSplitRange)
            {
                SelectionRange nonParagraphEndSelection = new SelectionRange();
                nonParagraphEndSelection.StartPosition = new DocumentPosition(startPosition, true);
                nonParagraphEndSelection.EndPosition = new DocumentPosition(endPosition, true);
                nonParagraphEndSelection.IsReversed = rangeToSplit.IsReversed;
                result.Add(nonParagraphEndSelection);

                // Collapses startPosition onto the end, so the second range covers only the
                // paragraph-mark position; this moves the position object passed in.
                startPosition.MoveToPosition(endPosition);
            }

            SelectionRange paragraphEndSelection = new SelectionRange();
            paragraphEndSelection.StartPosition = new DocumentPosition(startPosition, true);
            paragraphEndSelection.EndPosition = new DocumentPosition(endPosition, true);
            paragraphEndSelection.IsReversed = rangeToSplit.IsReversed;
            paragraphEndSelection.ContainsParagraphSymbolBeforeTable = forceIsLastSectionSymbolSelected ? true : rangeToSplit.ContainsParagraphSymbolBeforeTable;
            paragraphEndSelection.IsLastParagraphSymbolSelected = forceIsLastSectionSymbolSelected ? true : rangeToSplit.IsLastParagraphSymbolSelected;
            paragraphEndSelection.IsLastParagraphInSectionSelected = forceIsLastSectionSymbolSelected ? true : rangeToSplit.IsLastParagraphInSectionSelected;
            result.Add(paragraphEndSelection);

            // A null argument reverses only when split; true reverses the list, which after a
            // split puts the paragraph-mark range first and leaves a single range as it is.
            bool shouldReverse = shouldReverseResultRanges.HasValue ? shouldReverseResultRanges.Value : shouldSplitRange;
            if (shouldReverse)
            {
                result.Reverse();
            }

            return result;
        }

        /// <summary>
        /// Finds the nearest element shared by both boxes' ancestor chains. The deeper box climbs
        /// until both TreeLevel values match, then both climb together. Example: at levels 6 and 4,
        /// the first box climbs two parents, then both climb until their associated elements
        /// coincide.
        /// </summary>
        private static DocumentElement LowestCommonParent(LayoutBox first, LayoutBox second)
        {
            if (first.AssociatedDocumentElement == second.AssociatedDocumentElement)
            {
                return first.AssociatedDocumentElement;
            }

            while (first.TreeLevel > second.TreeLevel)
            {
                first = first.Parent;
            }

            while (second.TreeLevel > first.TreeLevel)
            {
                second = second.Parent;
            }

            while (first.AssociatedDocumentElement != second.AssociatedDocumentElement)
            {
                first = first.Parent;
                second = second.Parent;
            }

            return first.AssociatedDocumentElement;
        }

        /// <summary>
        /// Widens the range in place and returns the common parent. For a table or row, start and
        /// end move to the bounds of the element whose box sits under the row; for a section or
        /// cell, an end in a nested block moves to the bounds of the element whose box is two
        /// levels below the common parent.
        /// </summary>
        private DocumentElement ExpandRange(SelectionRange selectionBlock)
        {
            LayoutBox startPositionLayoutBox = selectionBlock.StartPosition.GetCurrentParagraphBox();
            LayoutBox endPositionLayoutBox = selectionBlock.EndPosition.GetCurrentParagraphBox();
            if (startPositionLayoutBox.AssociatedDocumentElement == endPositionLayoutBox.AssociatedDocumentElement)
            {
                return startPositionLayoutBox.AssociatedDocumentElement;
            }

            DocumentElement commonParent = SelectionRangeCollection.LowestCommonParent(startPositionLayoutBox, endPositionLayoutBox);
            if (commonParent is Table)
            {
                while (startPositionLayoutBox.Parent.Parent.AssociatedDocumentElement != commonParent)
                {
                    startPositionLayoutBox = startPositionLayoutBox.Parent;
                }

                while (endPositionLayoutBox.Parent.Parent.AssociatedDocumentElement != commonParent)
                {
                    endPositionLayoutBox = endPositionLayoutBox.Parent;
                }

                selectionBlock.StartPosition.MoveToStartOfDocumentElement(startPositionLayoutBox.AssociatedDocumentElement);
                // An end sitting at the start of a cell is left where it is instead of being moved
                // to an element's end.
                if (!DocumentPosition.IsAtCellStart(selectionBlock.EndPosition))
                {
                    selectionBlock.EndPosition.MoveToEndOfDocumentElement(endPositionLayoutBox.AssociatedDocumentElement);
                }
            }
            else if (commonParent is TableRow)
            {
                while (startPositionLayoutBox.Parent.AssociatedDocumentElement != commonParent)
                {
                    startPositionLayoutBox = startPositionLayoutBox.Parent;
                }

                while (endPositionLayoutBox.Parent.AssociatedDocumentElement != commonParent)
                {
                    endPositionLayoutBox = endPositionLayoutBox.Parent;
                }

                selectionBlock.StartPosition.MoveToStartOfDocumentElement(startPositionLayoutBox.AssociatedDocumentElement);
                if (!DocumentPosition.IsAtCellStart(selectionBlock.EndPosition))
                {
                    selectionBlock.EndPosition.MoveToEndOfDocumentElement(endPositionLayoutBox.AssociatedDocumentElement);
                }
            }
            else if ((commonParent is Section) ||
                     (commonParent is TableCell))
            {
                // Only an end whose paragraph is not a direct child of the common parent is
                // widened; a paragraph directly under it keeps its exact position.
                if (startPositionLayoutBox.Parent.AssociatedDocumentElement != commonParent)
                {
                    while (startPositionLayoutBox.Parent.Parent.AssociatedDocumentElement != commonParent)
                    {
                        startPositionLayoutBox = startPositionLayoutBox.Parent;
                    }

                    selectionBlock.StartPosition.MoveToStartOfDocumentElement(startPositionLayoutBox.AssociatedDocumentElement);
                }

                if (endPositionLayoutBox.Parent.AssociatedDocumentElement != commonParent)
                {
                    while (endPositionLayoutBox.Parent.Parent.AssociatedDocumentElement != commonParent)
                    {
                        endPositionLayoutBox = endPositionLayoutBox.Parent;
                    }

                    selectionBlock.EndPosition.MoveToEndOfDocumentElement(endPositionLayoutBox.AssociatedDocumentElement);
                }
            }

            return commonParent;
        }

        /// <summary>
        /// List.Sort is not stable, so ranges that compare equal may change places; the linked list
        /// is then rebuilt in sorted order.
        /// </summary>
        private void Sort(Comparison<SelectionRange> comparison)
        {
            List<SelectionRange> ranges = new List<SelectionRange>();
            ranges.AddRange(this.innerList);
            ranges.Sort(comparison);

            this.innerList.Clear();
            foreach (SelectionRange selectionRange in ranges)
            {
                this.innerList.AddLast(selectionRange);   
            }
        }

        /// <summary>
        /// Cell ranges take the row range's ParentRange rather than the row range, so a later merge
        /// groups them under that parent.
        /// </summary>
        private void SplitRowRange(SelectionRange rowRange, LinkedList<SelectionRange> selectionRanges)
        {
            TableRow row = (TableRow)rowRange.SelectedElement;
            foreach (TableCell item in row.Cells)
            {
                var range = this.CreateSelectionRangeForDocumentElement(item, rowRange.ParentRange, false);
                selectionRanges.AddLast(range);
            }
        }

        private void SplitRange(SelectionRange selectionRange, LinkedList<SelectionRange> ranges)
        {
            // Null entries are dropped.
            if (selectionRange == null)
            {
                return;
            }

            if (!selectionRange.IsValid)
            {
                ranges.AddLast(selectionRange);
                return;
            }

            // A range that already selects a whole element is kept unchanged.
            if (selectionRange.SelectedElement != null)
            {
                ranges.AddLast(selectionRange);
                return;
            }

            // Widening works on a separate range with copied positions, so the stored range keeps
            // its own bounds and becomes the parent of the pieces.
            SelectionRange expandedRange = new SelectionRange();
            expandedRange.StartPosition = new DocumentPosition(selectionRange.StartPosition, false);
            expandedRange.EndPosition = new DocumentPosition(selectionRange.EndPosition, false);
            DocumentElement commonParent = this.ExpandRange(expandedRange);
            // Within one paragraph no split is needed and the original range is kept.
            if (commonParent is Paragraph)
            {
                ranges.AddLast(selectionRange);
            }
            else if (commonParent is TableRow)
            {
                this.SplitRangeWhenCommonParentIsTableRow(commonParent, selectionRange, expandedRange, ranges);
            }
            else if (commonParent is Table)
            {
                this.SplitRangeWhenCommonParentIsTable(commonParent, selectionRange, expandedRange, ranges);
            }
            else if (commonParent is Section || commonParent is TableCell)
            {
                this.SplitRangeWhenCommonParentIsSectionOrCell(commonParent, selectionRange, expandedRange, ranges);
            }
            else if(commonParent is RadDocument)
            {
                this.SplitRangeWhenCommonParentIsRadDocument(commonParent, selectionRange, expandedRange, ranges);                
            }

            // The temporary widened range is released once its positions have been used.
            expandedRange.UnsubscribeFromEvents();
        }

        private void SplitRangeWhenCommonParentIsTableRow(DocumentElement commonParent, SelectionRange selectionRange, SelectionRange expandedRange, LinkedList<SelectionRange> selectionRanges)
        {
            // A row as common parent is handled as its table, so the grid rectangle logic applies.
            var row = commonParent as TableRow;
            var table = row.Table;
            this.SplitRangeWhenCommonParentIsTable(table, selectionRange, expandedRange, selectionRanges);
        }

        private void SplitRangeWhenCommonParentIsTable(DocumentElement commonParent, SelectionRange selectionRange, SelectionRange expandedRange, LinkedList<SelectionRange> selectionRanges)
        {
            DocumentPosition startPosition = new DocumentPosition(expandedRange.StartPosition, false);
            DocumentPosition endPosition = new DocumentPosition(expandedRange.EndPosition, false);

            TableCellLayoutBox startCell = startPosition.GetCurrentTableCellBox();
            TableCellLayoutBox endCell = endPosition.GetCurrentTableCellBox();
            
            // Find child of common parent
            TableCell startDocumentElement = startCell.AssociatedTableCell;
            // When the start lies in a nested table, climbs through the enclosing cells until it
            // reaches a cell of the common table; the end is handled the same way below.
            while (startDocumentElement.Row.Table != commonParent)
            {
                startDocumentElement = (TableCell)startDocumentElement.Row.Table.Parent;
            }

            TableCell endDocumentElement = endCell.AssociatedTableCell;
            while (endDocumentElement.Row.Table != commonParent)
            {
                endDocumentElement = (TableCell)endDocumentElement.Row.Table.Parent;
            }

            int startColumnIndex = startDocumentElement.GridColumnIndex;
            int startRow = startDocumentElement.GridRowIndex;
            // The end column includes the end cell's span: a cell at grid column 2 spanning 2
            // columns gives 3.
            int endColumnIndex = endDocumentElement.GridColumnIndex + endDocumentElement.ColumnSpan - 1;
            int endRow = endDocumentElement.GridRowIndex;

            // Normalises the rectangle when the range runs right to left or bottom to top.
            if (startColumnIndex > endColumnIndex)
            {
                TelerikUtils.Swap<int>(ref startColumnIndex, ref endColumnIndex);
            }

            if (startRow > endRow)
            {
                TelerikUtils.Swap<int>(ref startRow, ref endRow);
            }

            Table table = startDocumentElement.Row.Table;
            bool onlyWholeRows = false;
            // Covering all grid columns allows whole-row ranges; covering all rows too allows one
            // whole-table range. Example: in a 4-column, 3-row grid, columns 1 to 3 and rows 0 to
            // 1 give neither, so one range per cell is produced.
            if (startColumnIndex == 0 && endColumnIndex == table.Grid.Columns.Count - 1)
            {
                onlyWholeRows = true;
            }


            bool wholeTable = false;
            if (onlyWholeRows)
            {
                if (startRow == 0 && endRow == table.Grid.Rows.Count - 1)
                {
                    wholeTable = true;
                }
            }

            if (wholeTable)
            {
                SelectionRange currentRange = this.CreateSelectionRangeForDocumentElement(table, selectionRange, false);
                selectionRanges.AddLast(currentRange);
                return;
            }

            // Rows before the rectangle are skipped by ChildIndex, and the loop stops after the
            // last row in range.
            foreach (TableRow row in table.Rows)
            {
                if (row.ChildIndex < startRow)
                {
                    continue;
                }

                if (row.ChildIndex > endRow)
                {
                    break;
                }

                if (onlyWholeRows)
                {
                    SelectionRange currentRange = this.CreateSelectionRangeForDocumentElement(row, selectionRange, false);
                    selectionRanges.AddLast(currentRange);
                }
                else
                {
                    foreach (TableCell cell in row.Cells)
                    {
                        // A cell is taken only if its grid column and grid row both fall inside
                        // the rectangle.
                        if (cell.GridColumnIndex < startColumnIndex ||
                            cell.GridColumnIndex > endColumnIndex ||
                            cell.GridRowIndex < startRow ||
                            cell.GridRowIndex > endRow)
                        {
                            continue;
                        }

                        SelectionRange currentRange = this.CreateSelectionRangeForDocumentElement(cell, selectionRange, false);
                        selectionRanges.AddLast(currentRange);
                    }
                }
            }
        }

        private void SplitRangeWhenCommonParentIsSectionOrCell(DocumentElement commonParent, SelectionRange parentRange, SelectionRange expandedRange, LinkedList<SelectionRange> selectionRanges)
        {
            // For a section or cell, an element is a direct child when its Parent is the common
            // parent.
            Func<DocumentElement, DocumentElement> parentToCheck = (child) => child.Parent;
            this.SplitRangeWhenCommonParentIsDocOrCellOrSection(commonParent, parentRange, expandedRange, selectionRanges, parentToCheck);
        }

        private void SplitRangeWhenCommonParentIsRadDocument(DocumentElement commonParent, SelectionRange parentRange, SelectionRange expandedRange, LinkedList<SelectionRange> selectionRanges)
        {
            // For the document, blocks sit in sections, so the grandparent is compared instead.
            Func<DocumentElement, DocumentElement> parentToCheck = (child) => child.Parent.Parent;
            this.SplitRangeWhenCommonParentIsDocOrCellOrSection(commonParent, parentRange, expandedRange, selectionRanges, parentToCheck);
        }

        /// <summary>
        /// Handles a start inside a table: walks forward block by block from the start's top-level
        /// block until a paragraph or the end block, moving startPosition and startBlock for the
        /// caller. The first table is selected whole only if the start lies in its first row,
        /// otherwise from the start row to the table's end; later tables are selected whole.
        /// </summary>
        private IEnumerable<SelectionRange> GetSelectionRangesWhenStartIsInTable(DocumentPosition startPosition, Func<DocumentElement, DocumentElement> getParentToCheck, DocumentElement commonParent, SelectionRange parentRange, ref Block startBlock, Block endBlock)
        {
            LinkedList<SelectionRange> result = new LinkedList<SelectionRange>();

            Table currentTable = null;
            TableRow lastRow = null;

            bool shouldSplit = true;
            bool isFirstIteration = true;
            while (!(startBlock is Paragraph) && startBlock != endBlock)
            {
                if (isFirstIteration)
                {
                    LayoutBox deepNavBox = startPosition.GetCurrentTableCellBox();
                    // Climbs from the start's cell box to the row box of the table that is a
                    // direct child of the common parent.
                    while (getParentToCheck(deepNavBox.AssociatedDocumentElement).Parent != commonParent)
                    {
                        deepNavBox = deepNavBox.Parent;
                    }

                    lastRow = ((TableRowLayoutBox)deepNavBox).AssociatedTableRow;
                    currentTable = (Table)lastRow.Parent;
                    shouldSplit = currentTable.Rows.First == lastRow;
                }
                else
                {
                    shouldSplit = true;
                }

                if (shouldSplit)
                {
                    SelectionRange newRange = this.CreateSelectionRangeForDocumentElement(startBlock, parentRange, false);
                    result.AddLast(newRange);
                }
                else
                {
                    // Selects each row from the start row to the end of its table.
                    while (lastRow != null && currentTable != null && lastRow.Parent == currentTable)
                    {
                        SelectionRange newRange = this.CreateSelectionRangeForDocumentElement(lastRow, parentRange, false);
                        result.AddLast(newRange);
                        lastRow = lastRow.NextSibling as TableRow;
                    }
                }

                // Moves to the start of the next block and looks up its top-level block under the
                // common parent.
                startPosition.MoveToStartOfNextDocumentElement(startBlock);
                startBlock = GetChildBlockForCommonParent(startPosition, commonParent, getParentToCheck);
                isFirstIteration = false;
            }

            return result;
        }

        /// <summary>
        /// Mirror of the start case, walking backward from the end: the last table is selected
        /// whole only if the end lies in its last row, otherwise from the end row back to the
        /// table's first row. Ranges are added at the front to keep document order, and endPosition
        /// and endBlock are moved back for the caller.
        /// </summary>
        private IEnumerable<SelectionRange> GetSelectionRangesWhenEndIsInTable(DocumentPosition startPosition, DocumentPosition endPosition, Func<DocumentElement, DocumentElement> getParentToCheck, DocumentElement commonParent, SelectionRange parentRange, ref Block endBlock, bool shouldSelectOnlyEndingTable)
        {
            LinkedList<SelectionRange> result = new LinkedList<SelectionRange>();

            Table currentTable = null;
            TableRow lastRow = null;

            bool shouldSplit = true;
            bool isFirstIteration = true;
            while (!(endBlock is Paragraph) && startPosition < endPosition)
            {
                if (isFirstIteration)
                {
                    LayoutBox deepNavBox = endPosition.GetCurrentTableCellBox();
                    while (getParentToCheck(deepNavBox.AssociatedDocumentElement).Parent != commonParent)
                    {
                        deepNavBox = deepNavBox.Parent;
                    }

                    lastRow = ((TableRowLayoutBox)deepNavBox).AssociatedTableRow;
                    currentTable = (Table)lastRow.Parent;
                    shouldSplit = currentTable.Rows.Last == lastRow;
                }
                else
                {
                    shouldSplit = true;
                }

                if (shouldSplit)
                {
                    SelectionRange newRange = this.CreateSelectionRangeForDocumentElement(endBlock, parentRange, false);
                    result.AddFirst(newRange);
                }
                else
                {
                    // Selects each row from the end row back to the table's first row, each added
                    // at the front.
                    while (lastRow != null && currentTable != null && lastRow.Parent == currentTable)
                    {
                        SelectionRange newRange = this.CreateSelectionRangeForDocumentElement(lastRow, parentRange, false);
                        result.AddFirst(newRange);
                        lastRow = lastRow.PreviousSibling as TableRow;
                    }
                }

                // Steps just before the block, so the next lookup finds the previous top-level
                // block.
                endPosition.MoveToStartOfDocumentElement(endBlock);
                endPosition.MoveToPrevious();
                endBlock = GetChildBlockForCommonParent(endPosition, commonParent, getParentToCheck);

                isFirstIteration = false;

                // Set when startBlock and endBlock coincide; then only this one table is handled.
                if (shouldSelectOnlyEndingTable)
                {
                    break;
                }
            }
            
            //here reversing the created selection ranges
            return result.Reverse();
        }

        /// <summary>
        /// Splits a range whose common parent is a section, a cell or the document into leading
        /// table ranges, one text range and trailing table ranges, appended in that order. The
        /// helpers move expandedRange's own positions, so the text range ends up between the
        /// tables.
        /// </summary>
        private void SplitRangeWhenCommonParentIsDocOrCellOrSection(DocumentElement commonParent, SelectionRange parentRange, SelectionRange expandedRange, LinkedList<SelectionRange> selectionRanges, Func<DocumentElement, DocumentElement> getParentToCheck)
        {
            DocumentPosition startPosition = expandedRange.StartPosition;
            DocumentPosition endPosition = expandedRange.EndPosition;

            // Climbs from an element to its ancestor that is a direct child of the common parent,
            // returned as a block.
            Func<DocumentElement, Block> getChildWhenParagraph = (element) =>
            {
                DocumentElement current = element;
                if (getParentToCheck(current) != commonParent)
                {
                    while (getParentToCheck(current) != commonParent)
                    {
                        current = current.Parent;                        
                    }
                }

                return current as Block;
            };

            var startParagraph = startPosition.GetCurrentParagraphBox().AssociatedParagraph;
            var endParagraph = endPosition.GetCurrentParagraphBox().AssociatedParagraph;
            var startBlock = getChildWhenParagraph(startParagraph);
            var endBlock = getChildWhenParagraph(endParagraph);
            // Trailing table ranges wait here so they can be appended after the text range.
            Stack<SelectionRange> tableContent = new Stack<SelectionRange>();
            
            {
                //starting with a table
                if (getParentToCheck(startParagraph) != commonParent &&
                    startPosition != endPosition &&
                    startParagraph != startBlock)
                {
                    // startBlock and startPosition come back moved past the leading tables.
                    var startRanges = this.GetSelectionRangesWhenStartIsInTable(startPosition, getParentToCheck, commonParent, parentRange, ref startBlock, endBlock);
                    foreach (var range in startRanges)
                    {
                        selectionRanges.AddLast(range);
                    }
                }
            }

            {
                //ending with a table
                if (getParentToCheck(endParagraph) != commonParent &&
                    startPosition < endPosition &&
                    endParagraph != endBlock)
                {
                    // True when the start walk stopped on the end block itself, so the end walk
                    // handles only that table.
                    bool shouldSelectOnlyEndingTable = startBlock == endBlock;
                    var endRanges = this.GetSelectionRangesWhenEndIsInTable(startPosition, endPosition, getParentToCheck, commonParent, parentRange, ref endBlock, shouldSelectOnlyEndingTable);
                    foreach (var range in endRanges)
                    {
                        // The end helper returns ranges in reverse document order; pushing here
                        // and popping below restores it. Example: tables A then B come back as B,
                        // A, and popping yields A, then B.
                        tableContent.Push(range);
                    }
                } 
            }

            //need to create range for the paragraph block
            if (startPosition < endPosition ||
                (startPosition == endPosition &&
                startBlock is Paragraph))
            {
                // Text between the tables, from startPosition to endPosition as left by both
                // walks.
                SelectionRange paragraphWithoutTablesRange = new SelectionRange();
                paragraphWithoutTablesRange.StartPosition = new DocumentPosition(startPosition, true);
                paragraphWithoutTablesRange.EndPosition = new DocumentPosition(endPosition, true);

                // The paragraph mark counts as selected when the parent range reaches past this
                // piece, or ends at the same point and already selected it.
                if (parentRange.EndPosition > endPosition || (parentRange.EndPosition == endPosition && parentRange.IsLastParagraphSymbolSelected))
                {
                    paragraphWithoutTablesRange.IsLastParagraphSymbolSelected = true;
                }

                // Different sections at the two ends means this piece closes a section's last
                // paragraph.
                if (parentRange.EndPosition.GetCurrentSectionBox().AssociatedSection != endPosition.GetCurrentSectionBox().AssociatedSection)
                {
                    paragraphWithoutTablesRange.IsLastParagraphInSectionSelected = true;
                }

                paragraphWithoutTablesRange.ParentRange = parentRange;
                paragraphWithoutTablesRange.IsReversed = parentRange.IsReversed;

                // A collapsed piece is kept only if it carries a paragraph-mark flag; otherwise it
                // is unsubscribed and dropped.
                if (paragraphWithoutTablesRange.IsLastParagraphSymbolSelected ||
                    paragraphWithoutTablesRange.IsLastParagraphInSectionSelected ||
                    startPosition < endPosition)
                {
                    selectionRanges.AddLast(paragraphWithoutTablesRange);
                }
                else
                {
                    paragraphWithoutTablesRange.UnsubscribeFromEvents();
                }
            }

            while (tableContent.Count > 0)
            {
                var range = tableContent.Pop();
                selectionRanges.AddLast(range);
            }
        }

        /// <summary>
        /// Climbs from the paragraph at pos to its ancestor that getParentToCheck reports as a
        /// direct child of the common parent.
        /// </summary>
        private Block GetChildBlockForCommonParent(DocumentPosition pos, DocumentElement commonParent, Func<DocumentElement, DocumentElement> getParentToCheck)
        {
            DocumentElement currentNode = pos.GetCurrentParagraphBox().AssociatedDocumentElement;
            while (getParentToCheck(currentNode) != commonParent)
            {
                currentNode = currentNode.Parent;
            }

            return currentNode as Block;
        }

        private void CheckForDocumentChangeEventsSubscription()
        {
            // Does nothing until UnsubscribeFromDocumentChangeEvents has set the flag; then both
            // positions of each valid range are unsubscribed.
            if (this.shouldUnsubscribeFromDocumentChangeEvents)
            {
                foreach (var range in this)
                {
                    range.StartPosition.UnsubscribeFromDocumentChangeEvents();
                    range.EndPosition.UnsubscribeFromDocumentChangeEvents();
                }

                // Parents may not be stored in the list, so the last valid range's parent is
                // reached through its ParentRange.
                if(this.Last != null && this.Last.ParentRange != null)
                {
                    this.Last.ParentRange.StartPosition.UnsubscribeFromDocumentChangeEvents();
                    this.Last.ParentRange.EndPosition.UnsubscribeFromDocumentChangeEvents();
                }
            }
        }
    }
}
