/*
 * Presents document comments as a layer beside the page: a side pane plus one UI element per
 * visible comment start or end marker. A caller first calls UpdateViewPort, which records the
 * update context, offset, viewport and object pool. That call then runs UpdateUI, which sizes the
 * pane, drops elements whose markers were removed or belong to another section, and measures the
 * column layout. It then creates elements for newly visible markers and refreshes them all.
 * ArrangeChildren later positions the pane and asks each marker's provider to place its element.
 * The set of boxes already given UI is kept between updates so each marker is materialized once
 * until it is pruned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.UI.Annotations;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class CommentsUILayer : IUILayer
    {
        #region Fields

        /// <summary>
        /// Root canvas returned by GetLayerUIElement; the constructor gives it the comments pane
        /// and the element container as its children.
        /// </summary>
        private readonly Canvas content = new Canvas();
        /// <summary>
        /// Holds the comment UI elements; every element in it is expected to carry an associated
        /// annotation marker.
        /// </summary>
        private readonly Canvas container = new Canvas();
        private readonly CommentsPane commentsPane = new CommentsPane();
        /// <summary>
        /// Computes comment positions; UpdateUI measures it and the providers read it when updating
        /// and arranging elements.
        /// </summary>
        private readonly CommentsPaneLayout commentsColumnLayout = new CommentsPaneLayout();
        private readonly IUILayerContainer pagePresenter;
        private ObjectPool objectPool;
        private RectangleF viewPort;
        /// <summary>
        /// Starts equal to InitialViewPoint, which ViewOffset treats as "not yet set".
        /// </summary>
        private PointF viewOffset = new PointF(-1, -1);
        /// <summary>
        /// Layout boxes whose UI has already been created, so UpdateUI does not create it again;
        /// pruned when a box is removed, hidden or leaves the current section.
        /// </summary>
        private HashSet<LayoutBox> addedBoxes = new HashSet<LayoutBox>();
        /// <summary>
        /// This flag and viewportChanged are raised by UpdateViewPort and reset only after UpdateUI
        /// completes, so UpdateUI sees whether this pass moved the view.
        /// </summary>
        private bool viewOffsetChanged;
        private bool viewportChanged;
        private static PointF InitialViewPoint = new PointF(-1, -1);
        private UILayerUpdateContext currentUpdateContext;

        #endregion

        #region Constructors

        public CommentsUILayer(IUILayerContainer pagePresenter)
        {
            this.content.Children.Add(this.commentsPane);
            this.content.Children.Add(this.container);
            AutomationProperties.SetAutomationId(this.content, this.Name);
            this.pagePresenter = pagePresenter;
            this.container.Cursor = System.Windows.Forms.Cursors.IBeam;
        }
        #endregion

        #region Properties

        public virtual string Name
        {
            get
            {
                return DefaultUILayers.CommentsLayer;
            }
        }

        public virtual bool ShouldUpdateWhenNotInvalidated
        {
            get { return false; }
        }

        public virtual bool ShouldClip
        {
            get { return false; }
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

        protected bool ViewOffsetChanged
        {
            get
            {
                return this.viewOffsetChanged;
            }
        }

        public PointF ViewOffset
        {
            get
            {
                // Until the first real offset arrives, the viewport's top-left corner is used
                // instead.
                if (this.viewOffset == InitialViewPoint)
                {
                    return this.ViewPort.Location;
                }

                return this.viewOffset;
            }
        }

        protected RectangleF ViewPort
        {
            get
            {
                return this.viewPort;
            }
        }

        protected bool ViewportChanged
        {
            get
            {
                return this.viewportChanged;
            }
        }

        /// <summary>
        /// Yields markers that have a comment provider, parents before their children: from the
        /// whole document layout in web layout, otherwise only from the current section; empty when
        /// there is no update context.
        /// </summary>
        public virtual IEnumerable<AnnotationMarkerLayoutBox> ProvidersEnumerable
        {
            get
            {
                if (this.CurrentUpdateContext == null)
                {
                    return System.Linq.Enumerable.Empty<AnnotationMarkerLayoutBox>();
                }

                if (this.CurrentUpdateContext.Presenter is DocumentWebLayoutPresenter)
                {
                    return this.EnumerateCommentBoxes(this.CurrentUpdateContext.Presenter.Owner.Document.DocumentLayoutBox);
                }
                return this.EnumerateCommentBoxes(this.CurrentUpdateContext.CurrentSectionBox);
            }
        }

        protected ObjectPool ObjectPool
        {
            get
            {
                return this.objectPool;
            }
        }

        public UILayerUpdateContext CurrentUpdateContext
        {
            get
            {
                return this.currentUpdateContext;
            }
            private set
            {
                this.currentUpdateContext = value;
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Recursively yields every non-container descendant, depth first, not only annotation
        /// markers; UpdateUI passes this sequence to the column layout's Measure.
        /// </summary>
        private IEnumerable<LayoutBox> EnumerateAnnotationMarkerBoxes(LayoutBox topBox)
        {
            foreach (LayoutBox childBox in topBox.ChildLayoutBoxes)
            {
                if (childBox.IsContainerBox)
                {
                    foreach (LayoutBox commentMarkerBox in this.EnumerateAnnotationMarkerBoxes(childBox))
                    {
                        yield return commentMarkerBox;
                    }
                }
                else
                {
                    yield return childBox;
                }
            }
        }

        /// <summary>
        /// Forces the column layout to measure again and each comment balloon's editor to redo its
        /// layout, so the comments follow the new presentation.
        /// </summary>
        public void DoOnPresentationChanged()
        {
            this.commentsColumnLayout.InvalidateMeasure();
            foreach(Telerik.WinControls.RadElement element in this.container.Children)
            {
                CommentBalloon balloon = element as CommentBalloon;
                if(balloon != null && balloon.CommentRichTextBox != null)
                {
                    balloon.CommentRichTextBox.InvalidateEditorLayout();
                }
            }
        }

        #region Public

        /// <summary>
        /// Storing the context first matters, because UpdateUI reads the current section and
        /// presenter from it.
        /// </summary>
        public void UpdateViewPort(UILayerUpdateContext context)
        {
            this.CurrentUpdateContext = context;
            this.UpdateViewPort(context.ViewOffset, context.ViewPort, context.ObjectPool);
        }

        /// <summary>
        /// The element should override UpdateUI to create and update its 
        /// controls after the ViewOffset and ViewPort are set.
        /// </summary>
        public void UpdateViewPort(PointF viewOffset, RectangleF viewPort, ObjectPool uiElementPool)
        {
            // The offset is flagged only when it actually differs, so repeated calls with the same
            // offset do not count as a move.
            if(this.viewOffset != viewOffset)
            {
                this.viewOffsetChanged = true;
                this.viewOffset = viewOffset;
            }

            // The pool is stored before the infinity check below, so it is kept even when that
            // check skips the update.
            this.objectPool = uiElementPool;
            this.UpdateViewPort(viewPort);
        }

        /// <summary>
        /// The element should override UpdateUI to create and update its 
        /// controls after the ViewOffset and ViewPort are set.
        /// </summary>
        public void UpdateViewPort(RectangleF viewPort)
        {
            // An infinite viewport, for example from unconstrained measuring, returns before
            // UpdateUI runs and leaves the change flags as they were.
            if (double.IsInfinity(viewPort.Width) || double.IsInfinity(viewPort.Height))
            {
                return;
            }

            if (this.viewPort != viewPort)
            {
                this.viewportChanged = true;
                this.viewPort = viewPort;
            }

            // Flags are cleared only after UpdateUI, so they describe exactly one update pass.
            this.UpdateUI();
            this.viewportChanged = false;
            this.viewOffsetChanged = false;
        }

        /// <summary>
        /// Updates the UI.
        /// </summary>
        protected virtual void UpdateUI()
        {
            // Elements to drop are collected first and removed after the loop, because the
            // container's children cannot be changed while they are being enumerated.
            List<FrameworkElement> removeList = new List<FrameworkElement>();
            float ensureWidthForPanel = 0;
            // UpdateUI expects an update context; without one the current section is null and is
            // dereferenced right away.
            SectionLayoutBox currentSectionBox = this.GetCurrentSection();
            // A 10-unit margin is used outside paged layout; paged layout uses the section's real
            // page margins instead.
            Padding sectionMargin = new Padding(10);
            DocumentLayoutMode layoutMode = currentSectionBox.AssociatedSection.GetRootDocument().LayoutMode;
            if (layoutMode == DocumentLayoutMode.Paged)
            {
                sectionMargin = currentSectionBox.AssociatedSection.PageMargin;
                ensureWidthForPanel = sectionMargin.Right;
            }
            // Pane width is the larger of the right page margin and the owner's minimum, e.g. a
            // margin of 96 and a minimum of 200 give 200; outside paged layout it is simply the
            // minimum.
            float width = (float)Math.Max(ensureWidthForPanel, this.pagePresenter.Owner.CommentPaneMinWidth);
            bool hidden = !this.pagePresenter.Owner.ShowComments;
            this.commentsPane.Visibility = hidden ? Telerik.WinControls.ElementVisibility.Collapsed : Telerik.WinControls.ElementVisibility.Visible;
            this.commentsPane.Width = width;
            // The pane extends from the view offset down to the viewport's bottom and never has a
            // negative height.
            this.commentsPane.Height = Math.Max(0, this.ViewPort.Bottom - this.ViewOffset.Y);

            foreach (FrameworkElement uiElement in this.container.Children)
            {
                AnnotationMarkerLayoutBox associatedBox = uiElement.GetAssociatedAnnotationMarker();
                // Elements whose marker was deleted, or that sits in a different section, are
                // dropped, as are all elements while comments are hidden.
                bool removedOrNotBelongingToThisTopSection = associatedBox.IsRemoved || !ReferenceEquals(this.GetBoxSection(associatedBox), currentSectionBox);
                if (hidden || removedOrNotBelongingToThisTopSection)
                {
                    removeList.Add(uiElement);
                    continue;
                }
                //We mustn't remove the element even if the viewport is changed. 
                //There is always one element shown on page - the increment or decrement button. 
                else if (this.ViewportChanged || this.ViewOffsetChanged)
                {
                    continue;
                }
            }
            foreach (var element in removeList)
            {
                // RemoveChild only unregisters and detaches; the element goes back to the pool
                // separately so it can be reused.
                this.RemoveChild(element);
                this.ReleaseUIElement(element);
            }

            IEnumerable<AnnotationMarkerLayoutBox> enumeration = this.ProvidersEnumerable;
            SectionLayoutBox section = this.GetCurrentSection();

            if (!hidden)
            {
                float availbleCommentHeight = this.GetAvailbleCommentHeight(currentSectionBox, sectionMargin);
                // Available width leaves 10 units of the pane unused; the section's top-left
                // corner serves as the layout origin.
                this.commentsColumnLayout.Measure(this.EnumerateAnnotationMarkerBoxes(section), new SizeF(width - 10f, availbleCommentHeight), currentSectionBox.ControlBoundingRectangle.Location,
                    sectionMargin, this.pagePresenter.Owner.CommentTemplateContentMargin);
            }

            // Boxes are pruned under the same conditions as the elements above, so a marker that
            // comes back later is treated as new and gets UI again.
            List<LayoutBox> removedBoxes = new List<LayoutBox>();
            foreach (LayoutBox addedBox in this.addedBoxes)
            {
                if (addedBox is AnnotationMarkerLayoutBox)
                {
                    if (hidden || addedBox.IsRemoved || this.GetBoxSection(addedBox) != section)
                    {
                        removedBoxes.Add(addedBox);
                    }
                }
            }
            foreach (var removedBox in removedBoxes)
            {
                this.UnregisterBoxFromUI(removedBox);
            }

            // When hidden, everything has been cleared above and nothing new is created.
            if (hidden)
            {
                return;
            }

            int addedUIElementsCount = 0;
            foreach (LayoutBox comment in enumeration)
            {
                // Boxes already registered keep their existing elements, which the refresh loop
                // below updates.
                if (this.IsLayoutBoxAddedToUI(comment))
                {
                    continue;
                }
                AnnotationMarkerLayoutBox boxToShow = comment as AnnotationMarkerLayoutBox;
                if (boxToShow == null)
                {
                    continue;
                }

                CommentUIProviderBase provider = GetCommentUIProvider(boxToShow);

                if(provider != null)
                {
                    // Markers that lie outside the visible area are skipped without being
                    // registered, so later passes check them again as the view scrolls.
                    if (!provider.HasVisibleElements(this.commentsColumnLayout, boxToShow, section, this.ViewPort, this.ViewOffset))
                    {
                        continue;
                    }

                    IEnumerable<FrameworkElement> updatedNodes = provider.CreateUIElements(this.pagePresenter, boxToShow, this.objectPool, this.ViewPort);
                    foreach (FrameworkElement uiElement in updatedNodes)
                    {
                        // A provider may return elements that are already in the container; only
                        // new ones are added and counted, but each of them is associated with the
                        // box again.
                        if (!this.IsUIElementAddedToUI(uiElement))
                        {
                            this.AddChild(uiElement);
                            addedUIElementsCount++;
                        }
                        provider.AssociateUIElementWithBox(uiElement, boxToShow);
                    }
                    // Registered only after its elements exist, so a failure in creation leaves
                    // the box to be retried.
                    this.RegisterLayoutBoxToUI(comment);
                }

            }

            #region Update all nodes
            // Every element still in the container, whether new or kept, is refreshed against the
            // current layout and view offset.
            foreach (FrameworkElement updatedNode in this.container.Children)
            {
                AnnotationMarkerLayoutBox associatedBox = updatedNode.GetAssociatedAnnotationMarker();
                CommentUIProviderBase provider = GetCommentUIProvider(associatedBox);
                provider.UpdateUIElement(this.pagePresenter, this.commentsColumnLayout, updatedNode, associatedBox, currentSectionBox, this.ViewOffset);
            }
            #endregion
        }

        /// <summary>
        /// In web layout the height is the larger of the viewport and section heights minus
        /// vertical margins, e.g. viewport 600, section 400, margins 10 top and bottom give 580; in
        /// paged layout it is the section height minus the margins.
        /// </summary>
        private float GetAvailbleCommentHeight(SectionLayoutBox sectionBox, Padding sectionPageMargin)
        {
            float sectionHeight;
            if (this.CurrentUpdateContext.Presenter is DocumentWebLayoutPresenter)
            {
                sectionHeight = Math.Max(this.CurrentUpdateContext.ViewPort.Height, sectionBox.Size.Height);
                sectionHeight = sectionHeight - sectionPageMargin.Vertical;
            }
            else
            {
                sectionHeight = sectionBox.Size.Height - sectionPageMargin.Vertical;
            }
            return sectionHeight;
        }

        /// <summary>
        /// Returns null when no update context has been supplied yet.
        /// </summary>
        private SectionLayoutBox GetCurrentSection()
        {
            if (this.CurrentUpdateContext == null)
            {
                return null;
            }
            return this.CurrentUpdateContext.CurrentSectionBox;
        }

        /// <summary>
        /// Walks up the parents to the nearest enclosing section; returns null if the box has no
        /// section ancestor.
        /// </summary>
        private SectionLayoutBox GetBoxSection(LayoutBox box)
        {
            LayoutBox currentParent = box.Parent;
            while (currentParent != null && !(currentParent is Telerik.WinForms.Documents.Layout.SectionLayoutBox))
            {
                currentParent = currentParent.Parent;
            }

            return currentParent as Telerik.WinForms.Documents.Layout.SectionLayoutBox;
        }

        private bool IsUIElementAddedToUI(UIElement element)
        {
            return this.container.Children.Contains(element);
        }

        private bool IsLayoutBoxAddedToUI(LayoutBox box)
        {
            return this.addedBoxes.Contains(box);
        }

        private void RegisterLayoutBoxToUI(LayoutBox box)
        {
            this.addedBoxes.Add(box);
        }

        private void UnregisterBoxFromUI(LayoutBox box)
        {
            this.addedBoxes.Remove(box);
        }

        /// <summary>
        /// Places the pane against the section's right edge, inside its right page margin in paged
        /// layout, shifted by the horizontal view offset; e.g. right edge 816, margin 96, offset 0
        /// give 720.
        /// </summary>
        public void ArrangeChildren()
        {
            SectionLayoutBox section = this.GetCurrentSection();
            Padding sectionMargin;
            double right;
            if (this.pagePresenter.Owner.Document.LayoutMode == DocumentLayoutMode.Paged)
            {
                sectionMargin = section.AssociatedSection.PageMargin;
                right = sectionMargin.Right;
            }
            else
            {
                right = 0;
            }
            Canvas.SetLeft(this.commentsPane, section.ControlBoundingRectangle.Right - right - this.ViewOffset.X);

            foreach (FrameworkElement updatedNode in this.container.Children)
            {
                AnnotationMarkerLayoutBox associatedBox = updatedNode.GetAssociatedAnnotationMarker();

                // Elements with no marker have no provider to arrange them and keep their current
                // position.
                if (associatedBox == null)
                    continue;

                CommentUIProviderBase provider = GetCommentUIProvider(associatedBox);
                provider.ArrangeUIElement(this.pagePresenter, this.commentsColumnLayout, updatedNode, associatedBox, section, this.ViewOffset);
            }

            this.InvalidateChildContainerLayout();
        }

        private void InvalidateChildContainerLayout()
        {
        }

        /// <summary>
        /// An element still parented elsewhere is detached first: through the owning comments layer
        /// when the parent panel's Tag names one, so its provider links are also undone, otherwise
        /// straight from that panel.
        /// </summary>
        public void AddChild(FrameworkElement uiElement)
        {
            Panel panelThatOwns = VisualTreeHelper.GetParent(uiElement) as Panel;
            if (panelThatOwns != null)
            {
                bool needToBroadcast = false;
                CommentsUILayer owningLayer = panelThatOwns.Tag as CommentsUILayer;
                if (owningLayer != null)
                {
                    owningLayer.RemoveChild(uiElement);
                    needToBroadcast = true;
                }

                if (!needToBroadcast)
                {
                    panelThatOwns.Children.Remove(uiElement);
                }
            }

            this.container.Children.Add(uiElement);
        }

        /// <summary>
        /// Returns every element to the pool and forgets all registered boxes, so the next update
        /// rebuilds the comment UI from scratch.
        /// </summary>
        public void ClearChildren()
        {
            foreach (FrameworkElement uiElement in this.container.Children)
            {
                this.UnregisterChildUIElement(uiElement);
                ReleaseUIElement(uiElement);
            }

            this.container.Children.Clear();
            this.addedBoxes.Clear();
            this.commentsColumnLayout.InvalidateMeasure();
        }

        /// <summary>
        /// Provider associations are dropped before the element leaves the container.
        /// </summary>
        public void RemoveChild(FrameworkElement existingElement)
        {
            this.UnregisterChildUIElement(existingElement);
            this.container.Children.Remove(existingElement);
        }

        /// <summary>
        /// Does nothing when the element's marker has no comment provider.
        /// </summary>
        public void UnregisterChildUIElement(FrameworkElement existingElement)
        {
            AnnotationMarkerLayoutBox boxToRemove = existingElement.GetAssociatedAnnotationMarker();
            CommentUIProviderBase provider = GetCommentUIProvider(boxToRemove);
            if (provider != null)
            {
                provider.UnassociateUIElementWithBox(existingElement);
                provider.ElementRemovingFromUI(existingElement);
            }
        }

        /// <summary>
        /// Needs the pool supplied by UpdateViewPort; before the first update the pool field is
        /// still null.
        /// </summary>
        private void ReleaseUIElement(FrameworkElement existingElement)
        {
            this.objectPool.ReleaseObject(existingElement, ObjectPool.PoolId.GeneralPool);
        }

        public UIElement GetLayerUIElement()
        {
            return this.content;
        }

        /// <summary>
        /// A comment marker is yielded before its descendants; only container boxes are searched
        /// further, and each child is cast to LayoutBox.
        /// </summary>
        private IEnumerable<AnnotationMarkerLayoutBox> EnumerateCommentBoxes(LayoutBox parentBox)
        {
            AnnotationMarkerLayoutBox marker = parentBox as AnnotationMarkerLayoutBox;
            if (marker != null && GetCommentUIProvider(marker) != null)
                {
                    yield return marker; //return the marker 
                }
            // return all childs markers if parent is MarkerContainerBox
            if (parentBox.IsContainerBox)
            {
                foreach (LayoutElement child in parentBox.Children)
                {
                    foreach (AnnotationMarkerLayoutBox childMarker in this.EnumerateCommentBoxes((LayoutBox)child))
                {
                        yield return childMarker;
                    }
                }
            }
        }

        /// <summary>
        /// Only comment range starts and ends get a provider; other annotation markers, and a null
        /// box, yield null and are ignored by callers that check for it.
        /// </summary>
        private static CommentUIProviderBase GetCommentUIProvider(AnnotationMarkerLayoutBox box)
        {
            if (box == null)
            {
                return null;
            }
            CommentUIProviderBase provider = null;
            if (box.AssociatedAnnotationMarker is CommentRangeStart)
            {
                provider = CommentStartUIProvider.Instance;
            }
            else if (box.AssociatedAnnotationMarker is CommentRangeEnd)
            {
                provider = CommentEndUIProvider.Instance;
            }
            return provider;
        }

        #endregion

        #endregion
    }
}
