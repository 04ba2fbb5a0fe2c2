/*
 * Supplies the single visual for a section box: a pooled Page in paged layout mode, and a pooled
 * WebLayoutUI otherwise. The element is created on the first GetUIElements call and sized from the
 * presenter. UpdateUI uses the current page rectangle of a DocumentPagePresenter, while Arrange
 * uses the desired size of any other UIElement presenter. ReleaseElements returns the element to
 * the general pool.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public class PageUIProvider : IUIProvider
	{
		public Model.RectangleF BoundingRectangle
		{
			get
			{
				return this.SectionBox.ControlBoundingRectangle;
			}
		}

		public IUILayer ContainingLayer { get; set; }
		public bool IsRemoved
		{
			get
			{
				return this.SectionBox.IsRemoved;
			}
		}

		/// <summary>
		/// Never reports invalidation, so the element is only resized, not rebuilt.
		/// </summary>
		public bool IsInvalidated
		{
			get
			{
				return false;
			}
		}

		public SectionLayoutBox SectionBox { get; private set; }

		public UILayerUpdateContext CurrentUpdateContext { get; private set; }

		public SectionUIBase SectionUI { get; private set; }

		public PageUIProvider(SectionLayoutBox sectionBox)
		{
			this.SectionBox = sectionBox;
		}

		public IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
		{
			this.CurrentUpdateContext = context;

			if (this.SectionUI == null)
			{
				var layoutMode = this.SectionBox.GetRootDocument().LayoutMode;
				if (layoutMode == Model.DocumentLayoutMode.Paged)
				{
					this.SectionUI = this.CurrentUpdateContext.ObjectPool.CreateObject<Page>(ObjectPool.PoolId.GeneralPool);
					// Only the paged Page is sized right away; WebLayoutUI waits for Arrange.
					this.UpdateUI(context);
				}
				else
				{
					this.SectionUI = this.CurrentUpdateContext.ObjectPool.CreateObject<WebLayoutUI>(ObjectPool.PoolId.GeneralPool);
				}
			}

			yield return this.SectionUI;
		}

		public void Arrange(UILayerUpdateContext uILayerUpdateContext)
		{
			if (uILayerUpdateContext.Presenter is DocumentPagePresenter)
			{
				// Page presenters size the element through UpdateUI, so Arrange leaves it alone.
				return;
			}

			var presenter = uILayerUpdateContext.Presenter as UIElement;
			if (presenter != null)
			{
				this.SectionUI.Width = presenter.DesiredSize.Width;
				this.SectionUI.Height = presenter.DesiredSize.Height;
			}
		}

		public void ReleaseElements()
		{
			// Uses the pool and id from creation, taken from the context of the last
			// GetUIElements; a later call creates a new element.
			this.CurrentUpdateContext.ObjectPool.ReleaseObject(this.SectionUI, ObjectPool.PoolId.GeneralPool);
			this.SectionUI = null;
		}

		public virtual void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
		{
			var presenter = uILayerUpdateContext.Presenter as DocumentPagePresenter;
			if (presenter != null)
			{
				this.SectionUI.Width = presenter.CurrentPageBoundingRectangle.Width;
				this.SectionUI.Height = presenter.CurrentPageBoundingRectangle.Height;
			}
		}
	}
}
