/*
 * Shows a rich-text document as one continuous, unpaged view on a scaled canvas, and keeps the
 * owner's scroll bars in step with its own scroll offsets. Measure lays out the owner's document
 * at the available width (less any comment pane) in document units, stores the scaled size,
 * updates and arranges every UI layer, and then refreshes the scroll bars. Arrange then refreshes
 * only the layers that ask for it, clips the canvas and places the caret. The layer stack must
 * exist before anything iterates it, so OnOwnerChanged builds it first. A document swap runs
 * DoOnDocumentChanging (unsubscribe, clear) and then DoOnDocumentChanged (subscribe, rebuild
 * layers, lay out, then focus the caret).
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Telerik.WinControls;
    using Telerik.WinForms.Documents;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Notes;
    using Telerik.WinForms.Documents.UI;
    using Telerik.WinForms.Documents.UI.Layers;
    using Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers;

    public class DocumentWebLayoutPresenter : DocumentPresenterBase, IUILayerContainer
    {
        private static readonly string DropPositionMarkerName = "DropPositionMarker";
        /// <summary>
        /// IsLayerSupportedInternal rejects any layer whose Name is in this list, so header/footer,
        /// header/footer overlay and footnote layers are never accepted by this presenter; the
        /// match is by exact string.
        /// </summary>
        private static readonly List<string> UnsupportedLayers = new List<string>
        {
            DefaultUILayers.HeaderFooterLayer,
            DefaultUILayers.HeaderFooterOverlayLayer,
            DefaultUILayers.FootnotesLayer
        };

        /// <summary>
        /// The single caret element. SetupUILayers adds it to the foreground layer, and its focus
        /// state backs IsFocusable and IsFocused.
        /// </summary>
        private Caret caretUI;

        /// <summary>
        /// Added to the adorner layer and registered with the selection layer for ImageInline and
        /// FloatingImageBlock; its resize, rotate and move events end in a synchronous relayout.
        /// </summary>
        private ImageAdornerUI imageAdornerUI;

        /// <summary>
        /// Content of the presenter. It holds one UI element per layer, draws in document units
        /// under a scale transform set in MeasureOverride, and is clipped in ArrangeOverride.
        /// </summary>
        private Canvas editorCanvas;

        private DropPositionMarker dropPositionMarker;

        /// <summary>
        /// Document size plus any comment pane, scaled to pixels and rounded up; recomputed in both
        /// measure and arrange, and zero until the first measure. ScrollableWidth and
        /// ScrollableHeight return it.
        /// </summary>
        private Size presenterDesiredSize;

        private CaretTextInputHandler caretTextInputHandler;

        /// <summary>
        /// Lets OnOwnerChanged build the layer stack only the first time; later rebuilds go through
        /// RecreateUI.
        /// </summary>
        private bool uiLayersInitialized = false;

        /// <summary>
        /// Creates the canvas, caret, input handler and adorner once. The layer stack is not built
        /// here, so UILayers stays null until OnOwnerChanged runs.
        /// </summary>
        public DocumentWebLayoutPresenter()
        {
            this.editorCanvas = new Canvas();
            AutomationProperties.SetAutomationId(this.editorCanvas, "EditorCanvas");
            this.Content = this.editorCanvas;

            this.caretUI = new Caret();
            this.caretTextInputHandler = new CaretTextInputHandler(this, this.caretUI);
            this.imageAdornerUI = new ImageAdornerUI();

            this.imageAdornerUI.ImageResized += this.adornerUI_ImageResized;
            this.imageAdornerUI.ImageRotated += this.adornerUI_ImageRotated;
            this.imageAdornerUI.BlockMoved += this.adornerUI_BlockMoved;

            // Mouse down stores its arguments on the adorner and mouse up clears them, so the
            // adorner holds a press only while the left button is down.
            this.MouseLeftButtonDown += this.DocumentWebLayoutPresenter_MouseLeftButtonDown;
            this.MouseLeftButtonUp += this.DocumentWebLayoutPresenter_MouseLeftButtonUp;

            this.HorizontalAlignment = HorizontalAlignment.Stretch;
            this.VerticalAlignment = VerticalAlignment.Stretch;
            this.HorizontalContentAlignment = HorizontalAlignment.Stretch;
            this.VerticalContentAlignment = VerticalAlignment.Stretch;
            this.editorCanvas.HorizontalAlignment = HorizontalAlignment.Stretch;
            this.editorCanvas.VerticalAlignment = VerticalAlignment.Stretch;

            this.TableAdornerInfo = new TableAdornerInfo();
            Cursor = System.Windows.Forms.Cursors.IBeam;
        }

        public override double ScrollableHeight
        {
            get
            {
                return this.presenterDesiredSize.Height;
            }
        }

        public override double ScrollableWidth
        {
            get
            {
                return this.presenterDesiredSize.Width;
            }
        }

        IDocumentEditorPresenterContainer IUILayerContainer.Owner
        {
            get
            {
                return this.Owner;
            }
        }

        /// <summary>
        /// Focus is delegated to the caret element, not to the presenter, so reading or setting
        /// focusability changes the caret.
        /// </summary>
        public override bool IsFocusable
        {
            get
            {
                return this.caretUI.Focusable;
            }
            set
            {
                this.caretUI.Focusable = value;
            }
        }
        public UILayerStack UILayers { get; private set; }

        public CaretTextInputHandler CaretTextInputHandler
        {
            get
            {
                return this.caretTextInputHandler;
            }
        }

        internal TableAdornerInfo TableAdornerInfo { get; private set; }

        public override bool IsFocused
        {
            get
            {
                return this.caretUI.IsFocused;
            }
        }
        
        public Caret Caret
        {
            get
            {
                return this.caretUI;
            }
        }

        /// <summary>
        /// Invalidating arrange alone is enough here: ArrangeOverride refreshes the layers flagged
        /// ShouldUpdateWhenNotInvalidated and moves the caret.
        /// </summary>
        private void Selection_SelectionChanged(object sender, System.EventArgs e)
        {
            this.InvalidateArrange();
        }

        private void CarretPosition_LocationChanged(object sender, System.EventArgs e)
        {
            this.DoOnCaretLocationChanged();
        }

        /// <summary>
        /// Each adorner handler passes the owner and a callback that runs UpdateEditorLayout, so
        /// the edited image is measured and arranged again at once.
        /// </summary>
        private void adornerUI_ImageResized(object sender, ImageResizedEventArgs e)
        {
            ExecuteImageResized(this.Owner, () => this.UpdateEditorLayout(), e);
        }

        private void adornerUI_ImageRotated(object sender, ImageRotatedEventArgs e)
        {
            ExecuteImageRotated(this.Owner, () => this.UpdateEditorLayout(), e);
        }

        private void adornerUI_BlockMoved(object sender, BlockMovedEventArgs e)
        {
            ExecuteBlockMoved(this.Owner, () => this.UpdateEditorLayout(), e);
        }

        private void DocumentWebLayoutPresenter_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.imageAdornerUI.LastMouseDownArgs = e;
        }

        private void DocumentWebLayoutPresenter_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            this.imageAdornerUI.LastMouseDownArgs = null;
        }

        /// <summary>
        /// The comments layer is refreshed before layout is invalidated, so the next layout pass
        /// places the comments using the new presentation.
        /// </summary>
        private void Document_PresentationChanged(object sender, System.EventArgs e)
        {
            CommentsUILayer layer = this.UILayers.GetLayerByName(DefaultUILayers.CommentsLayer) as CommentsUILayer;

            if (layer != null)
            {
                layer.DoOnPresentationChanged();
            }

            this.InvalidateLayout(false);
        }

        /// <summary>
        /// A layer must pass this presenter's own exclusion list. When the owner's OwnerUIElement
        /// is also a layer container, that container must accept the layer as well. With no owner,
        /// or no such container, only the local list decides.
        /// </summary>
        public bool IsLayerSupported(IUILayer layer)
        {
            if (this.Owner != null)
            {
                IUILayerContainer parentLayerContainer = this.Owner.OwnerUIElement as IUILayerContainer;

                if (parentLayerContainer != null)
                {
                    return IsLayerSupportedInternal(layer) && parentLayerContainer.IsLayerSupported(layer);
                }
            }

            return IsLayerSupportedInternal(layer);
        }

        public override void HandlePageDown()
        {
            // One page equals the canvas height in document units. For example, a 600 px canvas at
            // vertical scale 1.5 gives 400.
            double height = this.editorCanvas.ActualHeight;
            float pageDownOffset = (float)(height / this.ScaleFactor.Height);

            this.CaretPosition.MoveVertically(pageDownOffset);

            // The target is the caret Y plus one page minus the caret height. If
            // UpdateVerticalScroll scrolls, it sets the offset to target − viewHeight +
            // CaretHeight, which reduces to the caret's new Y, so the caret lands at the top of
            // the view (capped by the scroll bar maximum).
            PointF newPosition = this.CaretPosition.Location;
            newPosition.Y += pageDownOffset - this.caretUI.CaretHeight;

            this.UpdateVerticalScroll(newPosition);
        }

        public override void HandlePageUp()
        {
            // Mirror of HandlePageDown, using the same page height in document units.
            double height = this.editorCanvas.ActualHeight;
            float pageUpOffset = (float)(height / this.ScaleFactor.Height);

            this.CaretPosition.MoveVertically(-pageUpOffset);

            // The target is the caret Y minus one page plus the caret height. When this falls
            // above the view, the offset becomes that value (not below 0), so the view's bottom
            // edge meets the caret's bottom.
            PointF newPosition = this.CaretPosition.Location;
            newPosition.Y -= (pageUpOffset - this.caretUI.CaretHeight);

            this.UpdateVerticalScroll(newPosition);
        }

        public override void UpdateProofingTextDecoration()
        {
            // Does nothing when no proofing layer is present.
            ProofingErrorsDecorationUILayer layer = this.UILayers.GetLayerByName(DefaultUILayers.ProofingErrorsDecoration) as ProofingErrorsDecorationUILayer;

            if (layer != null)
            {
                layer.ForceUpdateUIViewPort();
            }
        }

        /// <summary>
        /// Detaches from the outgoing document's caret, selection and presentation events before it
        /// is replaced. Without this, the old document would keep driving this presenter and the
        /// handlers would be attached twice after the next subscribe. The document may be null
        /// here.
        /// </summary>
        public override void DoOnDocumentChanging()
        {
            base.DoOnDocumentChanging();

            if (this.Owner.Document != null)
            {
                this.Owner.Document.CaretPosition.LocationChanged -= this.CarretPosition_LocationChanged;
                this.Owner.Document.Selection.SelectionChanged -= this.Selection_SelectionChanged;
                this.Owner.Document.PresentationChanged -= this.Document_PresentationChanged;
            }

            this.ClearPresenterUI();
        }

        public override void DoOnDocumentChanged()
        {
            // Assumes Owner.Document is set, because the subscriptions below dereference it
            // without a check.
            base.DoOnDocumentChanged();

            this.Owner.Document.CaretPosition.LocationChanged += this.CarretPosition_LocationChanged;
            this.Owner.Document.Selection.SelectionChanged += this.Selection_SelectionChanged;
            this.Owner.Document.PresentationChanged += this.Document_PresentationChanged;

            // SetupUILayers clears the canvas and layers before it re-adds the caret, the adorner
            // and the layer elements.
            this.SetupUILayers();

            this.UpdateEditorLayout();

            // When a dispatcher exists, focusing, blinking and scrolling to the caret are queued
            // until after the current work; Owner and Document are checked again because either
            // may change before the callback runs.
            if (this.Dispatcher != null)
            {
                this.Dispatcher.BeginInvoke(new Action(() =>
                {
                    if (this.Owner != null && this.Owner.Document != null)
                    {
                        this.FocusCaret(false);
                        this.SetCaretBlinking(true);
                        this.DoOnCaretLocationChanged();
                    }
                }));
            }
            else
            {
                if (this.Owner != null && this.Owner.Document != null)
                {
                    this.FocusCaret(false);
                    this.SetCaretBlinking(true);
                    this.DoOnCaretLocationChanged();
                }
            }
        }

        public override void UpdateScrollOffsetFromDocumentPosition(DocumentPosition position)
        {
            Point viewPoint = position.Location.ToPoint();
            // Height used for the scroll target when the position has no inline box or line info.
            float inlineHeight = 16;
            InlineLayoutBox inlineLayoutBox = position.GetCurrentInlineBox();

            if (inlineLayoutBox != null && inlineLayoutBox.LineInfo != null)
            {
                // Use the line height and the offset between the inline baseline and line baseline since we need the caret to 
                // the position where it will be after searching text/moving with keyboard
                inlineHeight = inlineLayoutBox.LineInfo.Height;
                // Example: an inline baseline offset of 12 on a line whose baseline offset is 15
                // moves the point up by 3, to the top of the line.
                viewPoint.Y += inlineLayoutBox.BaselineOffset - inlineLayoutBox.LineInfo.BaselineOffset;
            }

            this.ScrollToPointInView(viewPoint, inlineHeight);
        }

        public override void FocusCaret()
        {
            this.FocusCaret(true);
        }

        public override void UpdateCaretSize()
        {
            this.UpdateCaretStyle();
            this.UpdateCaretPosition(this.CaretPosition);
        }

        public override void ShowCaret()
        {
            this.caretUI.Show();
        }

        public override void HideCaret()
        {
            this.caretUI.Hide();
        }

        public override int GetCurrentPage()
        {
            // Web layout has no pages, so this is always page 1.
            return 1;
        }

        public override DocumentPosition GetDocumentPositionFromViewPoint(Point viewPoint)
        {
            // A new position on the owner's document, placed at the document point of the view
            // point.
            DocumentPosition documentPosition = new DocumentPosition(this.Owner.Document);
            documentPosition.SetPosition(this.GetDocumentPointFromViewPoint(viewPoint).ToPointF());

            return documentPosition;
        }

        public override Point GetDocumentPointFromViewPoint(Point viewPoint)
        {
            // The view point is unscaled first and the offsets added after, because the offsets
            // are in document units. Example: view (300,150) at scale 1.5 with offsets (0,200)
            // becomes (200,100) and then (200,300).
            viewPoint.X /= this.ScaleFactor.Width;
            viewPoint.Y /= this.ScaleFactor.Height;

            viewPoint.X += this.HorizontalScrollOffset;
            viewPoint.Y += this.VerticalScrollOffset;

            return viewPoint;
        }

        public override Point GetViewPointFromDocumentPosition(DocumentPosition position)
        {
            Point viewPoint = position.Location.ToPoint();
            // Inverse of GetDocumentPointFromViewPoint: subtract the offsets in document units,
            // then scale. Example: (200,300) becomes (200,100) and then (300,150).
            viewPoint.X -= this.HorizontalScrollOffset;
            viewPoint.Y -= this.VerticalScrollOffset;

            viewPoint.X *= this.ScaleFactor.Width;
            viewPoint.Y *= this.ScaleFactor.Height;

            return viewPoint;
        }

        public override void RecreateUI()
        {
            // Clearing happens before the stack is replaced, so the old layers lose their
            // children. With no owner, the UI is only cleared.
            this.ClearPresenterUI();

            if (this.Owner != null)
            {
                this.InitializeUILayers(this.Owner.UILayersBuilder);
                this.SetupUILayers();

                this.Owner.UpdateEditorLayout();
            }
        }

        public override void ScrollToNote(Note note)
        {
            // Only endnotes resolve to layout info; any other note, or one not yet laid out,
            // returns here without scrolling.
            NoteLayoutInfo noteInfo = this.GetNoteLayoutInfo(note);
            if (noteInfo == null)
            {
                return;
            }

            RectangleF sectionNoteBoundingRectangle = noteInfo.ContainingSectionBox.ControlBoundingRectangle;

            // The note's point is its section box's location plus the note's offset within that
            // box; the note body's desired height is the height that must fit in view.
            Point viewPoint = sectionNoteBoundingRectangle.Location.ToPoint();
            viewPoint.X += noteInfo.BoundingRectangle.Location.X;
            viewPoint.Y += noteInfo.BoundingRectangle.Location.Y;

            SizeF desiredSize = note.Body.DesiredSize;
            this.ScrollToPointInView(viewPoint, desiredSize.Height);
        }

        protected override void OnOwnerChanged()
        {
            // The stack has to exist before SetupUILayers, ClearPresenterUI or layout iterate it.
            // On this first call Owner must be non-null, because its UILayersBuilder is read
            // without a check.
            if (!this.uiLayersInitialized)
            {
                this.InitializeUILayers(this.Owner.UILayersBuilder);
                this.uiLayersInitialized = true;
            }

            if (this.imageAdornerUI != null && this.Owner != null)
            {
                this.imageAdornerUI.ImageSelectionAdornerSettings = this.Owner.ImageSelectionAdornerSettings;
            }

            base.OnOwnerChanged();
        }

        protected override void SetCaretBlinking(bool isBlinking)
        {
            // The request is ignored while the caret lacks focus, so an unfocused editor never
            // starts blinking.
            if (this.IsFocused)
            {
                this.caretUI.IsBlinking = isBlinking;
            }
        }

        protected override Rect GetCurrentSectionBoundsInViewOverride()
        {
            // Returns an empty Rect when the caret is not inside a section layout box.
            SectionLayoutBox layoutBox = this.Owner.Document.CaretPosition.GetCurrentSectionBox();
            if (layoutBox == null)
            {
                return new Rect();
            }

            RectangleF layoutBoxBounds = layoutBox.ControlBoundingRectangle;
            // Left and top are moved into view coordinates the same way
            // GetViewPointFromDocumentPosition does it.
            Rect result = new Rect(
                (layoutBoxBounds.Left - this.HorizontalScrollOffset) * this.ScaleFactor.Width,
                (layoutBoxBounds.Top - this.VerticalScrollOffset) * this.ScaleFactor.Height,
                layoutBoxBounds.Width,
                layoutBoxBounds.Height);

            return result;
        }

        protected override DropPositionMarker GetDropPositionMarker()
        {
            return this.dropPositionMarker;
        }

        // Gets all available UI layers for this UI element. The method should add layers from the bottom of the list first to the top.
        private void InitializeUILayers(UILayersBuilder builder)
        {
            // A fresh empty stack is set before the builder runs, because the builder receives
            // this presenter and fills its UILayers.
            this.UILayers = new UILayerStack();
            builder.BuildUILayers(this);
        }

        private static bool IsLayerSupportedInternal(IUILayer layer)
        {
            return !UnsupportedLayers.Contains(layer.Name);
        }

        // Gets the UIElements with which this UI element will be updated. The method should add layers from the bottom of the list first to the top.
        private void SetupUILayers()
        {
            // Clearing first keeps repeated calls from adding the adorner or caret twice. Each
            // named layer below is optional and is skipped if it is missing or of another type.
            this.ClearPresenterUI();

            UIElementsLayer adornerLayer = this.UILayers.GetLayerByName(DefaultUILayers.AdornerLayer) as UIElementsLayer;
            if (adornerLayer != null)
            {
                adornerLayer.AddChild(this.imageAdornerUI);
            }

            SelectionUILayer selectionUILayer = this.UILayers.GetLayerByName(DefaultUILayers.SelectionLayer) as SelectionUILayer;
            if (selectionUILayer != null)
            {
                selectionUILayer.RegisterInlineSelectionHandler(typeof(ImageInline), this.imageAdornerUI);
                selectionUILayer.RegisterInlineSelectionHandler(typeof(FloatingImageBlock), this.imageAdornerUI);
            }

            UIElementsLayer foregroundLayer = this.UILayers.GetLayerByName(DefaultUILayers.ForegroundLayer) as UIElementsLayer;
            if (foregroundLayer != null)
            {
                foregroundLayer.AddChild(this.caretUI);
            }

            // Add layers.
            var uiElementStack = new List<RadElement>();

            // Elements are added in stack order, so later layers sit above earlier ones on the
            // canvas. Each layer's element must be a RadElement, or the cast throws.
            foreach (IUILayer layer in this.UILayers)
            {
                uiElementStack.Add((RadElement)layer.GetLayerUIElement());
            }

            this.editorCanvas.Children.AddRange(uiElementStack.ToArray());
            
            // Focus is deferred through the dispatcher when one exists, so it runs after the new
            // layers are in place.
            if (this.Dispatcher != null)
            {
                this.Dispatcher.BeginInvoke(new Action(() => this.FocusCaret(false)));
            }
            else
            {
                this.FocusCaret(false);
            }
        }

        /// <summary>
        /// Iterates UILayers, so it needs the layer stack to exist. It hides any image selection,
        /// empties every layer and then removes all layer elements from the canvas.
        /// </summary>
        private void ClearPresenterUI()
        {
            this.imageAdornerUI.HideSelection();

            foreach (var layer in this.UILayers)
            {
                layer.ClearChildren();
            }

            this.editorCanvas.Children.Clear();
        }

        private SectionLayoutBox GetSectionLayoutBoxToDisplay()
        {
            // Only the document layout box's first child is used; it is cast to a section box. The
            // result is null with no document or no laid-out sections.
            if (this.Owner.Document != null && this.Owner.Document.DocumentLayoutBox.ChildLayoutBoxes.First != null)
            {
                return (SectionLayoutBox)this.Owner.Document.DocumentLayoutBox.ChildLayoutBoxes.First;
            }

            return null;
        }

        private void UpdateUILayersViewPortSize(RectangleF viewPort)
        {
            // The viewport is in document units. Floating blocks are filtered against it, and
            // every layer is updated; nothing happens if the stack is not built yet.
            UILayerUpdateContext updateContext = new UILayerUpdateContext(null, viewPort, this, this.GetSectionLayoutBoxToDisplay());
            updateContext.FilterFloatingBlocksWithViewPort = true;

            if (this.UILayers != null)
            {
                foreach (var layer in this.UILayers)
                {
                    layer.UpdateViewPort(updateContext);
                }
            }
        }

        private void UpdateUILayersViewPortSizeOnArrange(RectangleF viewPort)
        {
            // Arrange-time variant: only layers with ShouldUpdateWhenNotInvalidated get the new
            // viewport. There is no null check, so the stack must already exist.
            UILayerUpdateContext updateContext = new UILayerUpdateContext(null, viewPort, this, this.GetSectionLayoutBoxToDisplay());
            updateContext.FilterFloatingBlocksWithViewPort = true;
            foreach (IUILayer layer in UILayers.Where(l => l.ShouldUpdateWhenNotInvalidated))
                layer.UpdateViewPort(updateContext);
        }

        private void ArrangeUILayers()
        {
            if (this.UILayers != null)
            {
                foreach (var layer in this.UILayers)
                {
                    layer.ArrangeChildren();
                }
            }
        }

        /// <summary>
        /// Arrange-time counterpart of ArrangeUILayers, limited to the same flagged layers.
        /// </summary>
        private void ArrangeUILayersWhenNotInvalidated()
        {
            foreach (IUILayer layer in UILayers.Where(l => l.ShouldUpdateWhenNotInvalidated))
                layer.ArrangeChildren();

        }

        private void DoOnCaretLocationChanged()
        {
            // Nothing happens while a mouse selection drag is in progress, nor before the canvas
            // has a height.
            if (this.MouseSelectionHandler.IsDragging)
            {
                return;
            }

            if (this.editorCanvas.ActualHeight == 0)
            {
                return;
            }

            // A selected note takes precedence over the caret as the scroll target.
            if (this.Owner.SelectedNote != null)
            {
                this.ScrollToNote(this.Owner.SelectedNote);
            }
            else
            {
                this.UpdateScrollOffsetFromDocumentPosition(this.CaretPosition);
            }

            // Then styles, focus (not forced) and caret size and position are refreshed for the
            // new location.
            this.Owner.UpdateCurrentStyles();
            this.FocusCaret(false);
            this.UpdateCaretSize();
            
        }

        private void ScrollToPointInView(Point positionInView, float lineHeight)
        {
            // The view rectangle is in document units: scroll offsets plus the control size
            // divided by the scale.
            Rect viewRect = new Rect(this.HorizontalScrollOffset, this.VerticalScrollOffset, this.ActualWidth / this.ScaleFactor.Width, this.ActualHeight / this.ScaleFactor.Height);
            // The point one line below must also be visible, so a line cut off at the bottom edge
            // still scrolls.
            Point positionBelowLineInView = new Point(positionInView.X, positionInView.Y + lineHeight);

            // If the positionInView is in the view rectangle there is no need to scroll.
            if (viewRect.Contains(positionInView) && viewRect.Contains(positionBelowLineInView))
            {
                return;
            }

            this.VerticalScrollOffset = Math.Max(0, Math.Min(this.VerticalScrollOffset, positionInView.Y));
            this.VerticalScrollOffset = Math.Max(this.VerticalScrollOffset, positionBelowLineInView.Y - viewRect.Height);

            // Horizontal scrolling uses the point itself, with no width added.
            this.HorizontalScrollOffset = Math.Max(0, Math.Min(this.HorizontalScrollOffset, positionInView.X));
            this.HorizontalScrollOffset = Math.Max(this.HorizontalScrollOffset, positionInView.X - viewRect.Width);
            // Both offsets are capped at the scroll bar Maximum − LargeChange + 1. For example,
            // Maximum 1000 and LargeChange 400 give 601.
            this.VerticalScrollOffset = Math.Min(this.VerticalScrollOffset, this.Owner.VerticalScrollBar.Maximum - this.Owner.VerticalScrollBar.LargeChange + 1);
            this.HorizontalScrollOffset = Math.Min(this.HorizontalScrollOffset, this.Owner.HorizontalScrollBar.Maximum - this.Owner.HorizontalScrollBar.LargeChange + 1);

            // Scroll bars take integers, so offsets are rounded away from zero, and infinite
            // offsets are not pushed to them.
            if (!double.IsInfinity(this.VerticalScrollOffset))
            {
                this.Owner.VerticalScrollBar.Value = (int)Math.Round(this.VerticalScrollOffset, MidpointRounding.AwayFromZero);
            }

            if (!double.IsInfinity(this.HorizontalScrollOffset))
            {
                this.Owner.HorizontalScrollBar.Value = (int)Math.Round(this.HorizontalScrollOffset, MidpointRounding.AwayFromZero);
            }

            this.InvalidateLayout(false);
        }

        private bool UpdateVerticalScroll(PointF location)
        {
            // View height in document units, taken from the canvas height.
            double viewHeight = this.editorCanvas.ActualHeight / this.ScaleFactor.Height;

            // Caret above the view: align its top to the view top, not below 0. Caret below the
            // view: align its bottom to the view bottom, capped at the scroll bar Maximum.
            // Otherwise it returns false and changes nothing.
            if (location.Y < this.VerticalScrollOffset)
            {
                this.VerticalScrollOffset = Math.Max(location.Y, 0);
            }
            else if (location.Y + this.caretUI.CaretHeight > this.VerticalScrollOffset + viewHeight)
            {
                this.VerticalScrollOffset = Math.Min(location.Y - viewHeight + this.caretUI.CaretHeight, this.Owner.VerticalScrollBar.Maximum);
            }
            else
            {
                return false;
            }

            this.Owner.VerticalScrollBar.Value = (int)Math.Round(this.VerticalScrollOffset, MidpointRounding.AwayFromZero);

            // update the layout so that the scrolling is visible before setting the new location of the caret.
            this.UpdateEditorLayout();
            return true;
        }

        private void UpdateCaretPosition(DocumentPosition documentPosition)
        {
            // Works on a copy, so MoveToPrevious below does not move the real caret.
            DocumentPosition position = new DocumentPosition(documentPosition);
            PointF carretPos = position.CurrentPositionHandler.Location;
            carretPos = carretPos.Round();

            // At the start of a span the handler's Y is replaced. The code steps back one
            // position: if the previous inline is on the same line, its baseline is used;
            // otherwise the current inline's is used.
            if (position.GetCurrentPositionInSpan() == 0)
            {
                if (position.GetCurrentInlineBox() != null)
                {
                    InlineLayoutBox oldInline = position.GetCurrentInlineBox();
                    ParagraphLineInfo oldLineInfo = oldInline.LineInfo;

                    position.MoveToPrevious();

                    InlineLayoutBox newInline = position.GetCurrentInlineBox();
                    if (oldLineInfo == newInline.LineInfo)
                    {
                        // We are in the end of the same line - change the y of the position so that the caret is on the other side of the baseline
                        carretPos.Y = newInline.ControlBoundingRectangle.Top + newInline.BaselineOffset - this.caretUI.CaretBaseLineOffset;
                    }
                    else
                    {
                        // The caret should be on the first position of this line
                        carretPos.Y = oldInline.ControlBoundingRectangle.Top + oldInline.BaselineOffset - this.caretUI.CaretBaseLineOffset;
                    }
                }
            }

            this.SetCarretPosition(carretPos);
        }

        private void UpdateCaretStyle()
        {
            // The caret's size follows the current span's final font size, it slants for italic,
            // and it uses the owner's caret color.
            this.caretUI.SetStyle(this.Owner.CurrentSpanStyle.CalculateFinalFontSize(), this.Owner.CurrentSpanStyle.FontStyle == FontStyles.Italic, this.Owner.CaretColor);
        }

        private void SetCarretPosition(PointF carretPos)
        {
            // Canvas coordinates are document coordinates minus the scroll offsets; the canvas
            // scale transform turns them into pixels.
            Canvas.SetLeft(this.caretUI, carretPos.X - this.HorizontalScrollOffset);
            Canvas.SetTop(this.caretUI, carretPos.Y - this.VerticalScrollOffset);
        }

        private void UpdateEditorLayout()
        {
            // UpdateLayout makes the invalidated measure and arrange run now, so callers see the
            // new scroll and layout before they continue.
            this.InvalidateMeasure();
            this.InvalidateArrange();
            this.UpdateLayout();
        }

        private NoteLayoutInfo GetNoteLayoutInfo(Note note)
        {
            // Returns null for a null note or one whose range end or range start is missing.
            if (note == null || note.AssociatedRangeEnd == null || note.AssociatedRangeEnd.Start == null)
            {
                return null;
            } 

            EndnoteRangeStart endnoteStart = note.AssociatedRangeEnd.Start as EndnoteRangeStart;
            NoteLayoutInfo info = null;
            // Only endnote ranges are searched: every layout box of every section is checked and
            // the first non-null info is returned; any other note type yields null.
            if (endnoteStart != null)
            {
                info = this.Owner.Document.Sections
                    .SelectMany(section => section.GetAssociatedLayoutBoxes())
                    .Select(sb => ((SectionLayoutBox)sb).GetEndnoteLayoutInfo(endnoteStart))
                    .FirstOrDefault(layoutInfo => layoutInfo != null);
            }

            return info;
        }

        internal void FocusCaret(bool forceFocus)
        {
            // An unforced request is upgraded when keyboard focus is already inside this presenter
            // and no note is selected, so focus stays on the caret while typing.
            if (!forceFocus && this.IsKeyboardFocusWithin() && this.Owner != null && this.Owner.SelectedNote == null)
            {
                forceFocus = true;
            }

            // Even a forced request focuses nothing when there is no owner or the owner is not
            // focusable.
            if (forceFocus && this.Owner != null && this.Owner.IsFocusable)
            {
                this.caretUI.Focus();
            }
        }

        protected override System.Drawing.SizeF MeasureOverride(System.Drawing.SizeF availableSize)
        {
            // The width before this measure is kept so a change can trigger a comments refresh
            // below.
            SizeF originalDocumentSize = this.Owner.Document.DesiredSize;

            float documentWidthAtStart = originalDocumentSize.Width;
            double newAvailableWidth = availableSize.Width;

            // A finite width is converted to document units after removing the scaled comment
            // pane. Example: 1000 px, a pane of 200 and scale 1.25 give (1000 − 250) / 1.25 = 600.
            if (!double.IsPositiveInfinity(availableSize.Width))
            {
                // Remove space for comments.
                double minWidth = 0D; ;
                if (this.Owner.ShowComments)
                {
                    minWidth = this.Owner.CommentPaneMinWidth * this.ScaleFactor.Width;
                }

                newAvailableWidth = (availableSize.Width - minWidth) / this.ScaleFactor.Width;
            }

            // With comments shown, a pane wider than the space would give a negative width, so it
            // is clamped to 0.
            if (this.Owner.ShowComments)
            {
                newAvailableWidth = Math.Max(0, newAvailableWidth);
            }

            // Flow wraps at the available width; FlowNoWrap and Paged are measured at the maximum
            // document size. Other modes are not measured here.
            switch (this.Owner.Document.LayoutMode)
            {
                case DocumentLayoutMode.Flow:
                    this.Owner.Document.Measure(new SizeF((float)newAvailableWidth, RadDocument.MAX_DOCUMENT_SIZE.Height));
                    break;
                case DocumentLayoutMode.FlowNoWrap:
                case DocumentLayoutMode.Paged:
                    this.Owner.Document.Measure(RadDocument.MAX_DOCUMENT_SIZE);
                    break;
            }

            // When the horizontal alignment is stretch - fit the document to the available width.
            // The correct case is when the available width is not infinity 
            // otherwise the table in an empty document will be stretched to fit the infinity width of the presenter viewport
            double availableWidthForDocumentArrange =
                (this.Owner.HorizontalAlignment == HorizontalAlignment.Stretch &&
                 !double.IsInfinity(newAvailableWidth) &&
                 this.Owner.Document.LayoutMode != DocumentLayoutMode.FlowNoWrap)
                    ? newAvailableWidth
                    : this.Owner.Document.DesiredSize.Width;

            // The document is arranged at the chosen width and the maximum document height.
            this.Owner.Document.Arrange(new RectangleF(PointF.Empty, new SizeF((float)availableWidthForDocumentArrange, RadDocument.MAX_DOCUMENT_SIZE.Height)));

            // Despite its name, this size is still in document units; scaling happens when
            // presenterDesiredSize is computed.
            Size scaledDocumentDesiredSize = new Size(availableWidthForDocumentArrange, this.Owner.Document.DesiredSize.Height);

            if (this.Owner.ShowComments)
            {
                // The comments layer is refreshed only when the document width changed during this
                // measure.
                if (documentWidthAtStart != scaledDocumentDesiredSize.Width)
                {
                    CommentsUILayer layer = this.UILayers.GetLayerByName(DefaultUILayers.CommentsLayer) as CommentsUILayer;
                    if (layer != null)
                    {
                        layer.DoOnPresentationChanged();
                    }
                }

                // The comment pane width is added in document units before scaling.
                scaledDocumentDesiredSize.Width += (float)this.Owner.CommentPaneMinWidth;
            }

            // Scaled to pixels and rounded up; ScrollableWidth and ScrollableHeight read this
            // value.
            this.presenterDesiredSize = new Size(Math.Ceiling(scaledDocumentDesiredSize.Width * this.ScaleFactor.Width), Math.Ceiling(scaledDocumentDesiredSize.Height * this.ScaleFactor.Width));

            // The result is capped at the available size; the visible size is then taken back into
            // document units for the viewport and scroll bars.
            Size desiredMeasureResult = new Size(
                Math.Min(availableSize.Width, this.presenterDesiredSize.Width),
                Math.Min(availableSize.Height, this.presenterDesiredSize.Height));

            double desiredVisibleWidth = desiredMeasureResult.Width / this.ScaleFactor.Width;
            double desiredVisibleHeight = desiredMeasureResult.Height / this.ScaleFactor.Height;

            double desiredHeight = scaledDocumentDesiredSize.Height;
            double desiredWidth = scaledDocumentDesiredSize.Width;

            // Offsets past the end of the content, for example after the document shrinks, are
            // pulled back to the content size.
            if (this.HorizontalScrollOffset > desiredWidth)
            {
                this.HorizontalScrollOffset = Math.Max(0, desiredWidth);
            }

            if (this.VerticalScrollOffset > desiredHeight)
            {
                this.VerticalScrollOffset = Math.Max(0, desiredHeight);
            }

            this.UpdateCaretStyle();

            this.editorCanvas.RenderTransform = new ScaleTransform { ScaleX = this.ScaleFactor.Width, ScaleY = this.ScaleFactor.Width };

            // Every layer gets this viewport and is arranged during measure; arrange later repeats
            // this only for the flagged layers.
            RectangleF viewport = new RectangleF((float)this.HorizontalScrollOffset, (float)this.VerticalScrollOffset, (float)desiredVisibleWidth, (float)desiredVisibleHeight);

            this.UpdateUILayersViewPortSize(viewport);
            this.ArrangeUILayers();

            // Old visibilities are kept so a change made by UpdateScrollBar can be detected.
            ElementVisibility oldScrollBarVisibility = this.Owner.VerticalScrollBar.Visibility;

            DocumentPresenterBase.UpdateScrollBar(desiredVisibleHeight, desiredHeight, this.Owner.VerticalScrollBar, this.Owner.VerticalScrollBarVisibility);

            ElementVisibility oldHorizontalScrollBarVisibility = this.Owner.HorizontalScrollBar.Visibility;

            DocumentPresenterBase.UpdateScrollBar(desiredVisibleWidth, desiredWidth, this.Owner.HorizontalScrollBar, this.Owner.HorizontalScrollBarVisibility);

            base.MeasureOverride((System.Drawing.SizeF)desiredMeasureResult);

            // A newly shown or hidden scroll bar changes the space around it, so its parent is
            // remeasured at Send priority. The parent must be a FrameworkElement.
            if (oldScrollBarVisibility != this.Owner.VerticalScrollBar.Visibility)
            {
                this.Dispatcher.BeginInvoke(new Action(() =>
                {
                    if (this.Owner != null)
                    {
                        FrameworkElement scrollBarParent = (FrameworkElement)this.Owner.VerticalScrollBar.Parent;
                        scrollBarParent.InvalidateMeasure();
                    }
                }), DispatcherPriority.Send);
            }

            if (oldHorizontalScrollBarVisibility != this.Owner.HorizontalScrollBar.Visibility)
            {
                this.Dispatcher.BeginInvoke(new Action(() =>
                {
                    if (this.Owner != null)
                    {
                        FrameworkElement scrollBarParent = (FrameworkElement)this.Owner.HorizontalScrollBar.Parent;
                        scrollBarParent.InvalidateMeasure();
                    }
                }), DispatcherPriority.Send);
            }

            return (System.Drawing.SizeF)desiredMeasureResult.ToSizeF();
        }

        protected override System.Drawing.SizeF ArrangeOverride(System.Drawing.SizeF finalSize)
        {
            // The viewport is in document units, from the scroll offsets and the final size
            // divided by each axis scale.
            RectangleF viewPort = new RectangleF(
                (float)this.HorizontalScrollOffset,
                (float)this.VerticalScrollOffset,
                finalSize.Width / (float)this.ScaleFactor.Width,
                finalSize.Height / (float)this.ScaleFactor.Height);

            SizeF documentDesiredSize = this.Owner.Document.DesiredSize;
            Size scaledDocumentDesiredSize = documentDesiredSize.ToSize();

            if (this.Owner.ShowComments)
            {
                scaledDocumentDesiredSize.Width += (float)this.Owner.CommentPaneMinWidth;
            }

            // Recomputed from the document's current size, with each axis scaled by its own factor
            // and rounded up.
            this.presenterDesiredSize = new Size(
                Math.Ceiling(scaledDocumentDesiredSize.Width * this.ScaleFactor.Width),
                Math.Ceiling(scaledDocumentDesiredSize.Height * this.ScaleFactor.Height));

            System.Drawing.SizeF availableSize = finalSize;

            // An infinite final size is replaced by the desired size: Math.Min(infinity, desired)
            // gives desired.
            if (double.IsInfinity(availableSize.Width))
            {
                availableSize.Width = (float)Math.Min(finalSize.Width, this.presenterDesiredSize.Width);
            }

            if (double.IsInfinity(availableSize.Height))
            {
                availableSize.Height = (float)Math.Min(finalSize.Height, this.presenterDesiredSize.Height);
            }

            this.UpdateUILayersViewPortSizeOnArrange(viewPort);

            // The clip is in canvas units, so the available size is divided by the scale. It
            // starts at the origin because the offset is 0.
            double clippingOffset = 0;
            if (this.Owner.DisableClipping)
            {
                this.editorCanvas.ClearValue(UIElement.ClipProperty);
            }
            else
            {
                this.editorCanvas.Clip = new RectangleGeometry { Rect = (System.Drawing.RectangleF)new Rect(-clippingOffset, 0d, (availableSize.Width / this.ScaleFactor.Width) + clippingOffset, (availableSize.Height / this.ScaleFactor.Height) + clippingOffset) };
            }

            this.ArrangeUILayersWhenNotInvalidated();
            
            base.ArrangeOverride(availableSize);

            // The caret is placed after the layers are arranged, using the current scroll offsets.
            this.UpdateCaretPosition(this.CaretPosition);
                        
            // On a finite axis this returns the larger of the available and final sizes; on an
            // infinite axis it returns the desired size.
            return (System.Drawing.SizeF)new Size(
                !double.IsInfinity(finalSize.Width) ? Math.Max(availableSize.Width, finalSize.Width) : availableSize.Width,
                !double.IsInfinity(finalSize.Height) ? Math.Max(availableSize.Height, finalSize.Height) : availableSize.Height
                );
        }
    }
}
