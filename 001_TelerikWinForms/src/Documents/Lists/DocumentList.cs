/*
 * Tracks the paragraphs of one numbered or bulleted list in a RadDocument and computes the number
 * each item shows on every level, including per-paragraph number skips. Paragraphs are kept in two
 * collections: real ones placed in the document layout, which are numbered, and fake ones whose
 * layout box is removed or that have no root document. Before most numbering queries,
 * EnsureParagraphsAreSorted moves paragraphs between the two collections and re-sorts the real
 * ones by layout position, but only re-sorts when areIndexesDirty is set. The style is stored
 * directly while no document is set. Once a document is set, the style is registered with its
 * ListManager and looked up by ID.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Lists
{
	public class DocumentList
	{
		/// <summary>
		/// Paragraphs counted as fake by IsParagraphFake. They are left out of numbering but still
		/// counted by ParagraphsCount, and they supply the RightIndent given to newly added
		/// paragraphs.
		/// </summary>
		private List<Paragraph> fakeParagraphs;
		/// <summary>
		/// Real list items. They are in document order only after EnsureParagraphsAreSorted has
		/// run.
		/// </summary>
		private List<Paragraph> paragraphs;
		/// <summary>
		/// Set whenever a real paragraph is added, and cleared after EnsureParagraphsAreSorted
		/// re-sorts.
		/// </summary>
		private bool areIndexesDirty;
		private RadDocument document;
		/// <summary>
		/// Used only while Document is null; after that the style is resolved through styleId in
		/// the document's ListManager.
		/// </summary>
		private ListStyle style;
		private int styleId;

		#region Constructors

		/// <summary>
		/// ID stays -1 when no id is passed. styleId is assigned before Document so that the Style
		/// setter can look up and unsubscribe any style already registered under that ID. The style
		/// is then registered through the setter.
		/// </summary>
		public DocumentList(ListStyle style, RadDocument document, int? id = null)
		{
			this.ID = -1;

			this.fakeParagraphs = new List<Paragraph>();
			this.paragraphs = new List<Paragraph>();
			this.numbersToSkip = new Dictionary<Paragraph, int>();

			if (id != null)
			{
				this.ID = id.Value;
			}

			//style should be set through property
			this.styleId = style.ID;
			this.Document = document;
			this.Style = style;
		}

		/// <summary>
		/// Same as the main constructor, and also records whether inserting content should start a
		/// new list.
		/// </summary>
		public DocumentList(ListStyle style, RadDocument document, int? id, bool shouldCreateNewDocumentListOnInsert)
			: this(style, document, id)
		{
			NewListOnInsert = shouldCreateNewDocumentListOnInsert;
		}

		#endregion

		public int ID
		{
			get;
			internal set;
		}

		/// <summary>
		/// Unlike ParagraphCount, this count includes fake paragraphs.
		/// </summary>
		protected int ParagraphsCount
		{
			get
			{
				return this.paragraphs.Count + this.fakeParagraphs.Count;
			}
		}

		public int StyleId
		{
			get
			{
				return this.styleId;
			}
		}

		/// <summary>
		/// With a document, each read goes through the ListManager by styleId, so it returns
		/// whatever style is registered under that ID. The setter detaches from the old style's
		/// level events, stores or registers the new style, invalidates layout once, and then
		/// subscribes to ActualStyle. ActualStyle may be a different object from the one just
		/// assigned.
		/// </summary>
		public ListStyle Style
		{
			get
			{
				if (Document == null)
				{
					return this.style;
				}

				return Document.ListManager.GetListStyleById(this.styleId);
			}
			set
			{
				if (this.style != null)
				{
					UnsubscribeFromLevelsEvents(this.style);
				}
				else if (this.styleId != -1 && Document != null)
				{
					ListStyle style = Document.ListManager.GetListStyleById(this.styleId);
					//the style may not be registered at the moment
					if (style != null)
					{
						UnsubscribeFromLevelsEvents(style);
					}
				}

				// This check runs only after the old subscription has been removed.
				if (value == null)
				{
					throw new ArgumentNullException("Style");
				}

				if (Document == null)
				{
					this.style = value;
					this.styleId = this.style.ID;
				}
				else
				{
					Document.ListManager.RegisterListStyleIfNecessary(value);
					this.styleId = value.ID;
					this.EnsureParagraphsMeasureIsInvalidated();
				}

				SusbscribeToLevelsEvents(this.ActualStyle);
			}
		}

		private void UnsubscribeFromLevelsEvents(ListStyle style)
		{
			style.Levels.ItemChanged -= this.Levels_ItemChanged;
		}

		private void SusbscribeToLevelsEvents(ListStyle style)
		{
			style.Levels.ItemChanged += this.Levels_ItemChanged;
		}

		/// <summary>
		/// Any change in a level of the style relays out every real paragraph, since numbering and
		/// indents depend on the levels.
		/// </summary>
		void Levels_ItemChanged(object sender, NotifyCollectionChangeEventArgs e)
		{
			this.InvalidateAllParagraphs();
		}

		/// <summary>
		/// When Style has a non-empty NumStyleLink, the linked style is resolved by the
		/// ListManager; otherwise Style itself is used.
		/// </summary>
		public ListStyle ActualStyle
		{
			get
			{
				if (Document == null)
				{
					return this.style;
				}

				if (string.IsNullOrEmpty(this.Style.NumStyleLink))
				{
					return this.Style;
				}
				return Document.ListManager.GetProperListStyle(this.StyleId);
			}
		}

		public RadDocument Document
		{
			get
			{
				return document;
			}
			set
			{
				SetDocument(value);
			}
		}

		public Paragraph FirstParagraph
		{
			get
			{
				return this.paragraphs.FirstOrDefault();
			}
		}

		internal bool NewListOnInsert
		{
			get;
			set;
		}

		/// <summary>
		/// A document can be set only once. A style held while detached is moved into the
		/// ListManager, and the field is cleared so that later reads go through styleId. The list
		/// is then registered with the document.
		/// </summary>
		internal void SetDocument(RadDocument newDocument)
		{
			if (document != null)
			{
				throw new InvalidOperationException("You can only set the document to lists which don't have one.");
			}

			this.document = newDocument;
			if (document != null)
			{
				if (style != null)
				{
					document.ListManager.RegisterListStyleIfNecessary(style);
					this.styleId = style.ID;
					this.style = null;
				}

				document.ListManager.RegisterDocumentList(this);
			}
		}

		/// <summary>
		/// After sorting, removes the starting paragraph and every real paragraph after it, and
		/// returns them in document order. For example, with [A, B, C, D] and starting paragraph C,
		/// it returns [C, D] and leaves [A, B]. Removed events are not unhooked and fake paragraphs
		/// are untouched.
		/// </summary>
		internal List<Paragraph> ExtractParagraphsToEndOfList(Paragraph startingParagraph)
		{
			if (!paragraphs.Contains(startingParagraph))
			{
				throw new ArgumentException("Paragraph should be in the list. (listId = " + this.ID + ")");
			}

			this.EnsureParagraphsAreSorted();

			List<Paragraph>removedParagraphs = new List<Paragraph>();
			bool shouldRemove = false;
			foreach (Paragraph p in this.paragraphs)
			{
				if (p == startingParagraph)
				{
					shouldRemove = true;
				}

				if (shouldRemove)
				{
					removedParagraphs.Add(p);
				}
			}

			foreach (Paragraph paragraph in removedParagraphs)
			{
				this.paragraphs.Remove(paragraph);
			}

			return removedParagraphs;
		}

		/// <summary>
		/// Returns the nearest list paragraph positioned before the given one, which need not
		/// belong to the list. It returns null when the list is empty, or when the paragraph is the
		/// first item or comes before it. The sort here compares document positions and does not
		/// clear areIndexesDirty.
		/// </summary>
		internal Paragraph GetParagraphBefore(Paragraph paragraph)
		{
			if (paragraphs.Count == 0)
			{
				return null;
			}

			paragraphs.Sort(TableOfContentsField.CompareParagraphsByPositionInDocument);

			Paragraph firstParagraph = this.paragraphs.FirstOrDefault();

			if (TableOfContentsField.CompareParagraphsByPositionInDocument(paragraph, firstParagraph) == -1 || firstParagraph == paragraph)
			{
				return null;
			}

			// Scans backward, so the first paragraph that the target follows (comparison result 1)
			// is the closest one before it.
			for (int i = this.paragraphs.Count - 1; i >= 0; i--)
			{
				if (TableOfContentsField.CompareParagraphsByPositionInDocument(paragraph, this.paragraphs[i]) == 1)
				{
					return this.paragraphs[i];
				}
			}

			return null;
		}

		/// <summary>
		/// Offset added to a paragraph's level counter in GetListItemIndexOnAllLevels. Later items
		/// on the same level carry it forward because the counter continues from there.
		/// </summary>
		Dictionary<Paragraph, int> numbersToSkip;
		/// <summary>
		/// One-shot flag: the Ensure*Invalidated methods relayout only while it is true, and then
		/// clear it. Nothing in this class sets it back to true.
		/// </summary>
		internal bool shouldParagraphsMeasureBeInvalidated = true;

		internal void RemoveNumberSkip(Paragraph paragraph)
		{
			numbersToSkip.Remove(paragraph);
			InvalidateAllParagraphs();
		}

		/// <summary>
		/// Uses the current stored order without sorting. It returns the shown number of the
		/// previous same-level item, including StartingIndex, or 0 when there is none or the
		/// paragraph is not in the list.
		/// </summary>
		internal int GetMinimumPossibleNumberForParagraph(Paragraph paragraph)
		{
			int paragraphIndex = paragraphs.IndexOf(paragraph);
			Paragraph previousParagraphOnSameLevel = null;
			for (int i = paragraphIndex - 1; i >= 0; i--)
			{
				if (paragraphs[i].ListLevel == paragraph.ListLevel)
				{
					previousParagraphOnSameLevel = paragraphs[i];
					break;
				}
			}

			if (previousParagraphOnSameLevel == null)
			{
				return 0;
			}

			int[] indexes = this.GetListItemIndexOnAllLevels(previousParagraphOnSameLevel);
			return indexes[previousParagraphOnSameLevel.ListLevel];
		}

		/// <summary>
		/// Zero-based count of earlier items on the same level anywhere in the list, in stored
		/// order. For example, with levels [0, 1, 0, 1, 1] the last item gets 2, from the items at
		/// positions 1 and 3.
		/// </summary>
		internal int CalculateNumberOfParagraph(Paragraph paragraph)
		{
			int paragraphIndex = paragraphs.IndexOf(paragraph);
			int number = 0;
			for (int i = paragraphIndex - 1; i >= 0; i--)
			{
				if (paragraphs[i].ListLevel == paragraph.ListLevel)
				{
					number++;
				}
			}

			return number;
		}

		/// <summary>
		/// Replaces any existing skip. For the first stored paragraph, the skip also moves its
		/// level's starting index to skip + 1; for example, a skip of 4 gives a starting index of
		/// 5.
		/// </summary>
		internal void AddNumberSkip(Paragraph paragraph, int skipWith)
		{
			numbersToSkip[paragraph] = skipWith;
			if (this.FirstParagraph == paragraph)
			{
				ListLevelStyle level = this.ActualStyle.Levels[paragraph.ListLevel];
				level.StartingIndexInternal = skipWith + 1;
			}
			InvalidateAllParagraphs();
		}

		/// <summary>
		/// Returns 0 when the paragraph has no skip.
		/// </summary>
		internal int GetNumberSkip(Paragraph paragraph)
		{
			int skipNumber = 0;
			this.numbersToSkip.TryGetValue(paragraph, out skipNumber);
			return skipNumber;
		}

		/// <summary>
		/// Relayouts only the items from paragraphIndex to the end, and only while the one-shot
		/// flag is set.
		/// </summary>
		private void EnsureSubsequentParagraphsMeasureIsInvalidated(int paragraphIndex)
		{
			if (this.shouldParagraphsMeasureBeInvalidated)
			{
				for (int i = paragraphIndex; i < this.paragraphs.Count; i++)
				{
					this.paragraphs[i].InvalidateAssociatedBoxesLayout();
				}

				this.shouldParagraphsMeasureBeInvalidated = false;
			}
		}

		private void EnsureParagraphsMeasureIsInvalidated()
		{
			if (this.shouldParagraphsMeasureBeInvalidated)
			{
				this.InvalidateAllParagraphs();
				this.shouldParagraphsMeasureBeInvalidated = false;
			}
		}

		private void InvalidateAllParagraphs()
		{
			foreach (Paragraph paragraph in this.paragraphs)
			{
				paragraph.InvalidateAssociatedBoxesLayout();
			}
		}

		private void EnsureListHasDocument()
		{
			if (Document == null)
			{
				throw new InvalidOperationException("The list must have a document to perform this operation.");
			}
		}

		internal bool ContainsParagraph(Paragraph par)
		{
			return this.paragraphs.Contains(par);
		}

		private void EnsureParagraphIsInThisList(Paragraph paragraph)
		{
			this.Document.ListManager.GetDocumentListById(paragraph.ListId);
		}

		public void AddParagraph(Paragraph paragraph)
		{
			this.AddParagraph(paragraph, 0);
		}

		/// <summary>
		/// Only assigns ListId and ListLevel on the paragraph; this list's collections change
		/// through AddParagraphInternal.
		/// </summary>
		public void AddParagraph(Paragraph paragraph, int listLevel)
		{
			paragraph.ListId = this.ID;
			paragraph.ListLevel = listLevel;
		}

		/// <summary>
		/// Requires a document and a level below 9. A new item copies the RightIndent of the last
		/// stored fake paragraph, or else of the last real one. It hooks Removed so that a deleted
		/// paragraph leaves the list, and a real paragraph marks the order as dirty.
		/// </summary>
		internal void AddParagraphInternal(Paragraph paragraph, int listLevel)
		{
			this.EnsureListHasDocument();

			if (listLevel >= 9)
			{
				throw new ArgumentOutOfRangeException("listLevel", "The list level must be less than the number of levels in the list style.");
			}

			paragraph.GetRootDocument();

			if (this.fakeParagraphs.Count > 0)
			{
				paragraph.RightIndent = this.fakeParagraphs[this.fakeParagraphs.Count - 1].RightIndent;
			}
			else if (this.paragraphs.Count > 0)
			{
				paragraph.RightIndent = this.paragraphs[this.paragraphs.Count - 1].RightIndent;
			}

			paragraph.Removed += paragraph_Removed;

			if (IsParagraphFake(paragraph))
			{
				fakeParagraphs.Add(paragraph);
			}
			else
			{
				this.paragraphs.Add(paragraph);
				this.EnsureParagraphsMeasureIsInvalidated();
				this.areIndexesDirty = true;
			}
		}

		/// <summary>
		/// Searches forward in stored order for the first other paragraph on the same level. It
		/// returns null if the paragraph is absent or has no such successor.
		/// </summary>
		internal Paragraph GetNextParagraphOnSameLevel(Paragraph paragraph)
		{
			Paragraph nextParagraphOnSameLevel = null;
			int indexOfParagraph = this.paragraphs.IndexOf(paragraph);
			if (indexOfParagraph > -1)
			{
				for (int i = indexOfParagraph; i < this.paragraphs.Count; i++)
				{
					if (this.paragraphs[i] != paragraph && this.paragraphs[i].ListLevel == paragraph.ListLevel)
					{
						nextParagraphOnSameLevel = this.paragraphs[i];
						break;
					}
				}
			}

			return nextParagraphOnSameLevel;
		}

		/// <summary>
		/// When a real item goes, its skip moves to the next same-level item, overwriting that
		/// item's own skip, so the numbers that follow stay unchanged. If there is no such item,
		/// the skip is dropped. Paragraphs not in the real list are removed from the fake list,
		/// which does nothing if they are absent there too.
		/// </summary>
		private void RemoveParagraphInternal(Paragraph paragraph)
		{
			if (this.paragraphs.Contains(paragraph))
			{
				Paragraph nextParagraphOnSameLevel = this.GetNextParagraphOnSameLevel(paragraph);

				if (nextParagraphOnSameLevel != null)
				{
					if (this.numbersToSkip.ContainsKey(paragraph))
					{
						int numberToSkipPreviousParagraph = this.numbersToSkip[paragraph];
						this.numbersToSkip.Remove(paragraph);

						if (!this.numbersToSkip.ContainsKey(nextParagraphOnSameLevel))
						{
							this.numbersToSkip.Add(nextParagraphOnSameLevel, numberToSkipPreviousParagraph);
						}
						else if (this.numbersToSkip[nextParagraphOnSameLevel] != numberToSkipPreviousParagraph)
						{
							this.numbersToSkip[nextParagraphOnSameLevel] = numberToSkipPreviousParagraph;
						}
					}
				}

				this.paragraphs.Remove(paragraph);
				this.EnsureParagraphsMeasureIsInvalidated();
			}
			else
			{
				this.fakeParagraphs.Remove(paragraph);
			}
		}

		/// <summary>
		/// Detaches itself so the handler runs at most once per paragraph.
		/// </summary>
		void paragraph_Removed(object sender, EventArgs e)
		{
			Paragraph paragraph = (Paragraph)sender;
			this.RemoveParagraphInternal(paragraph);
			paragraph.Removed -= paragraph_Removed;
		}

		/// <summary>
		/// Setting removingFromOldList skips the list lookup for the paragraph's ListId. Otherwise
		/// it behaves like the Removed handler.
		/// </summary>
		public void RemoveParagraph(Paragraph paragraph, bool removingFromOldList = false)
		{
			this.EnsureListHasDocument();

			if (!removingFromOldList)
			{
				this.EnsureParagraphIsInThisList(paragraph);
			}

			this.RemoveParagraphInternal(paragraph);
			paragraph.Removed -= paragraph_Removed;
		}

		#region Indentation

		/// <summary>
		/// Collects each item whose level is deeper than the item before it, that is, the first
		/// item of each nested run. For example, levels [0, 1, 1, 0, 1, 2] give the items at
		/// positions 0, 1, 4 and 5.
		/// </summary>
		internal List<Paragraph> GetFirstParagraphsForLevel()
		{
			this.EnsureParagraphsAreSorted();
			List<Paragraph> result = new List<Paragraph>();
			int lastStartedListLevel = -1;
			for (int i = 0; i < this.paragraphs.Count; i++)
			{
				if (this.paragraphs[i].ListLevel > lastStartedListLevel)
				{
					result.Add(this.paragraphs[i]);
				}

				lastStartedListLevel = this.paragraphs[i].ListLevel;
			}

			return result;
		}

		internal virtual int GetListItemIndex(Paragraph paragraph)
		{
			return this.GetListItemIndexOnAllLevels(paragraph)[paragraph.ListLevel];
		}

		/// <summary>
		/// Returns the number that would be shown for each level (if the level has a number part) for this paragraph if it is the last item in the list.
		/// </summary>
		internal virtual int[] GetListItemIndexOnAllLevels(Paragraph paragraph)
		{
			this.EnsureListHasDocument();
			this.EnsureParagraphsAreSorted();

			int[] resultNumbersByLevels = new int[this.ActualStyle.Levels.Count];

			int lastUsedLevel = -1;
			foreach (Paragraph currentParagraph in this.paragraphs)
			{
				int currentLevel = currentParagraph.ListLevel;

				for (int i = lastUsedLevel + 1; i < resultNumbersByLevels.Length; i++)
				{
					resultNumbersByLevels[i] = 0;
				}

				if (currentLevel <= lastUsedLevel)
				{
					resultNumbersByLevels[currentLevel]++;
				}

				int numberToSkip;
				bool contains = this.numbersToSkip.TryGetValue(currentParagraph, out numberToSkip);
				if (contains)
				{
					resultNumbersByLevels[currentParagraph.ListLevel] += numberToSkip;
				}

				lastUsedLevel = currentParagraph.ListLevel;

				if (currentParagraph == paragraph)
				{
					break;
				}
			}

			for (int i = 0; i < resultNumbersByLevels.Length; i++)
			{
				resultNumbersByLevels[i] += this.ActualStyle.Levels[i].StartingIndex;
			}

			return resultNumbersByLevels;
		}

		/// <summary>
		/// Position among the sorted real items, or -1 if the paragraph is absent.
		/// </summary>
		internal virtual int GetAbsoluteListItemIndex(Paragraph paragraph)
		{
			this.EnsureParagraphsAreSorted();
			return this.paragraphs.IndexOf(paragraph);
		}

		/// <summary>
		/// A paragraph counts as fake when its first layout box is marked removed or it has no root
		/// document.
		/// </summary>
		private bool IsParagraphFake(Paragraph p)
		{
			if (!p.FirstLayoutBox.IsRemoved)
			{
				return p.GetRootDocument() == null;
			}
			return true;
		}

		/// <summary>
		/// Scans backward so that RemoveAt does not shift the indexes still to be visited.
		/// invalidateGreaterIndexesFrom ends as the smallest index removed, and relayout runs from
		/// there on. Fake paragraphs that have become real again are appended and mark the order
		/// dirty.
		/// </summary>
		internal void EnsureParagraphsAreSifted()
		{
			int? invalidateGreaterIndexesFrom = null;

			for (int i = this.paragraphs.Count - 1; i >= 0; i--)
			{
				if (this.IsParagraphFake(paragraphs[i]))
				{
					this.fakeParagraphs.Add(paragraphs[i]);
					this.paragraphs.RemoveAt(i);
					invalidateGreaterIndexesFrom = i;
				}
			}

			if (invalidateGreaterIndexesFrom != null)
			{
				this.EnsureSubsequentParagraphsMeasureIsInvalidated(invalidateGreaterIndexesFrom.Value);
			}

			for (int i = this.fakeParagraphs.Count - 1; i >= 0; i--)
			{
				Paragraph paragraph = this.fakeParagraphs[i];

				if (!IsParagraphFake(paragraph))
				{
					this.fakeParagraphs.RemoveAt(i);
					this.paragraphs.Add(paragraph);
					this.EnsureParagraphsMeasureIsInvalidated();
					this.areIndexesDirty = true;
				}
			}
		}

		/// <summary>
		/// Sifting runs first so that paragraphs returning from the fake list are included in the
		/// sort. Each hierarchical layout index is computed once into the dictionary, not on every
		/// comparison.
		/// </summary>
		internal void EnsureParagraphsAreSorted()
		{
			this.EnsureParagraphsAreSifted();
			if (!this.areIndexesDirty)
			{
				return;
			}

			Dictionary<Paragraph, HierarchicalIndex> indexes = new Dictionary<Paragraph, HierarchicalIndex>();

			foreach (Paragraph paragraph in this.paragraphs)
			{
				indexes[paragraph] = HierarchicalIndex.GetHierarhicalIndexInLayoutBoxTree((Layout.ParagraphLayoutBox)paragraph.FirstLayoutBox);
			}

			this.paragraphs.Sort((a, b) => indexes[a].CompareTo(indexes[b]));

			this.areIndexesDirty = false;
		}

		#endregion Indentation

		#region Public API

		/// <summary>
		/// Shifts every level by 24 units; DecreaseLeftIndent uses -24.
		/// </summary>
		public void IncreaseLeftIndent()
		{
			this.IncreaseLeftIndent(24);
		}

		public void DecreaseLeftIndent()
		{
			this.IncreaseLeftIndent(-24);
		}

		public int ParagraphCount
		{
			get
			{
				return this.paragraphs.Count;
			}
		}

		public IEnumerable<Paragraph> Paragraphs
		{
			get
			{
				return this.paragraphs;
			}
		}

		/// <summary>
		/// Refuses the change if any level's indent would become negative. For example, a level at
		/// 10 with -24 would reach -14, so the result is false.
		/// </summary>
		internal bool CanUpdateLeftIndent(double indent)
		{
			foreach (ListLevelStyle listLevel in this.ActualStyle.Levels)
			{
				if (listLevel.Indent + indent < 0)
				{
					return false;
				}
			}

			return true;
		}

		/// <summary>
		/// All or nothing: either every level shifts, or none does.
		/// </summary>
		internal void IncreaseLeftIndent(double indent)
		{
			if (!this.CanUpdateLeftIndent(indent))
			{
				return;
			}

			foreach (ListLevelStyle listLevel in this.ActualStyle.Levels)
			{
				listLevel.Indent += indent;
			}

			this.InvalidateAllParagraphs();
		}

		/// <summary>
		/// Sets every level to the same absolute indent. Negative values are ignored.
		/// </summary>
		public void ChangeLeftIndent(double indent)
		{
			if (indent < 0)
			{
				return;
			}

			foreach (ListLevelStyle listLevel in this.ActualStyle.Levels)
			{
				listLevel.Indent = indent;
			}
		}

		/// <summary>
		/// Starts at the caret's paragraph, or at the start of the first selection range. It walks
		/// back past empty paragraphs that are not in a list, and returns the list of the first
		/// list paragraph it reaches. Otherwise it checks only the immediate next sibling. A
		/// sibling that is not a Paragraph ends the search because the cast yields null.
		/// </summary>
		public static DocumentList GetProperListInfo(RadDocument document)
		{
			Paragraph paragraph;
			if (document.Selection.IsEmpty)
			{
				paragraph = document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
			}
			else
			{
				paragraph = document.Selection.Ranges.First.StartPosition.GetCurrentParagraphBox().AssociatedParagraph;
			}

			Paragraph precedingParagraph = paragraph.PreviousSibling as Paragraph;
			while (precedingParagraph != null && (!precedingParagraph.IsInList && precedingParagraph.IsEmpty))
			{
				precedingParagraph = precedingParagraph.PreviousSibling as Paragraph;
			}

			if (precedingParagraph != null && precedingParagraph.IsInList)
			{
				return document.ListManager.GetDocumentListById(precedingParagraph.ListId);
			}

			Paragraph followingParagraph = paragraph.NextSibling as Paragraph;
			if(followingParagraph != null && followingParagraph.IsInList)
			{
				return document.ListManager.GetDocumentListById(followingParagraph.ListId);
			}

			return null;
		}

		/// <summary>
		/// The new list uses the same style object and document as this one. No ID is passed, so
		/// the constructor leaves ID at -1.
		/// </summary>
		internal virtual DocumentList CreateListCopy()
		{
			ListStyle styleCopy = this.Style;
			RadDocument document = this.Document;
			int? id = null;
			DocumentList copy = new DocumentList(styleCopy, document, id);

			return copy;
		}

		/// <summary>
		/// Recreates the source lists under the same keys in the destination, skipping keys or list
		/// objects already present there. Ordering by NumStyleLink creates lists with a null or
		/// empty link before lists with a non-empty one. Each new list registers itself with
		/// documentTo through its constructor.
		/// </summary>
		internal static void CopyExactLists(RadDocument documentFrom, RadDocument documentTo)
		{
			if (documentFrom == null || documentTo == null)
			{
				return;
			}

			var sortedLists = documentFrom.DocumentLists.OrderBy(kvp => kvp.Value.Style.NumStyleLink);
			foreach (var pair in sortedLists)
			{
				if (!documentTo.DocumentLists.ContainsKey(pair.Key) && !documentTo.DocumentLists.ContainsValue(pair.Value))
				{
					new DocumentList(pair.Value.Style, documentTo, pair.Key);
				}
			}
		}

		/// <summary>
		/// Each list gets a copied ListStyle and no explicit ID, so source IDs are not kept.
		/// Callers remap paragraphs with VisitElement.
		/// </summary>
		internal static void CopyLists(RadDocument documentFrom, RadDocument documentTo)
		{
			foreach (var pair in documentFrom.DocumentLists)
			{
				new DocumentList(new ListStyle(pair.Value.Style), documentTo);
			}
		}

		/// <summary>
		/// Depth-first walk over the element and all descendants. A paragraph whose ListId appears
		/// as a key gets the mapped ID; other IDs are left unchanged.
		/// </summary>
		internal static void VisitElement(DocumentElement element, Dictionary<int, int> oldListIdsToNew)
		{
			if (element is Paragraph)
			{
				Paragraph paragraph = (Paragraph)element;
				if (oldListIdsToNew.ContainsKey(paragraph.ListId))
				{
					paragraph.ListId = oldListIdsToNew[paragraph.ListId];
				}
			}

			foreach (DocumentElement child in element.Children)
			{
				VisitElement(child, oldListIdsToNew);
			}
		}

		#endregion

	}
}
