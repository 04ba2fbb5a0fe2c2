/*
 * Draws table and cell borders for the visible part of a document as child elements of one
 * transparent canvas, kept in step with the viewport. UpdateViewPort stores the update context and
 * provider registry, then UpdateUI runs in four passes: it prunes elements whose boxes left the
 * view, forgets stale boxes, creates elements for newly visible table and cell boxes, and releases
 * providers whose table is gone. Each table gets one TableBordersUIProvider from the registry, and
 * that provider tracks which layout boxes each element serves. UpdateViewPort must run before
 * ArrangeChildren or ClearChildren, since both read the stored context and registry.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class BordersUILayer : IUILayer
    {
        /// <summary>
        /// Canvas holding every border element; its Tag points back to this layer so AddChild can
        /// find the layer owning an element's current parent.
        /// </summary>
        public Canvas container;
        /// <summary>
        /// Boxes whose border elements have already been created, so a later update doesn't create
        /// them again.
        /// </summary>
        HashSet<LayoutBox> addedBoxes;
        /// <summary>
        /// Providers this layer created and registered; only these are released by this layer,
        /// while providers found already in the registry are left alone.
        /// </summary>
        HashSet<TableBordersUIProvider> borderProviders;

        public virtual string Name
        {
            get { return Telerik.WinForms.Documents.UI.Layers.DefaultUILayers.BordersDecoration; }
        }

        public virtual bool ShouldUpdateWhenNotInvalidated
        {
            get { return false; }
        }

        public virtual bool ShouldClip
        {
            get { return true; }
        }

        public bool IsHitTestVisible
        {
            get
            {
                return this.container.IsHitTestVisible;
            }
            set
            {
                this.container.IsHitTestVisible = value;
            }
        }

        public UIProviderRegistry UIRegistry { get; private set; }

        protected UILayerUpdateContext CurrentUpdateContext{ get; private set; }

        public BordersUILayer()
        {
            this.container = new Canvas();
            this.container.Background = new SolidBrush (Colors.Transparent);
            this.container.Tag = this;
            // Tag set to this layer lets another BordersUILayer recognise this canvas as a layer
            // and detach elements through RemoveChild.
            AutomationProperties.SetAutomationId(this.container, this.Name);

            this.IsHitTestVisible = false;
            this.addedBoxes = new HashSet<LayoutBox>();

            borderProviders = new HashSet<TableBordersUIProvider>();
        }

        /// <summary>
        /// Empty until the first UpdateViewPort; afterwards yields only the visible table and
        /// table-cell boxes, the only box kinds GetAssociatedUIProvider accepts.
        /// </summary>
        public virtual IEnumerable<LayoutBox> ProvidersEnumerable
        {
            get
            {
                if (CurrentUpdateContext == null)
                {
                    return Enumerable.Empty<LayoutBox>();
                }

                return
                this.CurrentUpdateContext.GetVisibleLayoutBoxes().Where(box => box is TableCellLayoutBox || box is TableLayoutBox);
            }
        }

        public void UpdateViewPort(UILayerUpdateContext context)
        {
            // Context and registry are stored before the infinity check, so later calls have them
            // even when this update is skipped.
            this.CurrentUpdateContext = context;
            
            this.UIRegistry = context.Presenter.Owner.GetUIProviderRegistry();

            // An infinite viewport, for example while measuring with unbounded size, has no finite
            // area to intersect, so the update is skipped.
            if (Double.IsInfinity(context.ViewPort.Width) ||
                Double.IsInfinity(context.ViewPort.Height))
            {
                return;
            }
            this.UpdateUI();
        }

        protected virtual void UpdateUI()
        {
            // Elements to drop are collected here and removed after the loop, so the Children
            // collection isn't changed while it is being enumerated.
            List<TableBorderUIElement> remByBoxElements = new List<TableBorderUIElement>();

            var enumerator = this.container.Children.GetEnumerator();
            while (enumerator.MoveNext())
            {
                // The cast expects every child of the canvas to be a TableBorderUIElement.
                TableBorderUIElement existingElement = (TableBorderUIElement)enumerator.Current;
                TableBordersUIProvider uiProvider = existingElement.GetAssociatedTableBordersUIProvider();

                // When the owning table is removed or scrolled out, every box of the element is
                // detached regardless of its own visibility.
                bool isTableRemovedFromDoc = uiProvider.AssociatedTableLayoutBox.IsRemoved || !CurrentUpdateContext.ViewPort.IntersectsWith(uiProvider.AssociatedTableLayoutBox.BoundingRectangle);

                List<LayoutBox> remByViewPort = new List<LayoutBox>();

                var boxEnumerator = uiProvider.GetAssociatedLayoutBoxesForUIElement(existingElement).GetEnumerator();
                while (boxEnumerator.MoveNext())
                {
                    LayoutBox associatedLayoutBox = boxEnumerator.Current;

                    if (associatedLayoutBox.IsRemoved || !CurrentUpdateContext.ViewPort.IntersectsWith(associatedLayoutBox.BoundingRectangle) || isTableRemovedFromDoc)
                    {
                        remByViewPort.Add(associatedLayoutBox);
                        this.RemoveCellLayoutToUI(associatedLayoutBox);

                        continue;
                    }

                    // An element flagged invalid loses all its boxes, so it is released below and
                    // rebuilt in the creation pass.
                    if (!existingElement.IsValid)
                    {
                        remByViewPort.Add(associatedLayoutBox);
                        this.RemoveCellLayoutToUI(associatedLayoutBox);
                        continue;
                    }
                }

                // Unassociation happens after the loop so the provider's box set isn't altered
                // during its own enumeration.
                foreach (LayoutBox box in remByViewPort)
                {
                    uiProvider.UnassociateUIElementWithBox(existingElement, box);
                }

                // An element left with no boxes is taken off the canvas and returned to the object
                // pool.
                if (!uiProvider.HasAssociatedLayoutBoxes(existingElement))
                {
                    remByBoxElements.Add(existingElement);
                }

            }

            foreach (TableBorderUIElement removedElement in remByBoxElements)
            {
                this.RemoveChild(removedElement);
                this.ReleaseUIElement(removedElement);
            }

            // Stale boxes are purged here as well, since a box may still be listed after its
            // elements were already dropped; the removal is again deferred past the enumeration.
            List<LayoutBox> removedBoxes = new List<LayoutBox>();
            var boxes = this.addedBoxes.GetEnumerator();
            while (boxes.MoveNext())
            {
                LayoutBox box = boxes.Current;
                if (box.IsRemoved || !CurrentUpdateContext.ViewPort.IntersectsWith(box.BoundingRectangle))
                {
                    removedBoxes.Add(box);
                }
            }

            foreach (LayoutBox removedBox in removedBoxes)
            {
                this.RemoveCellLayoutToUI(removedBox);
            }

            int count = 0;
            var enumerableBoxEnumerator = this.ProvidersEnumerable.GetEnumerator();
            while (enumerableBoxEnumerator.MoveNext())
            {
                LayoutBox associatedLayoutBox = enumerableBoxEnumerator.Current;

                TableBordersUIProvider uiProvider = this.GetAssociatedUIProvider(associatedLayoutBox);

                // A box already in addedBoxes is skipped, so each box's elements are created once
                // until it scrolls out, is removed or its element becomes invalid.
                if (!IsLayoutBoxAddedToUI(associatedLayoutBox))
                {
                    var innerEnumerator = uiProvider.CreateUIElements(associatedLayoutBox, this.CurrentUpdateContext.ObjectPool).GetEnumerator();
                    while (innerEnumerator.MoveNext())
                    {

                        TableBorderUIElement uiElement = innerEnumerator.Current;

                        // A provider can return an element already on the canvas, shared by
                        // several boxes; it is added once but still associated with each box.
                        if (!this.IsUIElementAddedToUI(uiElement))
                        {
                            this.AddChild(uiElement);
                            count++;
                        }

                        uiProvider.AssociateUIElementWithBox(uiElement, associatedLayoutBox);
                    }

                    this.AddLayoutBoxToUI(associatedLayoutBox);
                }
            }

            // ToList takes a snapshot because the set is modified inside the loop; a provider
            // whose table left the view or was removed is dropped from both the set and the
            // registry.
            foreach (TableBordersUIProvider uiProvider in this.borderProviders.ToList())
            {
                if (!CurrentUpdateContext.ViewPort.IntersectsWith(uiProvider.AssociatedTableLayoutBox.BoundingRectangle) || uiProvider.AssociatedTableLayoutBox.IsRemoved)
                {
                    this.borderProviders.Remove(uiProvider);
                    UIRegistry.ReleaseUIProvider<TableBordersUIProvider>(uiProvider.AssociatedTableLayoutBox);
                }
            }
        }

        private bool IsUIElementAddedToUI(TableBorderUIElement element)
        {
            return this.container.Children.Contains(element);
        }

        private bool IsLayoutBoxAddedToUI(LayoutBox box)
        {
            return this.addedBoxes.Contains(box);
        }

        private void AddLayoutBoxToUI(LayoutBox box)
        {
            this.addedBoxes.Add(box);
        }

        /// <summary>
        /// Only forgets the box; its elements are detached separately through the provider.
        /// </summary>
        private void RemoveCellLayoutToUI(LayoutBox box)
        {
            this.addedBoxes.Remove(box);
        }

        /// <summary>
        /// Maps a table or cell box to its table's provider, creating and registering one when the
        /// registry has none.
        /// </summary>
        private TableBordersUIProvider GetAssociatedUIProvider(LayoutBox box)
        {
            TableLayoutBox associatedTable = box as TableLayoutBox;

            if (associatedTable == null)
            {
                // A cell box's grandparent is expected to be its table box, for example cell
                // inside row inside table; any other shape throws below.
                associatedTable = (box.Parent.Parent) as TableLayoutBox;
            }

            if (associatedTable == null)
            {
                throw new ArgumentException("Unexpected type: " + box.GetType().Name);
            }

            TableBordersUIProvider provider = UIRegistry.GetUIProvider<TableBordersUIProvider>(associatedTable);
            if (provider == null)
            {
                provider = new TableBordersUIProvider(associatedTable);
                UIRegistry.RegisterUIProvider(associatedTable, provider);
                // Recorded so UpdateUI and ClearChildren can later release what this layer
                // registered.
                this.borderProviders.Add(provider);
            }

            return provider;
        }

        /// <summary>
        /// Lets each element's provider position it using the current view offset; relies on
        /// CurrentUpdateContext from a prior UpdateViewPort.
        /// </summary>
        public void ArrangeChildren()
        {
            var enumerator = this.container.Children.GetEnumerator();
            while (enumerator.MoveNext())
            {
                TableBorderUIElement existingElement = (TableBorderUIElement)enumerator.Current;
                TableBordersUIProvider uiProvider = existingElement.GetAssociatedTableBordersUIProvider();
                uiProvider.UpdateUIElement(existingElement, this.CurrentUpdateContext.ViewOffset);
            }

            this.InvalidateChildContainerLayout();
        }

        private void InvalidateChildContainerLayout()
        {
        }

        /// <summary>
        /// Detaches the element from any current parent first; if that parent is another layer's
        /// canvas, removal goes through that layer's RemoveChild, otherwise straight from the
        /// panel's children.
        /// </summary>
        public void AddChild(TableBorderUIElement uiElement)
        {
            Panel p = VisualTreeHelper.GetParent(uiElement) as Panel;
            if (p != null)
            {
                bool isRemoved = false;
                BordersUILayer layer = p.Tag as BordersUILayer;
                if (layer != null)
                {
                    layer.RemoveChild(uiElement);
                    isRemoved = true;
                }

                if (!isRemoved)
                {
                    p.Children.Remove(uiElement);
                }
            }
            this.container.Children.Add(uiElement);
        }

        /// <summary>
        /// Returns every element to the pool after unassociating it from all boxes, releases the
        /// providers this layer created, then resets the canvas and box tracking; needs
        /// CurrentUpdateContext and UIRegistry to be set.
        /// </summary>
        public void ClearChildren()
        {
            var enumerator = this.container.Children.GetEnumerator();
            while (enumerator.MoveNext())
            {
                TableBorderUIElement existingElement = (TableBorderUIElement)enumerator.Current;
                TableBordersUIProvider uiProvider = existingElement.GetAssociatedTableBordersUIProvider();

                uiProvider.UnassociateUIElementWithAllBoxes(existingElement);
                uiProvider.ReleaseUIElement(existingElement, this.CurrentUpdateContext.ObjectPool);
            }

            var provider = this.borderProviders.GetEnumerator();
            while (provider.MoveNext())
            {
                TableBordersUIProvider current = provider.Current;

                this.UIRegistry.ReleaseUIProvider<TableBordersUIProvider>(current.AssociatedTableLayoutBox);
            }

            this.borderProviders.Clear();

            this.container.Children.Clear();
            this.addedBoxes.Clear();
        }

        /// <summary>
        /// Only takes the element off the canvas; pooling and box bookkeeping are handled by
        /// callers such as UpdateUI.
        /// </summary>
        public void RemoveChild(TableBorderUIElement existingElement)
        {
            this.container.Children.Remove(existingElement);
        }

        private void ReleaseUIElement(TableBorderUIElement existingElement)
        {
            TableBordersUIProvider uiProvider = existingElement.GetAssociatedTableBordersUIProvider();
            uiProvider.ReleaseUIElement(existingElement, this.CurrentUpdateContext.ObjectPool);
        }

        public UIElement GetLayerUIElement()
        {
            return this.container;
        }

        void IUILayer.DoOnPresentationChanged()
        {
        }
    }
    
}
