/*
 * Draws the background fill of a paragraph, table cell or table as a pooled rectangle in a UI
 * layer. GetUIElements creates the rectangle on first use, takes it from the update context's
 * object pool and subscribes to property changes on the document element; later calls return the
 * same rectangle. Arrange sizes and places it from the layout box, and ReleaseElements
 * unsubscribes and gives the rectangle back to the pool. GetUIElements must run before Arrange and
 * ReleaseElements, because both use the rectangle and ReleaseElements also uses the stored update
 * context.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Color = System.Drawing.Color;
using WinControlsUI = Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
	public class BackgroundUIProvider : IUIProvider
	{
		public RectangleF BoundingRectangle
		{
			get
			{
				return this.LayoutBox.ControlBoundingRectangle;
			}
		}

		public IUILayer ContainingLayer { get; set; }

		public bool IsRemoved
		{
			get
			{
				return this.LayoutBox.IsRemoved;
			}
		}

		public bool IsInvalidated { get; protected set; }

		public LayoutBox LayoutBox { get; private set; }

		public UILayerUpdateContext CurrentUpdateContext { get; private set; }

		public Rectangle BackgroundUI { get; private set; }

		public BackgroundUIProvider(LayoutBox layoutBox)
		{
			this.LayoutBox = layoutBox;
			// Starts invalidated, so the layer treats a new provider as needing UI until
			// GetUIElements has built the rectangle.
			this.IsInvalidated = true;
		}

		public IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
		{
			// The context is kept because CreateBackgorundUI and ReleaseElements use its object
			// pool.
			this.CurrentUpdateContext = context;
			if (this.BackgroundUI == null)
			{
				this.BackgroundUI = this.CreateBackgorundUI();
				this.AttacheEvents();
				this.IsInvalidated = false;
			}
			yield return this.BackgroundUI;
		}

		Rectangle CreateBackgorundUI()
		{
			Rectangle backgroundUI = this.CurrentUpdateContext.ObjectPool.CreateObject<Rectangle>(ObjectPool.PoolId.GeneralPool);
			// The rectangle's stacking order comes from the layout box's TreeLevel.
			Canvas.SetZIndex(backgroundUI, this.LayoutBox.TreeLevel);
			backgroundUI.Fill = new System.Drawing.SolidBrush(this.GetBackgroundColor());
			backgroundUI.Stroke = null;
			backgroundUI.StrokeThickness = 0;

			return backgroundUI;
		}

		WinControlsUI.Color GetBackgroundColor()
		{
			// The element types are tried in order: Paragraph, then TableCell, then Table. Any
			// other type throws NotImplementedException, and its message names the type.
			Paragraph paragraph = this.LayoutBox.AssociatedDocumentElement as Paragraph;
			if (paragraph != null)
			{
				return paragraph.Background;
			}

			TableCell cell = this.LayoutBox.AssociatedDocumentElement as TableCell;
			if (cell != null)
			{
				return cell.Background;
			}

			Table table = this.LayoutBox.AssociatedDocumentElement as Table;
			if (table != null)
			{
				return table.Background;
			}

			throw new NotImplementedException("Unknown background element type: " + this.LayoutBox.AssociatedDocumentElement.GetType().Name);
		}

		public void Arrange(UILayerUpdateContext uILayerUpdateContext)
		{
			// The layout box's rectangle is in document coordinates, and subtracting ViewOffset
			// turns it into canvas coordinates. For example, a box at (120, 40) with a view offset
			// of (20, 10) is placed at (100, 30).
			this.BackgroundUI.Width = this.LayoutBox.ControlBoundingRectangle.Width;
			this.BackgroundUI.Height = this.LayoutBox.ControlBoundingRectangle.Height;
			Canvas.SetLeft(this.BackgroundUI, this.LayoutBox.ControlBoundingRectangle.Left - uILayerUpdateContext.ViewOffset.X);
			Canvas.SetTop(this.BackgroundUI, this.LayoutBox.ControlBoundingRectangle.Top - uILayerUpdateContext.ViewOffset.Y);
		}

		public virtual void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
		{
		}

		public void ReleaseElements()
		{
			// The handler is detached from the same element that AttacheEvents subscribed to. The
			// rectangle is then returned to the pool and cleared, so the next GetUIElements builds
			// a new one.
			this.DettachEvents();
			this.CurrentUpdateContext.ObjectPool.ReleaseObject(this.BackgroundUI, ObjectPool.PoolId.GeneralPool);
			this.BackgroundUI = null;
		}

		void AttacheEvents()
		{
			this.LayoutBox.AssociatedDocumentElement.PropertyValueChanged += this.AssociatedDocumentElement_PropertyValueChanged;
		}

		void DettachEvents()
		{
			this.LayoutBox.AssociatedDocumentElement.PropertyValueChanged -= this.AssociatedDocumentElement_PropertyValueChanged;
		}

		void AssociatedDocumentElement_PropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
		{
			// Only changes to one of the three background properties mark the provider
			// invalidated; every other property change is ignored.
			if (args.PropertyDefinition == Paragraph.BackgroundProperty ||
				args.PropertyDefinition == TableCell.BackgroundProperty ||
				args.PropertyDefinition == Table.BackgroundProperty)
			{
				this.IsInvalidated = true;
			}
		}
	}
}
