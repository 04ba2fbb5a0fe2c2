/*
 * Renders one paragraph line as pooled text blocks. The constructor finds the leftmost visible box
 * and records whether its inline is in a revision range. GetUIElements builds the blocks once:
 * span boxes outside hyperlinks, sorted by X, become runs in one main block, with space runs
 * filling the gaps, while spans not on the baseline get their own positioned block. Property
 * changes on the paragraph and its spans mark the line invalidated, and after the first Arrange a
 * read of IsInvalidated also checks once whether the revision state changed. ReleaseElements
 * unsubscribes and returns the blocks to the object pool.
 */
using System; 
using System.Collections.Generic; 
using System.Linq; 
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.TextBlocks;
 
namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public class LineUIProvider : IUIProvider
	{
		private readonly bool isLeftMostBoxInRevisionRange;

		public IUILayer ContainingLayer { get; set; }
		public ParagraphLineInfo ParagraphLineInfo { get; private set; }

		public bool IsRemoved
		{
			get
			{
				// Also true when the first box now belongs to a different line info, which means
				// the line was laid out again.
				return ParagraphLineInfo.FirstInlineBox.IsRemoved
					|| this.ParagraphLineInfo.FirstInlineBox.LineInfo != this.ParagraphLineInfo;
			}
		}
		public RectangleF BoundingRectangle
		{
			get
			{
				// X comes from the first box in document order, not from LeftMostBox; Y is the
				// line top and the size comes from the line info.
				var infoFirstBox = ParagraphLineInfo.FirstInlineBox;
				var lineY = DocumentPositionLocationHelper.GetLineY(infoFirstBox);
				var controlBound =  infoFirstBox.ControlBoundingRectangle;
				var infoX = controlBound.X;
				
				return new RectangleF(infoX, lineY, ParagraphLineInfo.Width, ParagraphLineInfo.Height);
			}
		}

		/// <summary>
		/// The main block holds all baseline-aligned runs and is null when the line has none;
		/// radTextBlocks is null until the first GetUIElements and after ReleaseElements.
		/// </summary>
		IRadTextBlock mainTextBlock;
		List<IRadTextBlock> radTextBlocks;

		/// <summary>
		/// Spans subscribed to during building, kept so DettachInvalidateEvents can unsubscribe
		/// each of them.
		/// </summary>
		List<Span> observedSpans;

		protected UILayerUpdateContext CurrentUpdateContext { get; private set; }

		public bool IsInvalidated
		{
			get
			{
				// Reading this property can have a side effect: one revision check after each
				// Arrange.
				if (!this.isInvalidated && this.shouldCheckForRevisionChanges)
					this.CheckForRevisionChanges();

				return this.isInvalidated;
			}
			private set
			{
				this.isInvalidated = value;
			}
		}

		private bool shouldCheckForRevisionChanges = false;

		protected InlineLayoutBox LeftMostBox { get; private set; }

		private bool isInvalidated;

		public LineUIProvider(ParagraphLineInfo info)
		{
			this.ParagraphLineInfo = info;
			this.LeftMostBox = this.ParagraphLineInfo.FirstInlineBox;

			var curBox = this.ParagraphLineInfo.FirstInlineBox;

			// Document order and horizontal order can differ, so left edges are compared.
			// Formatting symbols are skipped, so if every box is one, LeftMostBox stays the first
			// box.
			while (curBox != null && curBox.LineInfo == this.ParagraphLineInfo)
			{
				if (curBox != null && !curBox.IsFormattingSymbol)
				{
					var bound = curBox.ControlBoundingRectangle;
					if (bound.Left < this.LeftMostBox.ControlBoundingRectangle.Left)
					{
						this.LeftMostBox = curBox;
					}
				}

				curBox = DocumentStructureCollection.GetNextSibling(curBox) as InlineLayoutBox;
			}

			var doc = this.LeftMostBox.GetRootDocument();

			if (doc != null)
			{
				// Baseline value that CheckForRevisionChanges compares against to detect the
				// leftmost inline entering or leaving a revision range.
				this.isLeftMostBoxInRevisionRange = doc.IsInAnnotationRange<RevisionRangeStart>(this.LeftMostBox.AssociatedInline, false);
			}
		}

		public IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
		{
			this.CurrentUpdateContext = context;

			if (this.radTextBlocks == null)
			{
				this.radTextBlocks = new List<IRadTextBlock>();
				this.CreateUIElements();

				// Newly built blocks reflect the current state, so earlier invalidation is
				// cleared.
				this.IsInvalidated = false;
			}

			// Select is lazy, so GetUIElement is called each time the result is enumerated.
			return this.radTextBlocks.Select(el => el.GetUIElement());
		}

		public virtual void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
		{
			this.CurrentUpdateContext = uILayerUpdateContext;
		}

		public virtual void Arrange(UILayerUpdateContext uILayerUpdateContext)
		{
			foreach (var el in this.radTextBlocks)
			{
				// Separate blocks sit at their own boxes; the main block is placed below from the
				// line top plus a baseline correction.
				if (el != this.mainTextBlock)
				{
					var associatedLayoutBox = el.GetUIElement().GetAssociatedLayoutBox();
					UIHelper.SetTextBlockPosition(el, associatedLayoutBox.ControlBoundingRectangle.X - uILayerUpdateContext.ViewOffset.X, associatedLayoutBox.ControlBoundingRectangle.Y - uILayerUpdateContext.ViewOffset.Y);
				}
			}

			if (this.mainTextBlock != null)
			{
				double lineTop = DocumentPositionLocationHelper.GetLineY(this.LeftMostBox);
				this.mainTextBlock.Left = this.LeftMostBox.ControlBoundingRectangle.X - uILayerUpdateContext.ViewOffset.X;
				// Shifts the block so its rendered baseline matches the line's baseline offset.
				double verticalOffset = this.mainTextBlock.GetBaselineRenderingDifference(this.ParagraphLineInfo.BaselineOffset);
				this.mainTextBlock.Top = lineTop + verticalOffset - uILayerUpdateContext.ViewOffset.Y;
			}

			this.shouldCheckForRevisionChanges = true; // check for revision change must be done after the first arrangement in order to guarantee that default layout is created and the revision information will be available
		}

		public virtual void ReleaseElements()
		{
			this.DettachInvalidateEvents();

			foreach (var el in this.radTextBlocks)
			{
				el.ReleaseAndClearInlines(this.CurrentUpdateContext.ObjectPool);
				this.CurrentUpdateContext.ObjectPool.ReleaseObject(el, ObjectPool.PoolId.TextBlockPool);
			}

			this.ClearMainTextBlockProperties();

			this.radTextBlocks = null;
		}

		private IEnumerable<SpanLayoutBox> EnumerateBoxes()
		{
			var curBox = this.ParagraphLineInfo.FirstInlineBox;

			// Floating block boxes do not end the walk even when their line info differs; only
			// span boxes outside hyperlinks are yielded.
			while (curBox != null && (curBox.LineInfo == this.ParagraphLineInfo || curBox is FloatingBlockLayoutBox))
			{
				if (curBox is SpanLayoutBox && !(curBox.AssociatedInline.IsInHyperlink))
				{
					yield return (SpanLayoutBox)curBox;
				}

				curBox = DocumentStructureCollection.GetNextSibling(curBox) as InlineLayoutBox;
			}
		}

		private void DrawTextBock(SpanLayoutBox spanBox)
		{
			var textBlock = UIHelper.CreateTextBlock(spanBox, this.CurrentUpdateContext);

			textBlock.GetUIElement().SetAssociatedLayoutBox(spanBox);

			this.radTextBlocks.Add(textBlock);
		}

		private void CreateUIElements()
		{
			// Subscribed here and removed in DettachInvalidateEvents, so building and releasing
			// must alternate.
			this.ParagraphLineInfo.Paragraph.PropertyValueChanged += new StylePropertyChangeEventHandler(ParagraphPropertyValueChanged);
			mainTextBlock = CurrentUpdateContext.UIRegistry.CreateTextBlock();
			mainTextBlock.FlowDirection = FlowDirection.LeftToRight;

			float startX = this.LeftMostBox.ControlBoundingRectangle.X;
			// Returns the right edge of the last baseline run, or startX when there is none.
			float right = this.CreateLineElementsUniversal(this.mainTextBlock, startX);

			if (mainTextBlock.HasInlines())
			{
				mainTextBlock.LineHeight = this.ParagraphLineInfo.Height;
				mainTextBlock.LineBaselineOffset = this.ParagraphLineInfo.BaselineOffset;

				// With startX 50 and a last run ending at 230, the width is 180.
				mainTextBlock.Width = right - startX;
				mainTextBlock.Height = this.ParagraphLineInfo.Height;

				this.radTextBlocks.Add(mainTextBlock);
			}
			else
			{
				// When there are no baseline runs, the main block goes straight back to the pool
				// and stays null, so Arrange skips it.
				this.ClearMainTextBlockProperties();
				this.CurrentUpdateContext.ObjectPool.ReleaseObject(mainTextBlock, ObjectPool.PoolId.TextBlockPool);
				mainTextBlock = null;
			}
		}

		private void ClearMainTextBlockProperties()
		{
			if (mainTextBlock != null)
			{
				mainTextBlock.ReleaseAndClearInlines(this.CurrentUpdateContext.ObjectPool);
				// NaN clears the line metrics so a pooled block does not keep this line's values.
				mainTextBlock.LineHeight = Double.NaN;
				mainTextBlock.LineBaselineOffset = Double.NaN;
			}
		}

		private float CreateLineElementsUniversal(IRadTextBlock textBlock, float currentX)
		{
			Span currentSpan = null;
			this.observedSpans = new List<Span>();
			LinkedList<IRadRun> textBlockInlines = new LinkedList<IRadRun>();

			// Sorting by X lets runs and gaps build up from left to right. A subscription is added
			// whenever a box's span differs from the previous box's span.
			foreach (var curBox in this.EnumerateBoxes().OrderBy(b => b.ControlBoundingRectangle.X))
			{
				if (currentSpan != curBox.AssociatedSpan)
				{
					curBox.AssociatedSpan.PropertyValueChanged += new StylePropertyChangeEventHandler(SpanPropertyValueChanged);
					this.observedSpans.Add(curBox.AssociatedSpan);

					currentSpan = curBox.AssociatedSpan;
				}

				// Formatting symbols still cause the span subscription above but add no run.
				if (curBox.IsFormattingSymbol)
				{
					continue;
				}

				if (currentSpan.BaselineAlignment != BaselineAlignment.Baseline)
				{
					this.DrawTextBock(curBox);
				}
				else
				{
					// For example, currentX 100 and box X 112.5 give a 12.5 space run; gaps of 0.1
					// or less are ignored.
					float spacing = curBox.ControlBoundingRectangle.X - currentX;

					//The Spacing is added to the run after the spacing
					if (spacing > 0.1)
					{
						textBlockInlines.AddLast(UIHelper.CreateSpaceRun(spacing, CurrentUpdateContext));
					}

					textBlockInlines.AddLast(UIHelper.CreateRun(curBox, this.CurrentUpdateContext));

					currentX = curBox.ControlBoundingRectangle.Right;
				}
			}

			textBlock.SetInlines(textBlockInlines);

			return currentX;
		}

		private void DettachInvalidateEvents()
		{
			foreach (var s in this.observedSpans)
			{
				s.PropertyValueChanged -= SpanPropertyValueChanged;
			}

			this.observedSpans = null;

			this.ParagraphLineInfo.Paragraph.PropertyValueChanged -= ParagraphPropertyValueChanged;
		}

		private void ParagraphPropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
		{
			// Paragraph changes invalidate only properties whose definition declares some affect
			// option; any span property change invalidates.
			if (args.PropertyDefinition != null && args.PropertyDefinition.PropertyOptions != AffectsOptions.None)
				this.IsInvalidated = true;
		}

		private void SpanPropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
		{
			this.IsInvalidated = true;
		}

		/// <summary>
		/// Clears its flag at the end, so it runs at most once per Arrange. It writes the field
		/// directly, which bypasses the property setter.
		/// </summary>
		private void CheckForRevisionChanges()
		{
			if (this.LeftMostBox != null)
			{
				var doc = this.LeftMostBox.GetRootDocument();

				if (doc != null)
				{
					var isInRevisionRange = doc.IsInAnnotationRange<RevisionRangeStart>(this.LeftMostBox.AssociatedInline, false);

					if (isInRevisionRange != this.isLeftMostBoxInRevisionRange)
						this.isInvalidated = true;
				}
			}

			this.shouldCheckForRevisionChanges = false;
		}
	}
}
