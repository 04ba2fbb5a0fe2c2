/*
 * Describes one selected span of a document by its start and end positions, with flags for
 * direction, validity, parent range and selected paragraph symbols. The range listens to
 * PositionChanged on both ends. Any move or reassignment of an end drops the cached split into
 * paragraphs and tables and the computed range type, so both are rebuilt on the next read.
 * Enumerating the range yields those parts. Positions can be anchored to layout box indices before
 * a layout change and restored afterwards, carrying the selected element along.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.Layout;


namespace Telerik.WinForms.Documents.Selection
{
	public class SelectionRange : IEnumerable<SelectionRange>
	{
		#region Static fields

		/// <summary>
		/// Keys are exact types, and lookup uses GetType(), so a subclass of these elements maps to
		/// no entry and falls back to Composite.
		/// </summary>
		private static readonly Dictionary<Type, SelectionRangeType> documentElementToSelectionRangeType;

		#endregion

		#region Constructors

		static SelectionRange()
		{
            documentElementToSelectionRangeType = new Dictionary<Type, SelectionRangeType>();

            documentElementToSelectionRangeType.Add(typeof(Table), SelectionRangeType.Table);
            documentElementToSelectionRangeType.Add(typeof(TableRow), SelectionRangeType.TableRow);
            documentElementToSelectionRangeType.Add(typeof(TableCell), SelectionRangeType.TableCell);
        }

		/// <summary>
		/// Starts invalid; CreateRangePart marks its results valid.
		/// </summary>
		public SelectionRange()
		{
			this.IsValid = false;
		}

        #endregion

        private DocumentPosition startPosition;
        private DocumentPosition endPosition;
        private bool containsParagraphSymbolBeforeTable;
        private List<SelectionRange> rangeSplitToParagraphsAndTablesCache;
        private HierarchicalIndex selectedElementIndex;
        private SelectionRangeType? rangeType;

		#region Properties

		public DocumentPosition StartPosition
		{
			get
			{
				return this.startPosition;
			}
			set
			{
				// Reassigning the same object does nothing. A new object takes over the
				// PositionChanged subscription and clears the cached split and range type.
				if (!Object.ReferenceEquals(this.startPosition, value))
				{
					UnsubscribeFromDocumentPositionEvents(this.startPosition);
					this.startPosition = value;
					InvalidateCache();
					SubscribeToDocumentPositionEvents(this.startPosition);
				}
			}
		}

		public DocumentPosition EndPosition
		{
			get
			{
				return this.endPosition;
			}
			set
			{
				if (!Object.ReferenceEquals(this.endPosition, value))
				{
					UnsubscribeFromDocumentPositionEvents(this.endPosition);
					this.endPosition = value;
					InvalidateCache();
					SubscribeToDocumentPositionEvents(this.endPosition);
				}
			}
		}

		public bool IsReversed { get; internal set; }

		public bool IsValid { get; internal set; }

		public bool IsEmpty
		{
			// A collapsed range still counts as non-empty when it holds a whole element or the
			// last paragraph symbol.
			get { return this.StartPosition == this.EndPosition && this.SelectedElement == null && !this.IsLastParagraphSymbolSelected; }
		}
        
        /// <summary>
        /// The value is cached after the first computation. While either end is null the getter
        /// returns Composite without caching it.
        /// </summary>
        public SelectionRangeType RangeType 
        {
            get
            {
                if (this.rangeType.HasValue)
                {
                    return this.rangeType.Value;
                }

                if (this.StartPosition == null || this.EndPosition == null)
                {
                    return SelectionRangeType.Composite;
                }

                this.rangeType = GetRangeType(this.SelectedElement);

                return this.rangeType.Value;
            }
            internal set
            {
                this.rangeType = value;
            }
        }

		internal bool ContainsParagraphSymbolBeforeTable
		{
			get
			{
				return this.containsParagraphSymbolBeforeTable;
			}
			set
			{
				this.containsParagraphSymbolBeforeTable = value;
			}
		}


		internal DocumentElement SelectedElement { get; set; }

		/// <summary>The paragraph or table this range covers once split (a table when the whole table is in the range).</summary>
		internal DocumentElement RangeOwner
		{
			get { return this.SelectedElement; }
		}

		/// <summary>The innermost range that covers a document element: this part, or null when it covers none.</summary>
		internal SelectionRange DeepestRange
		{
			get { return this.SelectedElement != null ? this : null; }
		}

		/// <summary>The parts of the range: its paragraphs and the tables it holds whole.</summary>
		public IEnumerator<SelectionRange> GetEnumerator()
		{
			return SelectionRangeCollection.SplitRangeToParagraphsAndTables(this).GetEnumerator();
		}

		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return this.GetEnumerator();
		}


		internal bool IsFragment
		{
			get { return this.ParentRange != null; }
		}


		internal SelectionRange ParentRange { get; set; }


		internal bool IsLastParagraphSymbolSelected { get; set; }

		internal bool IsLastParagraphInSectionSelected { get; set; }


		internal bool IsLastRange { get; set; }

		/// <summary>
		/// Setting the list also gives each part a one-element cache that holds only that part.
		/// </summary>
		internal List<SelectionRange> RangeSplitToParagraphsAndTablesCache
		{
			get
			{
				return this.rangeSplitToParagraphsAndTablesCache;
			}
			set
			{
				this.rangeSplitToParagraphsAndTablesCache = value;

				if (this.rangeSplitToParagraphsAndTablesCache != null)
				{
					foreach (SelectionRange range in this.rangeSplitToParagraphsAndTablesCache)
					{
						range.rangeSplitToParagraphsAndTablesCache = new List<SelectionRange>() { range };
					}
				}
			}
		}

		#endregion

		#region Methods

		public bool ContainsPosition(DocumentPosition position)
		{
			// The start is inclusive and the end exclusive: a range from 5 to 8 contains 5, 6 and
			// 7 but not 8, and a collapsed range contains nothing.
			return position >= this.StartPosition && position < this.EndPosition;
		}

		/// <summary>
		/// Copies every descriptive property of the given range but takes the new ends. ParentRange
		/// is copied from that range rather than set to it.
		/// </summary>
		internal static SelectionRange CreateRangePart(DocumentPosition startPosition, DocumentPosition endPosition, SelectionRange origianlRange)
		{
			SelectionRange newRange = new SelectionRange();
			newRange.StartPosition = startPosition;
			newRange.EndPosition = endPosition;
			newRange.IsValid = true;
			newRange.SelectedElement = origianlRange.SelectedElement;
			newRange.RangeType = origianlRange.RangeType;
			newRange.IsReversed = origianlRange.IsReversed;
			newRange.ParentRange = origianlRange.ParentRange;
			newRange.ContainsParagraphSymbolBeforeTable = origianlRange.ContainsParagraphSymbolBeforeTable;
			newRange.IsLastParagraphSymbolSelected = origianlRange.IsLastParagraphSymbolSelected;
			newRange.IsLastParagraphInSectionSelected = origianlRange.IsLastParagraphInSectionSelected;
			newRange.IsLastRange = origianlRange.IsLastRange;
			return newRange;
		}

		/// <summary>
		/// Spans the element from its first to its last position, or one step past the last when
		/// moveEndToNext is set. Both ends are new positions, and the direction follows the parent
		/// range, or forward when there is none.
		/// </summary>
		internal static SelectionRange CreateSelectionRangeForDocumentElement(DocumentElement element, SelectionRange parentRange, bool moveEndToNext)
		{
			var layoutBox = element.GetRootDocument().DocumentLayoutBox;

			DocumentPosition position = new DocumentPosition(layoutBox, false);
			position.MoveToStartOfDocumentElement(element);
			SelectionRange result = new SelectionRange();

			result.StartPosition = new DocumentPosition(position, true);

			position.MoveToEndOfDocumentElement(element);
			if (moveEndToNext)
				position.MoveToNext();

			result.EndPosition = new DocumentPosition(position, true);
			result.ParentRange = parentRange;
			result.IsReversed = parentRange == null ? false : parentRange.IsReversed;
			result.SelectedElement = element;
			return result;
		}

		/// <summary>
		/// The end is released by disposing it, and a null end is skipped.
		/// </summary>
		internal void UnsubscribeStartPositionFromEvents()
		{
			if (this.startPosition == null)
				return;
			this.startPosition.Dispose();
		}

		internal void UnsubscribeEndPositionFromEvents()
		{
			if (this.EndPosition == null)
				return;
			this.EndPosition.Dispose();
		}

		internal void UnsubscribeFromEvents()
		{
			UnsubscribeStartPositionFromEvents();
			UnsubscribeEndPositionFromEvents();
		}

	    /// <summary>
	    /// Both ends become new positions, so the copy shares none with this range. ParentRange is
	    /// not copied, so the copy is never a fragment.
	    /// </summary>
	    internal SelectionRange CreateCopy()
	    {
	        SelectionRange newRange = new SelectionRange();
	        newRange.StartPosition = new DocumentPosition(this.StartPosition, true);
	        newRange.EndPosition = new DocumentPosition(this.EndPosition, true);

	        if (this.SelectedElement != null)
	        {
                newRange.SelectedElement = this.SelectedElement;
            }

	        newRange.RangeType = this.RangeType;
	        newRange.ContainsParagraphSymbolBeforeTable = this.ContainsParagraphSymbolBeforeTable;
	        newRange.IsLastParagraphSymbolSelected = this.IsLastParagraphSymbolSelected;
	        newRange.IsLastParagraphInSectionSelected = this.IsLastParagraphInSectionSelected;
	        newRange.IsReversed = this.IsReversed;
	        newRange.IsLastRange = this.IsLastRange;

	        return newRange;
	    }

        /// <summary>
        /// Call this before a layout change and pair it with RestorePositions afterwards. The
        /// selected element is stored as the hierarchical index of its first layout box.
        /// </summary>
        internal void AnchorPositions()
        {
            this.StartPosition.AnchorToCurrentBoxIndex();
            this.EndPosition.AnchorToCurrentBoxIndex();

            if (this.SelectedElement != null && this.SelectedElement.FirstLayoutBox != null)
            {
                this.selectedElementIndex = HierarchicalIndex.GetHierarchicalIndexByBox(this.SelectedElement.FirstLayoutBox, 0);
            }
        }

        /// <summary>
        /// The selected element is found again from the saved index against the restored start's
        /// document box. When no index was saved, the current element is kept.
        /// </summary>
        internal void RestorePositions()
        {
            this.StartPosition.RestorePositionFromBoxIndex();
            this.EndPosition.RestorePositionFromBoxIndex();
        
            if (selectedElementIndex != null)
            {
                this.SelectedElement =
                    HierarchicalIndex.GetBoxByHierarchicalIndex(this.StartPosition.DocumentBox, selectedElementIndex).AssociatedDocumentElement;
            }
        }

        private static SelectionRangeType GetRangeType(DocumentElement selectionElement)
        {
            SelectionRangeType selectionRangeType;

            if (selectionElement != null && documentElementToSelectionRangeType.TryGetValue(selectionElement.GetType(), out selectionRangeType))
            {
                return selectionRangeType;
            }

	        return SelectionRangeType.Composite;
		}

		private void SubscribeToDocumentPositionEvents(DocumentPosition documentPosition)
		{
			if (documentPosition != null)
			{
				documentPosition.PositionChanged += this.DocumentPositionChanged;
			}
		}

		private void UnsubscribeFromDocumentPositionEvents(DocumentPosition documentPosition)
		{
			if (documentPosition != null)
			{
				documentPosition.PositionChanged -= this.DocumentPositionChanged;
			}
		}

		private void DocumentPositionChanged(object sender, EventArgs e)
		{
			InvalidateCache();
		}

		private void InvalidateCache()
		{
			this.RangeSplitToParagraphsAndTablesCache = null;
            this.rangeType = null;
		}

		#endregion
	}
}
