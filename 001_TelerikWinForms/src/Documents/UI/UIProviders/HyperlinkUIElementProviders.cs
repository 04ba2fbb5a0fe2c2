/*
 * Displays a hyperlink span's text as a pooled text block that responds to the mouse. The base
 * class handles the link behaviour: it wires mouse handlers, sets the tooltip from the document's
 * format string, and either goes to a bookmark or opens a web or mail URL. HyperlinkUIProvider
 * creates the block lazily in GetUIElements, syncs its text and size in UpdateUI and positions it
 * in Arrange. ReleaseElements unhooks the block and returns it to the pool. Because UpdateUI,
 * Arrange and ReleaseElements all use HyperlinkTextBlock, they rely on GetUIElements having
 * created it first.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.TextBlocks;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public abstract class HyperlinkUIProviderBase : IUIProvider
	{
		public abstract Inline HyperlinkInline { get; }

		public abstract FrameworkElement UIElement { get; }

		/// <summary>
		/// Gets the rectangle that describes the position and dimensions of the hyperlink element.
		/// </summary>
		public abstract RectangleF BoundingRectangle { get; }

		public abstract bool IsRemoved { get; }

		public abstract bool IsInvalidated { get; }

		public IUILayer ContainingLayer { get; set; }

		/// <exclude/>
		public abstract IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context);

		public abstract void Arrange(UILayerUpdateContext uILayerUpdateContext);

		public abstract void UpdateUI(UILayerUpdateContext uILayerUpdateContext);

		public abstract void ReleaseElements();

		/// <summary>
		/// Each call adds one handler per event, so it has to be balanced by
		/// UnregisterHyperlinkHandlers on the same element. The tooltip is set only when the
		/// document has a non-empty format string, and only when the text differs from the current
		/// tooltip.
		/// </summary>
		protected void RegisterHyperlinkHandlers(UIElement uiElement)
		{
			uiElement.MouseLeftButtonDown += UIElement_MouseLeftButtonDown;
			uiElement.MouseLeftButtonUp += UIElement_MouseLeftButtonUp;
			uiElement.MouseEnter += UIElement_MouseEnter;

			string toolTipFormatString = this.HyperlinkInline.GetRootDocument().HyperlinkToolTipFormatString;
			if (!string.IsNullOrEmpty(toolTipFormatString))
			{
				string toolTipText = HyperlinkNavigationModeHelper.GetHyperlinkUrl(this.HyperlinkInline, toolTipFormatString);
				if (string.Compare(ToolTipService.GetToolTip(uiElement), toolTipText) != 0)
				{
					ToolTipService.SetToolTip(uiElement, toolTipText);
				}
			}
		}

		protected void UnregisterHyperlinkHandlers(UIElement uiElement)
		{
			uiElement.MouseLeftButtonDown -= UIElement_MouseLeftButtonDown;
			uiElement.MouseLeftButtonUp -= UIElement_MouseLeftButtonUp;
			uiElement.MouseEnter -= UIElement_MouseEnter;
		}

		/// <summary>
		/// When the navigation mode says a click should follow the link, the press is marked
		/// handled so that handlers which skip handled events ignore it.
		/// </summary>
		void UIElement_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			HyperlinkNavigationMode hyperlinkNavigationMode = this.HyperlinkInline.GetRootDocument().HyperlinkNavigationMode;
			if (HyperlinkNavigationModeHelper.ShouldFireHyperlinkClick(hyperlinkNavigationMode))
			{
				e.Handled = true;
			}
		}

		/// <summary>
		/// Raises the document's hyperlink-clicked notification first; if a subscriber sets
		/// args.Handled, the default opening is skipped. The button-up event is marked handled in
		/// either case.
		/// </summary>
		void UIElement_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
		{
			HyperlinkNavigationMode hyperlinkNavigationMode = this.HyperlinkInline.GetRootDocument().HyperlinkNavigationMode;
			if (HyperlinkNavigationModeHelper.ShouldFireHyperlinkClick(hyperlinkNavigationMode))
			{
				HyperlinkClickedEventArgs args = new HyperlinkClickedEventArgs(
					this.HyperlinkInline.HyperlinkURL,
					this.HyperlinkInline.HyperlinkTarget);
				this.HyperlinkInline.GetRootDocument().OnHyperlinkClicked(this.HyperlinkInline, args);
				if (!args.Handled)
				{
					OpenHyperlink(this.HyperlinkInline);
				}
				e.Handled = true;
			}
		}

		/// <summary>
		/// Uses the same ShouldFireHyperlinkClick test as the click handlers, so the cursor shows a
		/// hand exactly when a click would navigate.
		/// </summary>
		void UIElement_MouseEnter(object sender, EventArgs e)
		{
			HyperlinkNavigationMode hyperlinkNavigationMode = this.HyperlinkInline.GetRootDocument().HyperlinkNavigationMode;
			if (this.UIElement != null)
			{
				this.UIElement.Cursor = HyperlinkNavigationModeHelper.ShouldFireHyperlinkClick(hyperlinkNavigationMode) 
					? Cursors.Hand 
					: Cursors.IBeam;
			}
		}

		/// <summary>
		/// Walks outward through the FieldStart chain to the nearest HyperlinkRangeStart. An anchor
		/// link jumps to the bookmark named by NavigateUri; any other link launches the inline's
		/// URL. Exceptions from launching are caught here, so they never reach the mouse handler.
		/// </summary>
		internal static void OpenHyperlink(Inline hyperlinkInline)
		{
			Telerik.WinForms.Documents.Model.FieldRangeStartBase firstStart = hyperlinkInline.FieldStart;
			while (firstStart != null && !(firstStart is Telerik.WinForms.Documents.Model.HyperlinkRangeStart))
			{
				firstStart = firstStart.FieldStart;
			}
			Telerik.WinForms.Documents.Model.HyperlinkRangeStart start = firstStart as Telerik.WinForms.Documents.Model.HyperlinkRangeStart;
			if (start != null && start.HyperlinkInfo.IsAnchor)
			{
				RadDocument document = hyperlinkInline.GetRootDocument();
				document.GoToBookmark(start.HyperlinkInfo.NavigateUri);
			}
			else
			{
				string url = hyperlinkInline.HyperlinkURL;
				if (!IsNavigableUrl(url))
				{
					return;
				}

				try
				{
					Process.Start(url);
				}
				catch (Exception)
				{
				}
			}
		}

		/// <summary>
		/// Accepts only absolute http, https and mailto URIs. For example, a relative string such
		/// as "page.html" fails TryCreate with UriKind.Absolute, and an absolute file URI parses
		/// but is rejected by the scheme test.
		/// </summary>
		private static bool IsNavigableUrl(string url)
		{
			Uri uri;
			if (string.IsNullOrEmpty(url) || !Uri.TryCreate(url, UriKind.Absolute, out uri))
			{
				return false;
			}

			return uri.Scheme == Uri.UriSchemeHttp ||
				uri.Scheme == Uri.UriSchemeHttps ||
				uri.Scheme == Uri.UriSchemeMailto;
		}
	}

	/// <exclude/>
	public class HyperlinkUIProvider : HyperlinkUIProviderBase
	{
		bool isInvalidated;
		/// <summary>
		/// Span subscribed to in the constructor; IsInvalidated compares it with the box's current
		/// span.
		/// </summary>
		Span observedSpan;

		/// <summary>
		/// Gets the rectangle that describes the position and dimensions of the hyperlink span box.
		/// </summary>
		public override RectangleF BoundingRectangle
		{
			get
			{
				return this.SpanBox.ControlBoundingRectangle;
			}
		}

		public override bool IsRemoved
		{
			get
			{
				return this.SpanBox.IsRemoved;
			}
		}

		/// <summary>
		/// Reports true after any style change on the observed span, or once the box refers to a
		/// different span.
		/// </summary>
		public override bool IsInvalidated
		{
			get
			{
				if (this.isInvalidated ||
					this.SpanBox.AssociatedSpan != this.observedSpan)
				{
					return true;
				}

				return false;
			}
		}

		public SpanLayoutBox SpanBox { get; private set; }

		public IRadTextBlock HyperlinkTextBlock { get; private set; }

		public UILayerUpdateContext CurrentUpdateContext { get; private set; }

		public override Telerik.WinForms.Documents.Model.Inline HyperlinkInline
		{
			get
			{
				return this.SpanBox.AssociatedInline as Inline;
			}
		}

		public override FrameworkElement UIElement
		{
			get { return this.HyperlinkTextBlock.GetUIElement(); }
		}

		/// <summary>
		/// Subscribes at construction time, before any UI exists, so spanBox.AssociatedSpan must be
		/// non-null here. ReleaseElements removes this subscription.
		/// </summary>
		public HyperlinkUIProvider(SpanLayoutBox spanBox)
		{
			this.SpanBox = spanBox;
			this.observedSpan = spanBox.AssociatedSpan;
			this.observedSpan.PropertyValueChanged += this.SpanPropertyValueChanged;
		}
		
		/// <summary>
		/// Iterator method, so the block is created on enumeration. For a box that is a tab
		/// formatting symbol, the block is still created but nothing is yielded.
		/// </summary>
		public override IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
		{
			this.CurrentUpdateContext = context;
			if (this.HyperlinkTextBlock == null)
			{
				this.HyperlinkTextBlock = this.CreateHyperlinkTextBox();
			}

            if (!this.IsTab(this.SpanBox))
            {
                yield return this.HyperlinkTextBlock.GetUIElement();
            }
		}

		/// <summary>
		/// Text is assigned only when it differs from the box's text, while width and height are
		/// copied from the box's control rectangle on every update.
		/// </summary>
		public override void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
		{
			if (this.HyperlinkTextBlock.Text != this.SpanBox.Text)
			{
				this.HyperlinkTextBlock.Text = this.SpanBox.Text;
			}
			this.HyperlinkTextBlock.Width = this.SpanBox.ControlBoundingRectangle.Width;
			this.HyperlinkTextBlock.Height = this.SpanBox.ControlBoundingRectangle.Height;
		}

		/// <summary>
		/// Handlers are removed before pooling so that a reused block cannot trigger this
		/// provider's navigation. After release observedSpan is null, so IsInvalidated returns true
		/// whenever the box still has a span.
		/// </summary>
		public override void ReleaseElements()
		{
			this.UnregisterHyperlinkHandlers(this.HyperlinkTextBlock.GetUIElement());
			this.CurrentUpdateContext.ObjectPool.ReleaseObject(this.HyperlinkTextBlock, ObjectPool.PoolId.GeneralPool);
			this.HyperlinkTextBlock = null;
			this.observedSpan.PropertyValueChanged -= this.SpanPropertyValueChanged;
			this.observedSpan = null;
		}

		/// <summary>
		/// Is being called by the container UI layer while updating the ui for the current update cycle.
		/// </summary>
		public override void Arrange(UILayerUpdateContext uILayerUpdateContext)
		{
			// Example: a box left of 120 and a view offset X of 100 place the block at X 20.
			UIHelper.SetTextBlockPosition(
				this.HyperlinkTextBlock,
				this.SpanBox.ControlBoundingRectangle.Left - uILayerUpdateContext.ViewOffset.X,
				this.SpanBox.ControlBoundingRectangle.Top - uILayerUpdateContext.ViewOffset.Y);
		}

		/// <summary>
		/// The style override reads observedSpan, the span captured at construction.
		/// SetAssociatedLayoutBox links the element back to its layout box.
		/// </summary>
		IRadTextBlock CreateHyperlinkTextBox()
		{
            IRadTextBlock result = UIHelper.CreateTextBlock(this.SpanBox, this.CurrentUpdateContext);

            if (UIHelper.ShouldOverrideHyperlinkStyle(this.observedSpan))
            {
                UIHelper.OverrideHyperlinkStyle(this.observedSpan, result);
            }

			RegisterHyperlinkHandlers(result.GetUIElement());
			result.GetUIElement().SetAssociatedLayoutBox(this.SpanBox);
			return result;
		}

		/// <summary>
		/// True only for a FormattingSymbolLayoutBox whose symbol is a tab; null and any other box
		/// type give false.
		/// </summary>
		bool IsTab(LayoutBox box)
		{
			if (box != null && box is FormattingSymbolLayoutBox)
			{
				return ((FormattingSymbolLayoutBox)box).FormattingSymbol == FormattingSymbols.Tab;
			}

			return false;
		}

		void SpanPropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
		{
			this.isInvalidated = true;
		}
	}
}
