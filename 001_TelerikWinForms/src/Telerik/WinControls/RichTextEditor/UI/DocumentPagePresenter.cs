/*
 * Presents one section layout box of the editor's document as a page: it measures and arranges the
 * whole document, finds the section box at SectionBoxIndex, and shifts the UI layers, caret and
 * header/footer overlay so that the section's top becomes the page's origin. Attaching an owner
 * builds the layer stack once, subscribes to the document's presentation and selection events, and
 * fills the canvas with every layer's element. Detaching, or switching owner, runs the reverse
 * path first. Mouse handlers track clicks in the header and footer bands to enter and leave
 * header/footer edit mode. They also pass the last press to the pooled image adorner.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers;
using LocalizationManager = Telerik.WinForms.RichTextEditor.LocalizationManager;
using MouseButtons = System.Windows.Forms.MouseButtons;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class DocumentPagePresenter : ContentControl, IUILayerContainer
    {
        private IDocumentEditorPresenterContainer owner;
		/// <summary>
		/// Holds the top of the displayed section box, refreshed on every measure and arrange.
		/// Layer and caret coordinates subtract it, so a document Y of 1250 in a section starting
		/// at 1200 lands at 50 on this page.
		/// </summary>
		private double verticalScrollOffset;
        private double horizontalScrollOffset;
        /// <summary>
        /// Created once in the constructor and kept for the presenter's lifetime. On each layer
        /// setup it is re-added to the foreground layer.
        /// </summary>
        private readonly Caret caretUI;
        private readonly Canvas pageCanvas;
        /// <summary>
        /// Taken from the owner's object pool in InitImageAdorner and returned to the pool in
        /// ClearImageAdorner. It is null before the first layer setup and after each clear.
        /// </summary>
        private ImageAdornerUI imageAdornerUI;
        private RectangleF viewportRectangle;
        private MouseSelectionHandler mouseSelectionHandler;
        private KeyboardSelectionHandler keyboardSelectionHandler;

        private CaretTextInputHandler caretTextInputHandler;

        /// <summary>
        /// Lazily found by GetSectionLayoutBoxToDisplay and reset to null when SectionBoxIndex
        /// changes, when the document presentation changes and at the start of each measure. A box
        /// flagged IsRemoved is also looked up again.
        /// </summary>
        private SectionLayoutBox cachedSectionBoxToDisplay;
        /// <summary>
        /// Page area in document coordinates. MeasureOverride sets its Y and size from the
        /// displayed section box, then narrows its width through the print-layout width helper.
        /// Arrange reuses it to clip the viewport.
        /// </summary>
        private RectangleF currentPageBoundingRectangle = new RectangleF();
        private int pageNumber;

        /// <summary>
        /// Time of the previous left press recorded while in header/footer edit mode. It starts at
        /// DateTime.MinValue, so the first press never counts as a multiple click.
        /// </summary>
        private DateTime lastRegisteredButtonDown;

        private HeaderFooterEditModeOverlay headerFooterEditModeOverlay;
        private HeaderFooterContainer headerFooterContainer;
        /// <summary>
        /// Becomes true only when the builder supplied a header/footer layer and the container was
        /// added to it. Hit tests, overlay setup and header/footer invalidation are all skipped
        /// while it is false.
        /// </summary>
        private bool isHeaderFooterContainerAddedToUI;
        /// <summary>
        /// Guards InitializeUILayers so the layer stack is built from the first non-null owner
        /// only. Later owner changes reuse the same stack.
        /// </summary>
        private bool uiLayersInitialized;

        public DocumentPagePresenter()
        {
            this.HorizontalAlignment = Telerik.WinControls.RichTextEditor.UI.HorizontalAlignment.Center;
            this.Cursor = System.Windows.Forms.Cursors.IBeam;
            // The caret must exist before the text input handler, which is bound to it. It is
            // hidden at once until a document position places it.
            this.caretUI = new Caret();
            this.caretTextInputHandler = new CaretTextInputHandler(this, this.caretUI);
            this.HideCaret();
			this.pageCanvas = new Canvas();
            AutomationProperties.SetAutomationId(this.pageCanvas, "PageCanvas");
            // The canvas is the only content. SetupUILayers later fills it with one element per UI
            // layer.
            this.Content = this.pageCanvas;
            this.InitializeHeaderFooterLayers();
            // Left press and release feed the header/footer click tracking and the image adorner.
            // Right release records where a context click happened.
            this.MouseLeftButtonDown += this.DocumentPagePresenter_MouseLeftButtonDown;
            this.MouseLeftButtonUp += this.DocumentPagePresenter_MouseLeftButtonUp;
            this.MouseRightButtonUp += this.DocumentPagePresenter_MouseRightButtonUp;
            this.ShouldHandleMouseInput = true;
            this.NotifyParentOnMouseInput = true;
            this.BackColor = Colors.White;
        }

        protected override void InitializeFields()
        {
            base.InitializeFields();
        }

        private void InitializeHeaderFooterLayers()
        {
            this.headerFooterContainer = new HeaderFooterContainer(this);
            this.headerFooterContainer.HeaderPresenter.MouseDoubleClick += this.HeaderPresenter_MouseDoubleClick;
            this.headerFooterContainer.FooterPresenter.MouseDoubleClick += this.FooterPresenter_MouseDoubleClick;
            this.headerFooterEditModeOverlay = new HeaderFooterEditModeOverlay();
        }

        #region Properties

        public override bool IsFocusable
        {
            get
            {
                // Focusability is delegated to the caret, since the caret, not the page, receives
                // keyboard focus.
                return this.caretUI.Focusable;
            }

            set
            {
                this.caretUI.Focusable = value;
            }
        }

        /// <summary>The registry of UI providers of the editor that shows this page.</summary>
        internal UIProviderRegistry GetUIProviderRegistry()
        {
            // Throws if no owner is set. InitImageAdorner and ClearImageAdorner rely on it to
            // reach the object pool.
            return this.Owner.GetUIProviderRegistry();
        }

        public IDocumentEditorPresenterContainer Owner
        {
            get
            {
                return this.owner;
            }

            internal set
            {
                // Assigning the same owner again is a no-op, so documents are not detached and
                // reattached needlessly.
                if (this.owner == value)
                {
                    return;
                }

                // Detaches from the old owner's document, if any, before the field changes.
                // DoOnDocumentChanging reads this.Owner.
                this.OnOwnerChanging();

                this.owner = value;
                // Only an adorner that already exists gets the new owner's settings. A fresh
                // adorner from InitImageAdorner copies them itself.
                if (this.imageAdornerUI != null && this.owner != null)
                {
                    this.imageAdornerUI.ImageSelectionAdornerSettings = this.owner.ImageSelectionAdornerSettings;
                }
                this.OnOwnerChanged();
            }
        }

        public RectangleF ViewportRectangle
        {
            get
            {
                return this.viewportRectangle;
            }
            set
            {
                // Layout is invalidated only on a real change, because MeasureOverride rebuilds
                // the whole layer viewport from this rectangle.
                if (this.viewportRectangle != value)
                {
                    this.viewportRectangle = value;
                    this.InvalidateLayout();
                }
            }
        }

        public int SectionBoxIndex
        {
            get
            {
                // Backed by the pageNumber field. The value is a zero-based position among the
                // document layout box's child boxes, walked by GetElementAtIndex.
                return this.pageNumber;
            }
            set
            {
                if (this.pageNumber != value)
                {
                    this.pageNumber = value;
                    // Drops the cached box so that the next lookup walks to the new index.
                    this.cachedSectionBoxToDisplay = null;
                }
            }
        }

		public Panel PageCanvas
        {
            get
            {
                return this.pageCanvas;
            }
        }

        /// <summary>
        /// Created by InitializeUILayers on the first non-null owner. Until then it is null.
        /// </summary>
        public UILayerStack UILayers { get; private set; }

        public CaretTextInputHandler CaretTextInputHandler
        {
            get
            {
                return this.caretTextInputHandler;
            }
        }

        internal HeaderFooterContainer HeaderFooterContainer
        {
            get
            {
                return this.headerFooterContainer;
            }
        }

        internal RectangleF CurrentPageBoundingRectangle
        {
            get
            {
                return this.currentPageBoundingRectangle;
            }
        }

        public Caret Caret
        {
            get
            {
                return this.caretUI;
            }
        }

        #endregion

        protected override void OnLoaded()
        {
            base.OnLoaded();

            // Without an owner or document there is no caret position to compare against.
            if (this.Owner == null || this.Owner.Document == null)
            {
                return;
            }

            this.HideCaretIfNotInCurrentSectionBox();
        }

        private void HeaderPresenter_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // A double-click on the header band enters edit mode only when it is not already
            // active. The handled flag stops further processing of that click.
            if (!this.Owner.IsInHeaderFooterEditMode)
            {
                this.PutInHeaderFooterEditingState(true);
                e.Handled = true;
            }
        }

        private void FooterPresenter_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (!this.Owner.IsInHeaderFooterEditMode)
            {
                this.PutInHeaderFooterEditingState(false);
                e.Handled = true;
            }
        }

        private void DocumentPagePresenter_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Each left press records whether it fell inside the header or footer band, whether or
            // not edit mode is on.
            this.Owner.HeaderFooterUIContext.SetLastClickSource(this.IsClickInsideHeaderOrFooterPresenter(e));
            if (this.Owner.IsInHeaderFooterEditMode)
            {
                // In edit mode, two presses closer than MouseSelectionHandler.CLICK_TIMESPAN leave
                // edit mode. Every press in edit mode is marked handled.
                if (this.CheckMultipleClick())
                {
                    this.Owner.IsInHeaderFooterEditMode = false;
                }
                e.Handled = true;
            }

            // The adorner keeps this press for use in a later drag. The matching release sets it
            // back to null.
            this.UpdateImageAdornerLastMouseEventArgs(e);
        }

        private void DocumentPagePresenter_MouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            bool isInHeader;
            // The out flag separates header from footer, so the context can tell which band was
            // right-clicked.
            bool isInHeaderOrFooter = this.IsClickInsideHeaderOrFooterPresenter(e, out isInHeader);

            this.Owner.HeaderFooterUIContext.SetLastRightClickSource(isInHeaderOrFooter, isInHeader);
        }

        private void DocumentPagePresenter_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            this.UpdateImageAdornerLastMouseEventArgs(null);
        }

        private void Document_PresentationChanged(object sender, EventArgs e)
        {
            // Layout boxes may have been rebuilt, so the cached section box can no longer be
            // trusted.
            this.cachedSectionBoxToDisplay = null;

            CommentsUILayer commentsUILayer = this.UILayers.GetLayerByName(DefaultUILayers.CommentsLayer) as CommentsUILayer;
            if (commentsUILayer != null)
            {
                // The comments layer gets its own notice before the general invalidation.
                commentsUILayer.DoOnPresentationChanged();
            }

            this.InvalidateLayout();
        }

        private void Selection_SelectionChanged(object sender, EventArgs e)
        {
            // A selection change only moves decorations, so arrange is enough and no new measure
            // is needed.
            this.InvalidateArrange();
        }

        private void adornerUI_ImageResized(object sender, ImageResizedEventArgs e)
        {
            // The shared static helper applies the resize through the owner. It then calls back
            // into UpdateEditorLayout so this page re-lays out at once.
            DocumentPresenterBase.ExecuteImageResized(this.Owner, this.UpdateEditorLayout, e);
        }

        private void adornerUI_ImageRotated(object sender, ImageRotatedEventArgs e)
        {
            DocumentPresenterBase.ExecuteImageRotated(this.Owner, this.UpdateEditorLayout, e);
        }

        private void adornerUI_BlockMoved(object sender, BlockMovedEventArgs e)
        {
            DocumentPresenterBase.ExecuteBlockMoved(this.Owner, this.UpdateEditorLayout, e);
        }

        #region Public methods

        public void FocusCaret()
        {
            this.FocusCaret(true);
        }

        public void UpdateCaretSize()
        {
            // Takes the font size and italic flag of the span style at the caret, plus the owner's
            // caret color. The caret is then re-placed because its height may have changed.
            Span spanStyle = this.owner.GetCurrentSpanStyle();
            this.caretUI.SetStyle(spanStyle.CalculateFinalFontSize(),
                spanStyle.FontStyle == FontStyles.Italic,
                this.Owner.CaretColor);
            this.UpdateCaretPosition(this.owner.Document.CaretPosition);
        }

        public void SetMouseSelectionHandler(MouseSelectionHandler mouseSelectionHandler)
        {
            this.mouseSelectionHandler = mouseSelectionHandler;
        }

        public void SetKeyboardSelectionHandler(KeyboardSelectionHandler keyboardSelectionHandler)
        {
            this.keyboardSelectionHandler = keyboardSelectionHandler;
        }

        public bool IsLayerSupported(IUILayer layer)
        {
            // Any layer the builder offers is accepted by this page.
            return true;
        }

        public override bool HitTest(System.Drawing.Point point)
        {
            // A hit on the page itself wins. Otherwise descendants that handle mouse input are
            // tried breadth-first, and the loop stops at the first one that reports a hit.
            bool result = base.HitTest(point);
            foreach (var element in this.GetDescendants(x => x.ShouldHandleMouseInput, TreeTraversalMode.BreadthFirst))
            {
                if (result)
                {
                    return true;
                }

                if (element is UIElement)
                {
                    result |= element.HitTest(point);
                }
            }

            return result;
        }

        /// <returns>The region that must be invalidated by a repaint operation.</returns>
        public override System.Drawing.Rectangle GetInvalidateBounds()
        {
            // Pads the base bounds for the caret. Inflate adds 10 on every side and Offset then
            // shifts left and up by 5, so (100,100,50,20) becomes (85,85,70,40). The rectangle
            // reaches 15 past the left and top edges and 5 past the right and bottom edges.
            float caretOffsetX = 5;

            System.Drawing.Rectangle result = base.GetInvalidateBounds();

            result.Inflate((int)Math.Round(2 * caretOffsetX), (int)Math.Round(2 * caretOffsetX));
            result.Offset(-(int)Math.Round(caretOffsetX), -(int)Math.Round(caretOffsetX));

            return result;
        }

        #endregion

        #region Private methods

        private bool CheckMultipleClick()
        {
            // Always stores the new press time, so three quick presses count as two multiple
            // clicks: the second press and then the third.
            DateTime lastDown = this.lastRegisteredButtonDown;
            this.lastRegisteredButtonDown = DateTime.Now;
            if (this.lastRegisteredButtonDown - lastDown < TimeSpan.FromMilliseconds(MouseSelectionHandler.CLICK_TIMESPAN))
            {
                return true;
            }

            return false;
        }

        private void PutInHeaderFooterEditingState(bool isHeader)
        {
            this.Owner.IsInHeaderFooterEditMode = true;
            // Remembers this page and whether it was the header. UpdateHeaderFooterUI resets the
            // source again once this page shows the overlay.
            this.Owner.HeaderFooterUIContext.SetDoubleClickSource(this, isHeader);
        }

        private bool IsClickInsideHeaderOrFooterPresenter(MouseButtonEventArgs e)
        {
            bool isInHeader;
            return this.IsClickInsideHeaderOrFooterPresenter(e, out isInHeader);
        }

        private bool IsClickInsideHeaderOrFooterPresenter(MouseButtonEventArgs e, out bool isInHeader)
        {
            // Before the container joins a layer, its presenters are not positioned, so no click
            // counts as a header or footer click.
            if (!this.isHeaderFooterContainerAddedToUI)
            {
                isInHeader = false;
                return false;
            }

            // Only the vertical position is tested. A point whose Y lies between 0 and the
            // presenter height, inclusive, counts no matter what its X is. The header is checked
            // before the footer.
            Point point = e.GetPosition(this.headerFooterContainer.HeaderPresenter);
            if (0 <= point.Y && point.Y <= this.headerFooterContainer.HeaderPresenter.GetUIHeight())
            {
                isInHeader = true;
                return true;
            }

            isInHeader = false;
            point = e.GetPosition(this.headerFooterContainer.FooterPresenter);
            if (0 <= point.Y && point.Y <= this.headerFooterContainer.FooterPresenter.GetUIHeight())
            {
                return true;
            }

            return false;
        }

        private void InitializeUILayers(UILayersBuilder builder)
        {
            // The builder fills the new stack through this page's IUILayerContainer contract.
            this.UILayers = new UILayerStack();
            builder.BuildUILayers(this);
        }

        private void SetupUILayers()
        {
            // Empties every layer and returns the old adorner to the pool before new children are
            // added. This keeps reattachment from duplicating elements.
            this.ClearLayers();
            this.InitImageAdorner();
            this.pageCanvas.Children.Clear();
            UIElementsLayer imageAdornerUILayer = this.UILayers.GetLayerByName(DefaultUILayers.AdornerLayer) as UIElementsLayer;
            if (imageAdornerUILayer != null)
            {
                imageAdornerUILayer.AddChild(this.imageAdornerUI);
            }

            UIElementsLayer foregroundUILayer = this.UILayers.GetLayerByName(DefaultUILayers.ForegroundLayer) as UIElementsLayer;
            if (foregroundUILayer != null)
            {
                foregroundUILayer.AddChild(this.caretUI);
            }

            SelectionUILayer selectionLayer = this.UILayers.GetLayerByName(DefaultUILayers.SelectionLayer) as SelectionUILayer;
            if (selectionLayer != null)
            {
                // The adorner handles selection of inline images and floating image blocks, so
                // selecting one shows resize and rotate handles instead of a plain highlight.
                selectionLayer.RegisterInlineSelectionHandler(typeof(ImageInline), this.imageAdornerUI);
                selectionLayer.RegisterInlineSelectionHandler(typeof(FloatingImageBlock), this.imageAdornerUI);
            }

            UIElementsLayer headerFooterUILayer = this.UILayers.GetLayerByName(DefaultUILayers.HeaderFooterLayer) as UIElementsLayer;
            if (headerFooterUILayer != null)
            {
                headerFooterUILayer.AddChild(this.headerFooterContainer);
                this.isHeaderFooterContainerAddedToUI = true;
            }

            UIElementsLayer headerFooterOverlayUILayer = this.UILayers.GetLayerByName(DefaultUILayers.HeaderFooterOverlayLayer) as UIElementsLayer;
            // The overlay is added only alongside a container that is already in the UI, so edit
            // mode never shows an overlay without header and footer presenters.
            if (headerFooterOverlayUILayer != null && this.isHeaderFooterContainerAddedToUI)
            {
                headerFooterOverlayUILayer.AddChild(this.headerFooterEditModeOverlay);
            }

            List<RadElement> children = new List<RadElement>();
            // Layer elements are added in stack order, which sets their drawing order on the
            // canvas.
            foreach (IUILayer layer in this.UILayers)
            {
                children.Add((RadElement)layer.GetLayerUIElement());
            }
            this.pageCanvas.Children.AddRange(children.ToArray());
        }

        private void InitImageAdorner()
        {
            // Any earlier adorner is unhooked and released first, so at most one pooled adorner is
            // tied to this page.
            this.ClearImageAdorner();
            this.imageAdornerUI = this.GetUIProviderRegistry().ObjectPool.CreateObject<ImageAdornerUI>(ObjectPool.PoolId.GeneralPool);
            this.imageAdornerUI.ImageSelectionAdornerSettings = this.owner.ImageSelectionAdornerSettings;
            this.imageAdornerUI.ImageResized += this.adornerUI_ImageResized;
            this.imageAdornerUI.ImageRotated += this.adornerUI_ImageRotated;
            this.imageAdornerUI.BlockMoved += this.adornerUI_BlockMoved;
            // It starts hidden until the selection layer hands it an image.
            this.imageAdornerUI.HideSelection();
        }

        private void ClearImageAdorner()
        {
            if (this.imageAdornerUI != null)
            {
                this.imageAdornerUI.HideSelection();
                // Unsubscribing before release keeps a pooled adorner, when reused elsewhere, from
                // calling back into this page.
                this.imageAdornerUI.ImageResized -= this.adornerUI_ImageResized;
                this.imageAdornerUI.ImageRotated -= this.adornerUI_ImageRotated;
                this.imageAdornerUI.BlockMoved -= this.adornerUI_BlockMoved;
                this.GetUIProviderRegistry().ObjectPool.ReleaseObject(this.imageAdornerUI, ObjectPool.PoolId.GeneralPool);
                this.imageAdornerUI = null;
            }
        }

        private void UpdateImageAdornerLastMouseEventArgs(MouseButtonEventArgs e)
        {
            if (this.imageAdornerUI != null)
            {
                this.imageAdornerUI.LastMouseDownArgs = e;
            }
        }

        private void OnOwnerChanging()
        {
            // With no owner there is no document to detach from. This covers the first assignment.
            if (this.owner == null)
            {
                return;
            }

            this.DoOnDocumentChanging();
        }

        private void OnOwnerChanged()
        {
            if (this.owner == null)
            {
                return;
            }

            if (!this.uiLayersInitialized)
            {
                this.InitializeUILayers(this.owner.UILayersBuilder);
                this.uiLayersInitialized = true;
            }

            // Runs on every non-null owner change, after the one-time layer build.
            this.SetApplicationCommandBindings();
            this.DoOnDocumentChanged();
        }

        private void HideCaretIfNotInCurrentSectionBox()
        {
            if (this.Owner == null)
            {
                return;
            }

            SectionLayoutBox sectionBox = this.GetSectionLayoutBoxToDisplay();
            // The caret belongs to one section box. Pages showing any other section hide it.
            if (sectionBox != this.Owner.Document.CaretPosition.GetCurrentSectionBox())
            {
                this.caretUI.Hide();
            }
        }

        private void UpdateEditorLayout()
        {
            // UpdateLayout after the two invalidations makes the new image size or position take
            // effect before the adorner event returns.
            this.InvalidateMeasure();
            this.InvalidateArrange();
            this.UpdateLayout();
        }

        private void InvalidateLayout()
        {
            this.InvalidateMeasure();
            this.InvalidateArrange();
        }

        private void UpdateCaretPosition(DocumentPosition documentPosition)
        {
            // Works on a copy so that MoveToPrevious below does not move the document's real caret
            // position.
            DocumentPosition newDocumentPosition = new DocumentPosition(documentPosition);
            // if it is on the next page - hide it
            SectionLayoutBox sectionBoxToDisplay = this.GetSectionLayoutBoxToDisplay();

            // When the caret is on this page, it is shown only for an empty selection in an
            // editable, focused owner. On any other page it is hidden and its position is not
            // updated.
            if (sectionBoxToDisplay == newDocumentPosition.GetCurrentSectionBox())
            {
                if (this.owner.Document.Selection.IsEmpty && !owner.IsReadOnly && ((FrameworkElement)this.owner).IsFocused)
                {
                    this.caretUI.Show();
                }
            }
            else
            {
                this.caretUI.Hide();
                return;
            }

            PointF carretPos = newDocumentPosition.Location;
            PointF roundedPoint = carretPos.Round();

            // At offset 0 of a span the caret sits between two inline boxes. Stepping back shows
            // whether the previous box is on the same line. If it is, the caret aligns to that
            // box's baseline; if not, it aligns to the box it stands before.
            if (newDocumentPosition.GetCurrentPositionInSpan() == 0 && newDocumentPosition.GetCurrentInlineBox() != null)
            {
                InlineLayoutBox nextBox = newDocumentPosition.GetCurrentInlineBox();
                ParagraphLineInfo nextCarretPosition = newDocumentPosition.GetCurrentInlineBox().LineInfo;

                newDocumentPosition.MoveToPrevious();

                InlineLayoutBox currentBox = newDocumentPosition.GetCurrentInlineBox();

                if (nextCarretPosition == currentBox.LineInfo)
                {
                    // Top plus baseline offset gives the baseline. Subtracting the caret's own
                    // baseline offset aligns the two, so top 300, baseline 12 and caret offset 10
                    // give Y = 302.
                    roundedPoint.Y = currentBox.ControlBoundingRectangle.Top + currentBox.BaselineOffset - this.caretUI.CaretBaseLineOffset;
                }
                else
                {
                    roundedPoint.Y = nextBox.ControlBoundingRectangle.Top + nextBox.BaselineOffset - this.caretUI.CaretBaseLineOffset;
                }
            }

            this.SetCarretPosition(roundedPoint);
        }

        private void SetCarretPosition(PointF carretPos)
        {
            // Converts document coordinates into page canvas coordinates using the scroll offsets
            // set in the viewport update.
            Canvas.SetLeft(this.caretUI, carretPos.X - this.horizontalScrollOffset);
            Canvas.SetTop(this.caretUI, carretPos.Y - this.verticalScrollOffset);
        }

        private LayoutBox GetElementAtIndex(LayoutElementCollection elementCollection, int index)
        {
            // Walks siblings from the first child. Index 0 returns First, and index 2 takes two
            // GetNextSibling steps. Null comes back as soon as the chain ends early.
            LayoutBox result = elementCollection.First;
            for (int i = 0; i < index; i++)
            {
                result = DocumentStructureCollection.GetNextSibling(result);
                if (result == null)
                {
                    return null;
                }
            }

            return result;
        }


        private SectionLayoutBox GetSectionLayoutBoxToDisplay()
        {
            // A cached box is reused unless the layout flagged it as removed.
            if (this.cachedSectionBoxToDisplay != null && !this.cachedSectionBoxToDisplay.IsRemoved)
            {
                return this.cachedSectionBoxToDisplay;
            }

            // An empty layout leaves the cache null, so callers must expect a null section box.
            if (this.owner.Document.DocumentLayoutBox.ChildLayoutBoxes.First != null)
            {
                //  Traverse in order to find the correct content page.
                LayoutBox movingBox = this.GetElementAtIndex(this.owner.Document.DocumentLayoutBox.ChildLayoutBoxes, this.SectionBoxIndex);
                // The as-cast yields null if the child at that index is not a section box.
                this.cachedSectionBoxToDisplay = movingBox as SectionLayoutBox;
            }

            return this.cachedSectionBoxToDisplay;
        }

        private void UpdateUILayersViewPortSize(RectangleF viewPort)
        {
            SectionLayoutBox layoutBoxToDisplay = this.GetSectionLayoutBoxToDisplay();
            if (layoutBoxToDisplay != null)
            {
				// Pinning the vertical offset to the section top makes every layer draw this
				// section at the page's origin.
				this.verticalScrollOffset = layoutBoxToDisplay.ControlBoundingRectangle.Top;
            }

            // Header and footer are refreshed before the layers, so any layer that reads them sees
            // the current section.
            this.UpdateHeaderFooterUI(layoutBoxToDisplay);

            PointF scrollOffset = new PointF(
                (float)this.horizontalScrollOffset,
				(float)this.verticalScrollOffset);
            UILayerUpdateContext uiLayerUpdateContext = new UILayerUpdateContext(scrollOffset, viewPort, this, layoutBoxToDisplay);
            foreach (IUILayer uiLayer in this.UILayers)
            {
                uiLayer.UpdateViewPort(uiLayerUpdateContext);
            }

            if (layoutBoxToDisplay != null)
            {
                // The clip starts at (0,0) because layers are already shifted by the section top.
                // Only layers that ask for clipping get it.
                Rect clipRectangle = new Rect(new Point(), layoutBoxToDisplay.ControlBoundingRectangle.Size.ToSize());
                IEnumerable<IUILayer> clippedLayers = this.UILayers.Where(l => l.ShouldClip);
                foreach (IUILayer layer in clippedLayers)
                {
                    var uiElement = layer.GetLayerUIElement();
                    uiElement.Clip = new RectangleGeometry() { Rect = clipRectangle };
                }
            }
        }

        private void UpdateUILayersViewPortSizeOnArrange(RectangleF viewPort)
        {
            SectionLayoutBox layoutBoxToDisplay = this.GetSectionLayoutBoxToDisplay();
            if (layoutBoxToDisplay != null)
            {
				this.verticalScrollOffset = layoutBoxToDisplay.ControlBoundingRectangle.Top;
            }

			PointF scrollOffset = new PointF((float)this.horizontalScrollOffset, (float)this.verticalScrollOffset);
            UILayerUpdateContext uiLayerUpdateContext = new UILayerUpdateContext(scrollOffset, viewPort, this, layoutBoxToDisplay);
            // On arrange, only layers that must follow border changes without an invalidation are
            // updated. Measure has already updated every layer.
            IEnumerable<IUILayer> layersRequestingArrangeOnBorderChanged = this.UILayers.Where(l => l.ShouldUpdateWhenNotInvalidated);
            foreach (IUILayer uiLayer in layersRequestingArrangeOnBorderChanged)
            {
                uiLayer.UpdateViewPort(uiLayerUpdateContext);
            }
        }

        private void UpdateHeaderFooterUI(SectionLayoutBox sectionBox)
        {
            // With no container in the UI there is nothing to place, and the overlay was never
            // added.
            if (!this.isHeaderFooterContainerAddedToUI)
            {
                return;
            }

            if (sectionBox == null)
            {
                // Without a section box, the overlay has no page to cover.
                this.headerFooterEditModeOverlay.Visibility = ElementVisibility.Collapsed;
                return;
            }

            this.headerFooterContainer.UpdateUI(sectionBox, true);

            float topMargin = sectionBox.CalculateFinalTopPageMargin();
            float bottomMargin = sectionBox.CalculateFinalBottomPageMargin();

            if (this.Owner.IsInHeaderFooterEditMode)
            {
                this.headerFooterEditModeOverlay.Width
                    = this.currentPageBoundingRectangle.Width;
                this.headerFooterEditModeOverlay.Height
                    = Math.Max(1, sectionBox.DesiredSize.Height - (topMargin + bottomMargin));

                this.UpdateHeaderFooterOverlay(sectionBox);

				Canvas.SetTop(this.headerFooterEditModeOverlay, topMargin);
                this.headerFooterEditModeOverlay.Visibility = ElementVisibility.Visible;
                // The page where the double-click happened clears the source once its overlay is
                // shown.
                if (this.Owner.HeaderFooterUIContext.LastDoubleClickSource == this)
                {
                    this.Owner.HeaderFooterUIContext.ResetDoubleClickSource();
                }
            }
            else
            {
                this.headerFooterEditModeOverlay.Visibility = ElementVisibility.Collapsed;
                // Leaving edit mode forgets which header/footer editor last changed. FocusCaret
                // then no longer defers to it.
                this.Owner.HeaderFooterUIContext.LastChangeSource = null;
            }
        }

        private void UpdateHeaderFooterOverlay(SectionLayoutBox sectionLayoutBox)
        {
            HeaderFooterType headerFooterType = sectionLayoutBox.GetHeaderFooterType();

            string headerText = null;
            string footerText = null;
            string local_header = null;
            string local_footer = null;

            switch (headerFooterType)
            {
                case HeaderFooterType.Default:
                    // With different even and odd headers, the Default type is labelled as the
                    // odd-page header and footer.
                    if (this.Owner.Document.HasDifferentEvenAndOddHeadersFooters)
                    {
                        local_header = LocalizationManager.GetString("Documents_HeadersFooters_OddPageHeaderLabel");
                        local_footer = LocalizationManager.GetString("Documents_HeadersFooters_OddPageFooterLabel");
                    }
                    else
                    {
                        local_footer = LocalizationManager.GetString("Documents_HeadersFooters_DefaultFooterLabel");
                        local_header = LocalizationManager.GetString("Documents_HeadersFooters_DefaultHeaderLabel");
                    }
                    break;
                case HeaderFooterType.First:
                    local_header = LocalizationManager.GetString("Documents_HeadersFooters_FirstPageHeaderLabel");
                    local_footer = LocalizationManager.GetString("Documents_HeadersFooters_FirstPageFooterLabel");
                    break;
                case HeaderFooterType.Even:
                    local_header = LocalizationManager.GetString("Documents_HeadersFooters_EvenPageHeaderLabel");
                    local_footer = LocalizationManager.GetString("Documents_HeadersFooters_EvenPageFooterLabel");
                    break;
                // Other types leave both labels null, so the overlay text is null or holds only
                // the section suffix.
                default:
                    break;
            }

            Section associatedSection = sectionLayoutBox.AssociatedSection;
            SectionCollection sectionCollection = sectionLayoutBox.GetRootDocument().Sections;
            // Having more than one section means First and Last differ. Only then is the section
            // number added to both labels.
            bool isMultipleSections = sectionCollection.First != sectionCollection.Last;

            if (isMultipleSections)
            {
                string local_Section
                   = string.Format(LocalizationManager.GetString("Documents_HeadersFooter_SectionNumber"), associatedSection.Number);
                headerText = string.Format("{0} {1}", local_header, local_Section);
                footerText = string.Format("{0} {1}", local_footer, local_Section);
            }
            else
            {
                headerText = local_header;
                footerText = local_footer;
            }

            this.headerFooterEditModeOverlay.HeaderText = headerText;
            this.headerFooterEditModeOverlay.FooterText = footerText;
            // The first section, at ChildIndex 0, always reports not linked. Later sections ask
            // their own section for the type shown.
            this.headerFooterEditModeOverlay.IsHeaderLinkedToPrevious = associatedSection.ChildIndex > 0 ? associatedSection.IsHeaderLinkedToPrevious(headerFooterType) : false;
            this.headerFooterEditModeOverlay.IsFooterLinkedToPrevious = associatedSection.ChildIndex > 0 ? associatedSection.IsFooterLinkedToPrevious(headerFooterType) : false;
        }

        private void ArrangeUILayers()
        {
            foreach (IUILayer uiLayer in this.UILayers)
            {
                uiLayer.ArrangeChildren();
            }

            // Invalidate follows a full arrange so the page repaints with the new layer content.
            this.Invalidate();
        }

        private void ArrangeUILayersWhenNotInvalidated()
        {
            // Used on the arrange pass, where the other layers are left as placed by the last
            // measure.
            IEnumerable<IUILayer> uiLayersRequestingArrange = this.UILayers.Where(l => l.ShouldUpdateWhenNotInvalidated);
            foreach (IUILayer uiLayer in uiLayersRequestingArrange)
            {
                uiLayer.ArrangeChildren();
            }
        }

        /// <summary>
        /// Updates the content of the proofing errors <see cref="TextDecorationUILayer"/> on
        /// the current <see cref="DocumentPagePresenter"/>.
        /// </summary>
        internal void UpdateProofingTextDecoration()
        {
            ProofingErrorsDecorationUILayer proofingUILayer
                = this.UILayers.GetLayerByName(DefaultUILayers.ProofingErrorsDecoration) as ProofingErrorsDecorationUILayer;
            if (proofingUILayer != null)
            {
                // The layer is refreshed only when the builder included it.
                proofingUILayer.ForceUpdateUIViewPort();
            }
        }

        internal void SetApplicationCommandBindings()
        {
        }

        internal void DoOnDocumentChanging()
        {
            // Unsubscribes from the current owner's document. The owner setter calls this while
            // the old owner is still assigned, so the right document is detached.
            this.Owner.Document.Selection.SelectionChanged -= this.Selection_SelectionChanged;
            this.Owner.Document.PresentationChanged -= this.Document_PresentationChanged;
            this.ClearLayers();
        }

        internal void DoOnDocumentChanged()
        {
            // Subscribing before SetupUILayers means that presentation changes raised while layers
            // are being built still reach this page.
            this.Owner.Document.PresentationChanged += this.Document_PresentationChanged;
            this.Owner.Document.Selection.SelectionChanged += this.Selection_SelectionChanged;
            this.SetupUILayers();
            this.InvalidateLayout();
            this.HideCaretIfNotInCurrentSectionBox();
        }

        internal UIElement GetCaretUI()
        {
            return this.caretUI;
        }

        internal void FocusCaret(bool forceFocus)
        {
            if (!forceFocus)
            {
                // Without forcing, the caret takes focus only when the owner itself has focus. No
                // header/footer editor may hold keyboard focus within, and no note or comment may
                // be selected.
                UIElement ownerElement = this.owner as UIElement;
                if (ownerElement != null)
                {
                    RadObject focused = this.ElementTree.ComponentTreeHandler.Behavior.FocusedElement;
                    if (focused == ownerElement)
                    {
                        if (this.Owner.HeaderFooterUIContext.LastChangeSource == null
                            || !this.Owner.HeaderFooterUIContext.LastChangeSource.IsKeyboardFocusWithin())
                        {
                            if (this.Owner.SelectedNote == null
                                && this.Owner.SelectedComment == null)
                            {
                                forceFocus = true;
                            }
                        }
                    }
                }
            }

            if (forceFocus)
            {
                this.caretUI.Focus();
            }
        }

        internal void ShowCaret()
        {
            SectionLayoutBox sectionBox = this.GetSectionLayoutBoxToDisplay();
            // The caret stays hidden on pages of other sections and during header/footer edit
            // mode.
            if (sectionBox != this.owner.Document.CaretPosition.GetCurrentSectionBox() || this.Owner.IsInHeaderFooterEditMode)
            {
                return;
            }

            if (this.caretUI.IsBlinking)
            {
                // A blinking caret gets its size and position refreshed before showing, so it
                // matches the current text style.
                this.UpdateCaretSize();
            }

            this.caretUI.Show();
        }

        internal void HideCaret()
        {
            this.caretUI.Hide();
        }

        internal bool CaretIsFocused()
        {
            return ElementTree.ComponentTreeHandler.Behavior.FocusedElement == this.caretUI;
        }

        internal void SetCaretBlinking(bool isBlinking)
        {
            this.caretUI.IsBlinking = isBlinking;
        }

        internal void CleanUI()
        {
            this.DoOnDocumentChanging();
        }

        internal void ClearLayers()
        {
            foreach (IUILayer layer in this.UILayers)
            {
                layer.ClearChildren();
            }

            // Besides layer children, the header/footer content is cleaned and the adorner is
            // returned to the pool.
            this.headerFooterContainer.CleanUp();
            this.ClearImageAdorner();
        }

        internal void InvalidatePresenterMeasure()
        {
            this.InvalidateMeasure();

            // The header and footer presenters, and the comments, endnotes and footnotes layers,
            // are refreshed only when the header/footer container is in the UI.
            if (this.isHeaderFooterContainerAddedToUI)
            {
                this.headerFooterContainer.HeaderPresenter.InvalidatePresenterMeasure();
                this.headerFooterContainer.FooterPresenter.InvalidatePresenterMeasure();

                CommentsUILayer commentsUILayer = this.UILayers.GetLayerByName(DefaultUILayers.CommentsLayer) as CommentsUILayer;
                if (commentsUILayer != null)
                {
                    commentsUILayer.DoOnPresentationChanged();
                }

                EndnotesUILayer endnotesUILayer = this.UILayers.GetLayerByName(DefaultUILayers.EndnotesLayer) as EndnotesUILayer;
                if (endnotesUILayer != null)
                {
                    endnotesUILayer.DoOnPresentationChanged();
                }

                FootnotesUILayer footnotesUILayer = this.UILayers.GetLayerByName(DefaultUILayers.FootnotesLayer) as FootnotesUILayer;
                if (footnotesUILayer != null)
                {
                    footnotesUILayer.DoOnPresentationChanged();
                }
            }
        }

        internal void InvalidatePresenterArrange()
        {
            this.InvalidateArrange();

            if (this.isHeaderFooterContainerAddedToUI)
            {
                this.headerFooterContainer.HeaderPresenter.InvalidatePresenterArrange();
                this.headerFooterContainer.FooterPresenter.InvalidatePresenterArrange();
            }
        }

        protected override System.Drawing.SizeF MeasureOverride(System.Drawing.SizeF availableSize)
        {
            // Each measure may rebuild layout boxes, so the section lookup starts fresh.
            this.cachedSectionBoxToDisplay = null;
            switch (this.Owner.Document.LayoutMode)
            {
                // Flow wraps to the available width with unlimited height. FlowNoWrap and Paged
                // measure against the maximum document size. Other modes skip measuring but still
                // arrange.
                case DocumentLayoutMode.Flow:
                    this.Owner.Document.Measure(new SizeF(availableSize.Width, RadDocument.MAX_DOCUMENT_SIZE.Height));
                    break;
                case DocumentLayoutMode.FlowNoWrap:
                case DocumentLayoutMode.Paged:
                    this.Owner.Document.Measure(RadDocument.MAX_DOCUMENT_SIZE);
                    break;
                default:
                    break;
            }

            this.Owner.Document.Arrange(new RectangleF(PointF.Empty, this.Owner.Document.DesiredSize));
            Size documentSize = this.Owner.Document.DesiredSize.ToSize();

            // An unbounded height or width falls back to the document's rounded-up size. For
            // example, an infinite height with a 3168.4 high document becomes 3169.
            if (Double.IsPositiveInfinity(availableSize.Height))
            {
                availableSize.Height = (float)Math.Ceiling(documentSize.Height);
            }

            if (Double.IsPositiveInfinity(availableSize.Width))
            {
                availableSize.Width = (float)Math.Ceiling(documentSize.Width);
            }

            this.currentPageBoundingRectangle.Y = 0;
			this.currentPageBoundingRectangle.Width = availableSize.Width;

            SectionLayoutBox layoutBox = this.GetSectionLayoutBoxToDisplay();

            this.currentPageBoundingRectangle.Height = availableSize.Height;

            if (layoutBox != null)
            {
				// The page rectangle takes the section box's top and size. Without a box it keeps
				// Y 0 and the available size.
				this.currentPageBoundingRectangle.Y = layoutBox.ControlBoundingRectangle.Top;

                this.currentPageBoundingRectangle.Size = layoutBox.ControlBoundingRectangle.Size;
            }

            // The final width comes from the shared print-layout helper, which is given the
            // document, the section box, the current width, the comment pane's minimum width and
            // whether comments are shown.
            float width = DocumentPrintLayoutPresenter.CalculatePageRectangleWidth(
                this.Owner.Document,
                layoutBox,
                this.currentPageBoundingRectangle.Width,
                (float)this.Owner.CommentPaneMinWidth,
                this.Owner.ShowComments);

            this.currentPageBoundingRectangle.Width = width;
            RectangleF visibleViewport = this.ViewportRectangle;
            // The viewport is shifted into document space, then clipped to the page. A viewport of
            // (0,0,800,600) on a page at Y 1200, sized 816x1056, gives (0,1200,800,600).
            visibleViewport.Offset(this.currentPageBoundingRectangle.Location);
            visibleViewport = RectangleF.Intersect(visibleViewport, this.currentPageBoundingRectangle);
            this.UpdateUILayersViewPortSize(visibleViewport);
            this.ArrangeUILayers();

            // The page rectangle's size is the desired size reported for the presenter.
            Size size = this.currentPageBoundingRectangle.Size.ToSize();
            base.MeasureOverride(size);
            return size;
        }

        protected override System.Drawing.SizeF ArrangeOverride(System.Drawing.SizeF finalSize)
        {
            // Repeats the measure-time viewport clipping with the stored page rectangle, so
            // arrange-only layers get the same visible area.
            RectangleF visibleViewport = this.ViewportRectangle;
            visibleViewport.Offset(this.currentPageBoundingRectangle.Location);
            visibleViewport = RectangleF.Intersect(visibleViewport, this.currentPageBoundingRectangle);
            this.UpdateUILayersViewPortSizeOnArrange(visibleViewport);
            this.ArrangeUILayersWhenNotInvalidated();

            System.Drawing.SizeF result = base.ArrangeOverride(finalSize);
            return result;
        }
        #endregion

    }
}
