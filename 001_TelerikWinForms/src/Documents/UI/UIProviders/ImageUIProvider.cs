/*
 * Wraps one image layout box in an Image element for a UI layer. GetUIElements creates the element
 * on first use and caches it. Arrange then places it on the canvas relative to the view offset,
 * UpdateUI reapplies the inline image's settings, and ReleaseElements detaches it. When the
 * image's inline sits inside a hyperlink, hyperlink handlers are attached at creation and removed
 * at release, and a flag keeps the two paired.
 */
using System.Collections.Generic; 
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
 
namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public class ImageUIProvider : HyperlinkUIProviderBase
	{
		/// <summary>
		/// True only while hyperlink handlers are attached to the current ImageUI, so
		/// ReleaseElements unregisters them exactly once and a rebuilt element can register again.
		/// </summary>
		private bool isUIElementRegisteredAsHyperlink;

		public UILayerUpdateContext CurrentUpdateContext { get; private set; }
		public Image ImageUI { get; private set; }
		public ImageLayoutBox ImageBox { get; private set; }
		public override RectangleF BoundingRectangle
		{
			get
			{
				return this.ImageBox.ControlBoundingRectangle;
			}
		}

		public override bool IsRemoved
		{
			get
			{
				return this.ImageBox.IsRemoved;
			}
		}

		public override bool IsInvalidated
		{
			get
			{
				// The provider never reports itself invalidated, so refreshing goes through
				// UpdateUI rather than through a rebuild.
				return false;
			}
		}

		public ImageUIProvider(ImageLayoutBox imageBox)
		{
			this.ImageBox = imageBox;
		}

		public override Model.Inline HyperlinkInline
		{
			get
			{
				return ImageBox.AssociatedInline;
			}
		}

		public override FrameworkElement UIElement
		{
			get
			{
				return this.ImageUI;
			}
		}

		public override IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
		{
			this.CurrentUpdateContext = context;

			// The element is reused across layer updates until ReleaseElements sets it back to
			// null.
			if (this.ImageUI == null)
			{
				this.ImageUI = CreateImage();
			}

			yield return this.ImageUI;
		}

		private Image CreateImage()
		{
			var image = new Image();

			// Handlers are attached only for images whose inline is in a hyperlink, and at most
			// once per element.
			if (this.HyperlinkInline.IsInHyperlink && !isUIElementRegisteredAsHyperlink)
			{
				this.RegisterHyperlinkHandlers(image);
				this.isUIElementRegisteredAsHyperlink = true;
			}

			// Links the element back to its layout box; ReleaseElements sets this link back to
			// null.
			image.SetAssociatedLayoutBox(this.ImageBox);

			ImageDocumentElementHelper.SetupImage(image, this.ImageBox.AssociatedInlineImage);

			return image;
		}

		public override void Arrange(UILayerUpdateContext uILayerUpdateContext)
		{
			// Converts document coordinates to canvas coordinates by subtracting the view offset:
			// a box at (120, 300) with offset (20, 100) lands at (100, 200). This needs ImageUI,
			// so it must follow GetUIElements.
			Rect newBounds = UIHelper.GetUIElementRectangle(this.ImageBox);
			this.ImageUI.SetCanvasPosition(newBounds.Left - uILayerUpdateContext.ViewOffset.X, newBounds.Top - uILayerUpdateContext.ViewOffset.Y);
		}

		public override void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
		{
			ImageDocumentElementHelper.SetupImage(this.ImageUI, this.ImageBox.AssociatedInlineImage);
		}

		public override void ReleaseElements()
		{
			if (this.isUIElementRegisteredAsHyperlink)
			{
				this.UnregisterHyperlinkHandlers(this.ImageUI);
				this.isUIElementRegisteredAsHyperlink = false;
			}

			// After this, Arrange and UpdateUI need a new GetUIElements call before they can run
			// again.
			this.ImageUI.SetAssociatedLayoutBox(null);
			this.ImageUI = null;
		}
	}
}
