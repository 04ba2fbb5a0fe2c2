/*
 * Draws the formatting symbol of a layout box as a text block that is taken from the update
 * context's object pool. GetUIElements creates the text block on first use and subscribes to style
 * changes on the box's span and on that span's parent paragraph. Those changes raise an
 * invalidation flag that the containing layer can read through IsInvalidated. Arrange then places
 * the block in view coordinates, and tab symbols are clipped or centred to the tab's width.
 * ReleaseElements needs GetUIElements to have run first, because the text block and
 * CurrentUpdateContext it returns to the pool are both set there.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.TextBlocks;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public abstract class FormattingSymbolUIProviderBase : IUIProvider
	{
		/// <summary>
		/// Span whose PropertyValueChanged event this provider is subscribed to; it is changed only
		/// through the AssociatedSpan property.
		/// </summary>
		Span associatedSpan;
		Paragraph associatedParagraph;

		public FormattingSymbolLayoutBox FormattingSymbolBox { get; protected set; }

		public UILayerUpdateContext CurrentUpdateContext { get; protected set; }

		/// <summary>
		/// The setter detaches from the old span before attaching to the new one. Assigning the
		/// same span again adds no second handler, and assigning null, as ReleaseElements does,
		/// leaves no subscription behind.
		/// </summary>
		protected Span AssociatedSpan
		{
			get
			{
				return this.associatedSpan;
			}
			set
			{
				if (this.associatedSpan != value)
				{
					if (this.associatedSpan != null)
					{
						this.associatedSpan.PropertyValueChanged -= this.AssociatedSpan_PropertyValueChanged;
					}

					this.associatedSpan = value;

					if (this.associatedSpan != null)
					{
						this.associatedSpan.PropertyValueChanged += this.AssociatedSpan_PropertyValueChanged;
					}
				}
			}
		}

		/// <summary>
		/// Same pattern as AssociatedSpan: at most one handler is attached, always to the current
		/// paragraph.
		/// </summary>
		protected Paragraph AssociatedParagraph
		{
			get
			{
				return this.associatedParagraph;
			}
			set
			{
				if (this.associatedParagraph != value)
				{
					if (this.associatedParagraph != null)
					{
						this.associatedParagraph.PropertyValueChanged -= this.associatedParagraph_PropertyValueChanged;
					}

					this.associatedParagraph = value;

					if (this.associatedParagraph != null)
					{
						this.associatedParagraph.PropertyValueChanged += this.associatedParagraph_PropertyValueChanged;
					}
				}
			}
		}

		public IUILayer ContainingLayer { get; set; }

		/// <summary>
		/// Gets the rectangle that describes the position and dimensions of the formatting symbol box.
		/// </summary>
		public RectangleF BoundingRectangle
		{
			get
			{
				return this.FormattingSymbolBox.ControlBoundingRectangle;
			}
		}

		public bool IsRemoved
		{
			get
			{
				return this.FormattingSymbolBox.IsRemoved;
			}
		}

		public virtual bool IsInvalidated
		{
			get { return this.IsInvalidatedFlag; }
		}

		protected bool IsInvalidatedFlag { get; set; }

		/// <summary>
		/// Any style property change on the span marks the symbol as needing a rebuild.
		/// </summary>
		void AssociatedSpan_PropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
		{
			this.IsInvalidatedFlag = true;
		}

		/// <summary>
		/// A paragraph change counts only when the changed property is defined on SpanProperties or
		/// is the paragraph's flow direction; other paragraph properties leave the symbol valid.
		/// </summary>
		void associatedParagraph_PropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
		{
			if (args.PropertyDefinition.PropertyContainerType == typeof(SpanProperties) ||
				args.PropertyDefinition != null && args.PropertyDefinition == Paragraph.FlowDirectionProperty)
			{
				this.IsInvalidatedFlag = true;
			}
		}

		/// <exclude/>
		public abstract IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context);

		public abstract void Arrange(UILayerUpdateContext uILayerUpdateContext);

		public abstract void ReleaseElements();

		public virtual void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
		{
		}
	}

	/// <exclude/>
	public class FormattingSymbolUIProvider : FormattingSymbolUIProviderBase
	{
		public IRadTextBlock FormattingSymbolTextBlock { get; private set; }

		public FormattingSymbolUIProvider(FormattingSymbolLayoutBox symbolBox)
		{
			this.FormattingSymbolBox = symbolBox;
		}
		
		/// <summary>
		/// Iterator method, so none of this body runs until the caller enumerates the result. The
		/// context is stored so that ReleaseElements can return the block to the same pool.
		/// </summary>
		public override IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
		{
			this.CurrentUpdateContext = context;
			if (this.FormattingSymbolTextBlock == null)
			{
				this.FormattingSymbolTextBlock = UIHelper.CreateFormattingSymbolTextBlock(this.FormattingSymbolBox, context);
				this.AssociatedSpan = this.FormattingSymbolBox.AssociatedSpan;
				// The cast gives null when the span's parent is not a Paragraph; the setter then
				// simply subscribes to nothing.
				this.AssociatedParagraph = this.AssociatedSpan.Parent as Paragraph;
				// Reset after subscribing so that a block that was just created counts as up to
				// date.
				this.IsInvalidatedFlag = false;
			}

			// The hyperlink style override is checked on every enumeration, not only when the
			// block is created.
			if (UIHelper.ShouldOverrideHyperlinkStyle(this.AssociatedSpan))
			{
				UIHelper.OverrideHyperlinkStyle(this.AssociatedSpan, this.FormattingSymbolTextBlock);
			}

			yield return this.FormattingSymbolTextBlock.GetUIElement();
		}

		/// <summary>
		/// Also true when the box now refers to a different span, or when the span has moved under
		/// a different parent, even if no style event fired.
		/// </summary>
		public override bool IsInvalidated
		{
			get
			{
				//it is invalidated if base UI elemen provider says it is invalidated
				//or if the associated span is changed
				//or if the paragraph, which contains the assoicated span is changed
				if (!this.IsInvalidatedFlag &&
					this.AssociatedSpan == this.FormattingSymbolBox.AssociatedSpan &&
					this.AssociatedParagraph == this.FormattingSymbolBox.AssociatedSpan.Parent)
				{
					return false;
				}

				return true;
			}
		}

		/// <summary>
		/// Clip and render transforms are cleared before pooling so that the next user of the
		/// pooled block does not inherit them.
		/// </summary>
		public override void ReleaseElements()
		{
			this.AssociatedSpan = null;
			this.AssociatedParagraph = null;

			this.FormattingSymbolTextBlock.SetClip(null);
			this.FormattingSymbolTextBlock.GetUIElement().ClearValue(FrameworkElement.RenderTransformOriginProperty);
			this.FormattingSymbolTextBlock.GetUIElement().ClearValue(FrameworkElement.RenderTransformProperty);
			this.CurrentUpdateContext.ObjectPool.ReleaseObject(this.FormattingSymbolTextBlock, ObjectPool.PoolId.GeneralPool);
			this.FormattingSymbolTextBlock = null;
		}

		/// <summary>
		/// Is being called by the container UI layer while updating the ui for the current update cycle.
		/// </summary>
		public override void Arrange(UILayerUpdateContext uILayerUpdateContext)
		{
			Point offset = this.CalculateOffset(uILayerUpdateContext);

			UIHelper.SetTextBlockPosition(this.FormattingSymbolTextBlock, offset.X, offset.Y);
		}

		/// <summary>
		/// Converts the box's control coordinates into view coordinates by subtracting the view
		/// offset.
		/// </summary>
		Point CalculateOffset(UILayerUpdateContext uILayerUpdateContext)
		{
			Point offset = new Point();
			offset.X = this.FormattingSymbolBox.ControlBoundingRectangle.Left - uILayerUpdateContext.ViewOffset.X;
			offset.Y = this.FormattingSymbolBox.ControlBoundingRectangle.Top - uILayerUpdateContext.ViewOffset.Y;

			// Worked example for a 10-wide tab box and a 16-wide tab block: the distance is -6, so
			// the clip starts 6 into the block and is 10 wide, and X moves left by 6 so that the
			// visible part lines up with the box. For a 30-wide box the distance is 14, which is
			// halved to 7, and this centres the block.
			if (this.FormattingSymbolBox.FormattingSymbol == FormattingSymbols.Tab)
			{
				SizeF tabSize = this.FormattingSymbolBox.DesiredSize;
				Size fsTbSize = UIHelper.TabTextBlockSize;

				// If fs symbol box is less wide than the fs textBlock then we should cut it accordingly
				double clipDistanceFromRight = tabSize.Width - fsTbSize.Width;
				if (clipDistanceFromRight < 0)
				{
					this.FormattingSymbolTextBlock.SetClip(new Rect(
						-clipDistanceFromRight,
						0,
						tabSize.Width,
						fsTbSize.Height
						));
				}
				else
				{
					this.FormattingSymbolTextBlock.SetClip(null);
					clipDistanceFromRight /= 2;
				}

				offset.X += clipDistanceFromRight;
				// Y is the line's top in view coordinates plus half of the baseline offset minus
				// the block height. With a baseline offset of 20 and a height of 12, the block
				// sits 4 below the line top.
				offset.Y = (DocumentPositionLocationHelper.GetLineY(this.FormattingSymbolBox) - uILayerUpdateContext.ViewOffset.Y)
							+ (this.FormattingSymbolBox.LineInfo.BaselineOffset - fsTbSize.Height) / 2;
			}

			return offset;
		}
	}
}
