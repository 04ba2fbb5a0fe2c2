/*
 * Shows a floating image as a pooled Image element in a UI layer. The constructor takes the
 * floating block box and casts its content box to an ImageLayoutBox. GetUIElements creates the
 * Image on first use, and later calls return the same one. Arrange positions it, UpdateUI sets up
 * the picture again from the inline image, and ReleaseElements unlinks the Image and returns it to
 * the pool.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public class FloatingImageUIProvider : IUIProvider
	{
		public RectangleF BoundingRectangle
		{
			get
			{
				return this.FloatingBox.ContentBox.ControlBoundingRectangle;
			}
		}

		public IUILayer ContainingLayer { get; set; }

		public bool IsRemoved
		{
			get
			{
				return this.FloatingBox.IsRemoved;
			}
		}

		public bool IsInvalidated { get; protected set; }

		public FloatingBlockLayoutBox FloatingBox { get; private set; }

		public UILayerUpdateContext CurrentUpdateContext { get; private set; }

		public Image ImageUI { get; private set; }

		public ImageLayoutBox ImageBox { get; private set; }

		public FloatingImageUIProvider(FloatingBlockLayoutBox floatingImageBox)
		{
			this.FloatingBox = floatingImageBox;
			// The cast throws InvalidCastException if the floating box holds anything other than
			// an image layout box.
			this.ImageBox = (ImageLayoutBox)this.FloatingBox.ContentBox;

			this.IsInvalidated = true;
		}

		public IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
		{
			this.CurrentUpdateContext = context;
			if (this.ImageUI == null)
			{
				this.ImageUI = this.CreateImage();
				this.IsInvalidated = false;
			}
			yield return this.ImageUI;
		}

		Image CreateImage()
		{
			Image image = this.CurrentUpdateContext.ObjectPool.CreateObject<Image>(ObjectPool.PoolId.GeneralPool);
			// The Image is linked to the floating box, not to the inner image box.
			image.SetAssociatedLayoutBox(this.FloatingBox);
			image.SetupImage(this.ImageBox.AssociatedInlineImage);
			return image;
		}

		public void Arrange(UILayerUpdateContext uILayerUpdateContext)
		{
			// The position comes from UIHelper's rectangle for the image box, shifted by the view
			// offset in the same way as other layer elements. Arrange sets no size.
			Rect imageRectangle = UIHelper.GetUIElementRectangle(this.ImageBox);

			UIHelper.SetCanvasPosition(
				this.ImageUI,
				imageRectangle.Left - uILayerUpdateContext.ViewOffset.X,
				imageRectangle.Top - uILayerUpdateContext.ViewOffset.Y);
		}

		public virtual void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
		{
			// The picture is set up again on every update, so changes to the inline image appear
			// without creating a new element.
			this.ImageUI.SetupImage(this.ImageBox.AssociatedInlineImage);
		}

		public void ReleaseElements()
		{
			// The link to the layout box is cleared before pooling, so a reused Image does not
			// keep pointing at this box.
			this.ImageUI.SetAssociatedLayoutBox(null);
			this.CurrentUpdateContext.ObjectPool.ReleaseObject(this.ImageUI, ObjectPool.PoolId.GeneralPool);
			this.ImageUI = null;
		}
	}
}
