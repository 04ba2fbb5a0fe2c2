/*
 * Lays out a whole RadDocument as one root box whose children are section boxes stacked top to
 * bottom. Measuring gives every child the document width and the maximum document height, then
 * sums the child heights and keeps the widest child width. Before that, it renumbers children,
 * sorts list paragraphs and merges containers. If the notes cache reports a change, the document
 * is measured a second time. Arranging places each child at its running vertical offset, in
 * parallel batches when there are many children, then fixes the caret and raises the
 * document-arranged callback. UpdateLayout replays both passes from the previous constraint and
 * arrange rectangle.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents.Layout
{
	public class DocumentLayoutBox : LayoutBox
	{
		/// <summary>True while the document has no laid out content under this box.</summary>
		internal bool IsEmpty
		{
			get { return DocumentStructure.DocumentStructureCollection.GetFirstChild(this) == null; }
		}

		readonly RadDocument ownerDocument;
		SizeF previousMeasureSize;

		/// <summary>
		/// Cleared to false at the end of every measure pass.
		/// </summary>
		internal bool ContainersMerged
		{
			get;
			set;
		}

		/// <summary>
		/// Records the document's LayoutMode as it was during the last measure pass.
		/// </summary>
		internal DocumentLayoutMode? PrevoiusLayoutMode
		{
			get;
			private set;
		}

		/// <summary>
		/// The structure collection is built first so that CreateChildrenCollection can attach the
		/// child list to it; tree depth starts at 0 for this box.
		/// </summary>
		public DocumentLayoutBox(RadDocument ownerDocument)
			: base(ownerDocument)
		{
			this.DocumentCollection = new DocumentStructureCollection(this);
			this.CreateChildrenCollection(this.DocumentCollection);
			this.ownerDocument = ownerDocument;
			this.previousMeasureSize = SizeF.Empty;
			this.TreeLevel = 0;
		}

		public override bool HasVisualRepresentation
		{
			get
			{
				return false;
			}
		}

		protected override bool CanCreateLayoutBoxesFromContent
		{
			get
			{
				return true;
			}
		}

		public RadDocument OwnerDocument
		{
			get
			{
				return this.ownerDocument;
			}
		}

		public RadDocument AssociatedDocument
		{
			get
			{
				return this.AssociatedDocumentElement as RadDocument;
			}
		}

		internal LayoutBox LastParagraphFromPreviousSection
		{
			get;
			set;
		}

		internal SectionLayoutBox LastMeasuredSectionBox
		{
			get;
			set;
		}

		/// <summary>
		/// Only one document box may exist, so copying it as a fragment is refused.
		/// </summary>
		public override LayoutElement CreateLayoutElement()
		{
			throw new System.InvalidOperationException("Cannot have two DocumentLayoutBoxes");
		}

		/// <summary>
		/// In non-paged modes an infinite height becomes the maximum document height, and a width
		/// over the maximum is capped; finite sizes within range pass through. Paged mode ignores
		/// the input and always uses MAX_DOCUMENT_SIZE. Example: flow mode with (Infinity,
		/// Infinity) gives (MAX width, MAX height); (600, 400) stays (600, 400).
		/// </summary>
		SizeF GetAvailableSizeByLayoutMode(SizeF availableSize)
		{
			SizeF availableSizeCopy = availableSize;
			if (this.OwnerDocument.LayoutMode != DocumentLayoutMode.Paged)
			{
				if (float.IsPositiveInfinity(availableSizeCopy.Height))
				{
					availableSizeCopy.Height = RadDocument.MAX_DOCUMENT_SIZE.Height;
				}
				if (availableSizeCopy.Width > RadDocument.MAX_DOCUMENT_SIZE.Width)
				{
					availableSizeCopy.Width = RadDocument.MAX_DOCUMENT_SIZE.Width;
				}
			}
			else
			{
				availableSizeCopy = RadDocument.MAX_DOCUMENT_SIZE;
			}
			return availableSizeCopy;
		}

		/// <summary>
		/// Re-runs layout with no new sizes: the last constraint is measured again, then the box is
		/// arranged into a rectangle derived from the last arrange rectangle.
		/// </summary>
		public void UpdateLayout()
		{
			this.Measure(this.PreviousConstraint);
			var arrangeRect = this.GetProperArrangeRect(this);
			this.Arrange(arrangeRect);
		}

		/// <summary>
		/// For a parentless element the origin is forced to (0,0), and any dimension whose last
		/// constraint was infinite takes the desired size instead. Example: constraint (800,
		/// Infinity) with desired height 3000 gives (0, 0, previous width, 3000).
		/// </summary>
		RectangleF GetProperArrangeRect(LayoutElement element)
		{
			var rect = element.PreviousArrangeRect;
			if (element.Parent == null)
			{
				rect.X = rect.Y = 0;
				if (float.IsPositiveInfinity(element.PreviousConstraint.Width))
				{
					rect.Width = element.DesiredSize.Width;
				}
				if (float.IsPositiveInfinity(element.PreviousConstraint.Height))
				{
					rect.Height = element.DesiredSize.Height;
				}
			}
			return rect;
		}

		/// <summary>
		/// A document with no child boxes first gets an empty Section. The second measure runs at
		/// most once; its own notes-cache result is not checked.
		/// </summary>
		protected override SizeF MeasureOverride(SizeF availableSize)
		{
			if (!this.ChildLayoutBoxes.HasChildren)
			{
				this.AssociatedDocument.Sections.Add(new Section());
			}

			var result = this.MeasureOverrideInternal(availableSize);

			var requiresRemeasure = this.AssociatedDocument.UpdateNotesCacheAfterMeasure();
			if (requiresRemeasure)
			{
				result = this.MeasureOverrideInternal(availableSize);
			}

			return result;
		}

		/// <summary>
		/// Each pass clears the last-section tracking and resets currentY. Children get consecutive
		/// ChildIndex values and this box as parent. Each is measured at the adjusted width but the
		/// full document height, and its height is added to currentY. Example: children of 600×100
		/// and 580×250 give a desired size of 600×350.
		/// </summary>
		SizeF MeasureOverrideInternal(SizeF availableSize)
		{
			this.LastMeasuredSectionBox = null;
			this.LastParagraphFromPreviousSection = null;

			var sizeForMeasuring = this.GetAvailableSizeByLayoutMode(availableSize);

			this.currentY = 0;

			this.UpdateParagraphInListSorting();

			var firstChild = DocumentStructureCollection.GetFirstChild(this);
			if (firstChild != null)
			{
				this.DocumentCollection.MergeContainers(firstChild);
			}

			this.ContainersMerged = false;
			this.previousMeasureSize = sizeForMeasuring;

			this.PrevoiusLayoutMode = this.AssociatedDocument.LayoutMode;

			var maxWidth = 0f;

			int childIndex = 0;
			// This box stays on the enumeration stack only while its children are measured; the
			// push and the pop after the loop must stay paired.
			this.DocumentCollection.EnumerationStack.Push(this);

			foreach (var child in this.ChildLayoutBoxes)
			{
				child.ChildIndex = childIndex++;
				child.SetParent(this);
				child.Measure(new SizeF(sizeForMeasuring.Width, RadDocument.MAX_DOCUMENT_SIZE.Height));
				this.currentY += child.DesiredSize.Height;
				maxWidth = Math.Max(maxWidth, child.DesiredSize.Width);
			}
			
			this.DocumentCollection.EnumerationStack.Pop();

			SizeF desiredSize = new SizeF(maxWidth, this.currentY);

			this.AreLayoutBoxesCreatedFromContent = true;
			this.UpdateGlobalProperties();
			return desiredSize;
		}

		/// <summary>
		/// A set collects each affected list once, even when many paragraphs share it, so every
		/// list is sorted only one time.
		/// </summary>
		void UpdateParagraphInListSorting()
		{
			var documentLists = new HashSet<DocumentList>();
			UpdateChildIndexesDownToParagraph(this, documentLists);

			foreach (var list in documentLists)
			{
				list.EnsureParagraphsAreSorted();
			}
		}

		/// <summary>
		/// The recursion stops at paragraph boxes and adds their list if ListId resolves. Other
		/// boxes are only descended while their measure is invalid, and their children are
		/// renumbered on the way. Subtrees whose measure is still valid are skipped, so their lists
		/// are not collected.
		/// </summary>
		static void UpdateChildIndexesDownToParagraph(LayoutBox layoutBox, HashSet<DocumentList> documentLists)
		{
			ParagraphLayoutBox paragraphLayoutBox = layoutBox as ParagraphLayoutBox;
			if (paragraphLayoutBox != null)
			{
				if (paragraphLayoutBox.AssociatedParagraph.IsInList)
				{
					var list = paragraphLayoutBox.GetRootDocument().ListManager.GetDocumentListById(paragraphLayoutBox.AssociatedParagraph.ListId);
					if (list != null)
					{
						documentLists.Add(list);
					}
				}
			}
			else if (layoutBox.IsMeasureValid == false)
			{
				int childIndex = 0;
				foreach (var child in layoutBox.ChildLayoutBoxes)
				{
					child.ChildIndex = childIndex++;
					UpdateChildIndexesDownToParagraph(child, documentLists);
				}
			}
		}

		internal void UpdateGlobalProperties()
		{
			this.AssociatedDocument.UpdateGlobalProperties();
		}

		/// <summary>
		/// Children are stacked from 0 at the full final width and each at its desired height; the
		/// returned height is their sum. Example: with 8 processors and 200 children, the
		/// ChildIndex of 199 enables parallel mode. Batches of up to 64 then run and complete one
		/// after another, and the remainder runs after the loop.
		/// </summary>
		protected override SizeF ArrangeOverride(SizeF finalSize)
		{
			if (!this.ChildLayoutBoxes.HasChildren)
			{
				return finalSize;
			}

			float linePosition = 0;

			int workerThreads, completionPortThreads;
			ThreadPool.GetMaxThreads(out workerThreads, out completionPortThreads);
			workerThreads = Math.Min(64, workerThreads);

			List<ManualResetEvent> waitHandles = new List<ManualResetEvent>(workerThreads);
			ArrangeTask[] tasks = new ArrangeTask[workerThreads];
			int taskCount = 0;
			// Relies on the ChildIndex values assigned during the last measure pass.
			bool enableParallelArrange = this.ChildLayoutBoxes.Last != null && this.ChildLayoutBoxes.Last.ChildIndex > Environment.ProcessorCount;

			foreach (var child in this.ChildLayoutBoxes)
			{
				if (enableParallelArrange)
				{
					taskCount++;
					ManualResetEvent waitHandle = new ManualResetEvent(false);
					waitHandles.Add(waitHandle);
					tasks[taskCount - 1] = new ArrangeTask(child, finalSize, linePosition, waitHandle);
					if (taskCount == workerThreads)
					{
						RunArrangeTasks(waitHandles, tasks, taskCount);
						taskCount = 0;
						tasks = new ArrangeTask[workerThreads];
						waitHandles.Clear();
					}
				}
				else
				{
					child.Arrange(new RectangleF(0, linePosition, finalSize.Width, child.DesiredSize.Height));
				}
				// Each task captured its offset when it was created, so advancing the offset here
				// never affects queued tasks.
				linePosition += child.DesiredSize.Height;
			}

			if (taskCount > 0)
			{
				RunArrangeTasks(waitHandles, tasks, taskCount);
			}

			finalSize.Height = linePosition;
			// The caret is repaired before the arranged callback, so the callback runs after any
			// reset and leaf adjustment.
			if (this.ownerDocument.CaretPosition.CurrentPositionHandler.Box.IsRemoved)
			{
				this.ownerDocument.CaretPosition.Reset();
			}

			this.ownerDocument.CaretPosition.EnsureLeafPosition();

			this.ownerDocument.CallOnDocumentArranged();

			return finalSize;
		}

		/// <summary>
		/// Starts one Task for each of the first taskCount entries and blocks until all of them
		/// finish; an exception from any callback comes out of WaitAll as an AggregateException.
		/// </summary>
		static void RunArrangeTasks(List<ManualResetEvent> waitHandles, ArrangeTask[] tasks, int taskCount)
		{
			Task[] arrangeTasks = new Task[taskCount];
			for (int i = 0; i < taskCount; i++)
			{
				arrangeTasks[i] = new System.Threading.Tasks.Task(tasks[i].ArrangeCallback, null);
				arrangeTasks[i].Start();
			}

			Task.WaitAll(arrangeTasks);
		}

		/// <summary>
		/// Creates one SectionLayoutBox per section of the owner document, in section order.
		/// </summary>
		protected void CreateLayoutBoxesFromContent(LayoutElementCollection fragmentList)
		{
			foreach (Section section in this.ownerDocument.Sections)
			{
				SectionLayoutBox sectionBox = new SectionLayoutBox(section, this.DocumentCollection);
				fragmentList.Add(sectionBox);
			}
		}

		/// <summary>
		/// A container for the ArrangeCallback
		/// </summary>
		private class ArrangeTask
		{
			LayoutBox element;
			ManualResetEvent waitHandle;
			float linePosition;
			SizeF finalSize;
			public ArrangeTask(LayoutBox element, SizeF finalSize, float linePosition, ManualResetEvent waitHandle)
			{
				this.element = element;
				this.linePosition = linePosition;
				this.waitHandle = waitHandle;
				this.finalSize = finalSize;
			}

			/// <summary>
			/// The handle is set in finally, so it is signalled even when Arrange throws.
			/// </summary>
			public void ArrangeCallback(object state)
			{
				try
				{
					this.element.Arrange(new RectangleF(0, this.linePosition, this.finalSize.Width, this.element.DesiredSize.Height));
				}
				finally
				{
					this.waitHandle.Set();
				}
			}
		}
	}
}
