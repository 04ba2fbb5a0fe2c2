/*
 * Base for layers that keep a set of UI providers whose elements sit on one transparent Canvas.
 * UpdateViewPort stores the context and the provider registry, then runs UpdateUI. UpdateUI
 * refreshes the providers it keeps, drops the stale ones and adds newly visible ones that the
 * subclass enumerates. Adding a provider moves it out of any other layer. ArrangeChildren lays
 * providers out with the last stored context.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public abstract class ProviderUILayerBase : IUILayer
    {
		Canvas container;
		List<IUIProvider> uiProviders;

		/// <summary>
		/// True only inside ClearChildren. An UpdateViewPort call during clearing stores the
		/// context but skips UpdateUI.
		/// </summary>
		bool isClearing;

		public ProviderUILayerBase()
		{
			container = new Canvas();
			container.Background = new System.Drawing.SolidBrush(Colors.Transparent);
			container.Tag = this;

			// Name is read from the base constructor, so an override must not depend on state set
			// by a derived constructor.
			if (!String.IsNullOrEmpty(this.Name))
				AutomationProperties.SetAutomationId(container, this.Name);

			uiProviders = new List<IUIProvider>();
		}

		public abstract string Name
		{
			get;
		}

		public bool IsHitTestVisible
		{
			get { return container.IsHitTestVisible; }
			set { container.IsHitTestVisible = value; }
		}

		public virtual bool ShouldUpdateWhenNotInvalidated
		{
			get
			{
				return false;
			}
		}

		public virtual bool ShouldClip
		{
			get
			{
				return true;
			}
		}

		protected abstract IEnumerable<IUIProvider> EnumerateVisibleProviders();
		protected abstract void RemoveUIProvider(IUIProvider provider);

		public UILayerUpdateContext CurrentUpdateContext { get; private set; }
		public UIProviderRegistry UIRegistry { get; private set; }

		internal Panel Container
		{
			get
			{
				return container;
			}
		}

		public UIElement GetLayerUIElement()
		{
			return container;
		}

		public void ClearChildren()
		{
			this.isClearing = true;

			// Ends only if RemoveUIProvider takes the provider out of uiProviders, for example
			// through RemoveUIProviderNoRecycle.
			while (this.uiProviders.Count > 0)
			{
				this.RemoveUIProvider(this.uiProviders[0]);
			}

			this.isClearing = false;
		}

		public void UpdateViewPort(UILayerUpdateContext context)
		{
			// The context and registry are stored even on the early returns below, so later
			// enumeration and arrangement use the latest ones.
			this.CurrentUpdateContext = context;
			UIRegistry = context.Presenter.Owner.GetUIProviderRegistry();

			if (this.isClearing)
			{
				return;
			}

			// A viewport with infinite width or height cannot be intersected meaningfully, so no
			// update runs.
			if (Double.IsInfinity(this.CurrentUpdateContext.ViewPort.Width) || Double.IsInfinity(this.CurrentUpdateContext.ViewPort.Height))
			{
				return;
			}

			this.UpdateUI();
		}

		protected virtual void UpdateUI()
		{
			// Removals are collected first, because removing from uiProviders inside the foreach
			// would make List<T> throw.
			List<IUIProvider> providersToRemove = new List<IUIProvider>();

			foreach (IUIProvider provider in this.uiProviders)
			{
				// A provider goes if it is marked removed, has been invalidated, or its bounds no
				// longer intersect the viewport. An invalidated one may come back through the
				// enumeration below.
				if (provider.IsRemoved || !this.CurrentUpdateContext.ViewPort.IntersectsWith(provider.BoundingRectangle) || provider.IsInvalidated)
				{
					providersToRemove.Add(provider);
					continue;
				}

				provider.UpdateUI(this.CurrentUpdateContext);
			}

			foreach (IUIProvider provider in providersToRemove)
			{
				this.RemoveUIProvider(provider);
			}

			foreach (IUIProvider provider in this.EnumerateVisibleProviders())
			{
				if (!this.IsProviderAdded(provider))
				{
					this.AddUIProvider(provider);
				}
			}
		}

		public void ArrangeChildren()
		{
			foreach (IUIProvider provider in this.uiProviders)
			{
				provider.Arrange(this.CurrentUpdateContext);
			}
		}

		public virtual void DoOnPresentationChanged()
		{
		}

		private void AddUIProvider(IUIProvider provider)
		{
			// A provider belongs to one layer at a time, so it is detached from its previous layer
			// without recycling.
			if (provider.ContainingLayer != null)
			{
				(provider.ContainingLayer as ProviderUILayerBase).RemoveUIProviderNoRecycle(provider);
			}

			uiProviders.Add(provider);
			provider.ContainingLayer = this;
			// Removal later calls GetUIElements again and removes whatever that returns from the
			// canvas.
			this.container.Children.AddRange(provider.GetUIElements(this.CurrentUpdateContext).ToArray());
            
            // After each add, the owning RadRichTextBox is notified with this layer, its canvas
            // and the context.
            if (this.CurrentUpdateContext != null && this.CurrentUpdateContext.Presenter != null)
            {
                var temp = this.CurrentUpdateContext.Presenter.Owner as RichTextEditor.RadRichTextBox;
                temp.OnProviderUILayerInitialized(this, this.container, this.CurrentUpdateContext);
            }
		}

		private bool IsProviderAdded(IUIProvider provider)
		{
			return uiProviders.Contains(provider);
		}

		protected void RemoveUIProviderNoRecycle(IUIProvider provider)
		{
			// Elements come off the canvas before the layer link and the list entry are cleared.
			foreach (UIElement element in provider.GetUIElements(this.CurrentUpdateContext))
			{
				this.container.Children.Remove(element);
			}

			provider.ContainingLayer = null;

			uiProviders.Remove(provider);
		}
    }
}
