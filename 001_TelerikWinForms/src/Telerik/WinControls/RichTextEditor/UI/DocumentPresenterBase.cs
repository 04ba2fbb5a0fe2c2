/*
 * Base presenter for a rich text editor that turns the owner control's mouse, wheel, scroll bar
 * and scale events into selection handling, scroll offsets and layout updates, while subclasses
 * supply the caret, the coordinate mapping, the page handling and the drop marker. Setting Owner
 * first unhooks the previous owner and its document, then hooks the new owner, sets up its scroll
 * bars, clamps the scale, and through DoOnDocumentChanged resets the offsets and creates fresh
 * mouse and keyboard selection handlers bound to the document's caret events. Each scroll bar
 * change updates the offsets and starts a 10 ms one-shot timer, so a burst of changes costs one
 * layout invalidation. While a mouse drag-selection sits near an edge, a 50 ms timer keeps
 * shifting the offsets and replays the last mouse point so the selection keeps growing. Static
 * helpers apply image resize, image rotation and floating block moves through the document editor
 * unless the owner is read-only.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Commands.Styles;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.RichTextEditor;
using Math = System.Math;
using Rect = Telerik.WinControls.RichTextEditor.UI.Rect;
using Thickness = Telerik.WinControls.RichTextEditor.UI.Thickness;
using Application = System.Windows.Forms.Application;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Base class for all document editor presenter.
    /// This class controls all logic common for all presenters.
    /// </summary>
    public abstract class DocumentPresenterBase : ContentControl, IDocumentEditorPresenter
    {
        #region Fields

        /// <summary>
        /// Backing field for MouseSelectionHandler; go through the property so the SelectionDragged
        /// subscription follows the instance.
        /// </summary>
        private MouseSelectionHandler mouseSelectionHandler;
        /// <summary>
        /// Width in pixels of the band along each edge where a drag selection starts
        /// auto-scrolling, and also the largest scroll step one drag tick may take.
        /// </summary>
        protected internal static readonly double DragMargin = 32;

        /// <summary>
        /// One-shot timer: its tick stops it, so several scroll changes within 10 ms lead to a
        /// single layout invalidation.
        /// </summary>
        DispatcherTimer scrollTimer;
        /// <summary>
        /// Repeats every 50 ms while the pointer is outside the inner drag bounds during a drag
        /// selection.
        /// </summary>
        DispatcherTimer dragTimer;
        RadRichTextBox owner;
        /// <summary>
        /// The last view point mapped through GetDocumentPointFromViewPoint; used to hit-test
        /// hyperlinks when choosing the cursor.
        /// </summary>
        Point lastMousePositionInDocument;
        /// <summary>
        /// Replayed to the selection handler on each drag tick, so the selection extends even when
        /// the mouse itself does not move.
        /// </summary>
        Point lastMousePositionInView;
        /// <summary>
        /// Per-tick change of the scroll offsets during drag auto-scroll; each component stays
        /// within plus or minus DragMargin.
        /// </summary>
        Point dragScrollDirection;
        /// <summary>
        /// Pairs button-up with button-down: a press that began over an embedded UI container
        /// returns before setting the flag, so the matching release is ignored.
        /// </summary>
        bool leftBtnDownPressed = false;
        bool rightBtnDownPressed = false;
        /// <summary>
        /// Distance of the horizontal offset from the right end of the scroll range, recorded on
        /// each horizontal scroll so right-to-left mode can restore the same distance when the
        /// range changes.
        /// </summary>
        int rtlHScrollValue = 0;

        #endregion

        #region Constructor

        public DocumentPresenterBase()
        {
            this.dragScrollDirection = new Point();

            this.NotifyParentOnMouseInput = true;
            // Timers are created once here; Tick handlers decide whether they keep running.
            this.scrollTimer = new DispatcherTimer();
            this.scrollTimer.Interval = TimeSpan.FromMilliseconds(10);
            this.scrollTimer.Tick += new System.EventHandler(this.scrollTimer_Tick);

            this.dragTimer = new DispatcherTimer();
            this.dragTimer.Interval = TimeSpan.FromMilliseconds(50);
            this.dragTimer.Tick += new System.EventHandler(this.dragTimer_Tick);
        }

        #endregion

        #region IDocumentEditorPresenter implementation

        /// <summary>
        /// Gets the maximum vertical offset.
        /// </summary>
        public abstract double ScrollableHeight { get; }

        /// <summary>
        /// Gets the maximum horizontal offset.
        /// </summary>
        public abstract double ScrollableWidth { get; }

        /// <summary>
        /// Gets the visible horizontal offset.
        /// </summary>
        public double HorizontalOffset
        {
            get
            {
                return this.HorizontalScrollOffset;
            }
        }

        /// <summary>
        /// Gets the visible vertical offset.
        /// </summary>
        public double VerticalOffset
        {
            get
            {
                return this.VerticalScrollOffset;
            }
        }

        /// <summary>
        /// Gets the viewport height.
        /// </summary>
        public double ViewportHeight
        {
            get
            {
                // The viewport size is read back from LargeChange, which UpdateScrollBar sets from
                // the viewport (at least 16); with no owner or scroll bar it is 0.
                if (owner != null && owner.VerticalScrollBar != null)
                {
                    return owner.VerticalScrollBar.LargeChange;
                }
                return 0;
            }
        }

        /// <summary>
        /// Gets the viewport width.
        /// </summary>
        public double ViewportWidth
        {
            get
            {
                if (owner != null && owner.HorizontalScrollBar != null)
                {
                    return owner.HorizontalScrollBar.LargeChange;
                }
                return 0;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the presenter has keyboard focus.
        /// </summary>
        public abstract bool IsFocused { get; }

        /// <summary>
        /// Re-creates the user interface.
        /// </summary>
        public abstract void RecreateUI();

        public abstract void ShowCaret();

        public abstract void HideCaret();

        public abstract void FocusCaret();

        public abstract void UpdateCaretSize();

        public abstract DocumentPosition GetDocumentPositionFromViewPoint(Point viewPoint);

        public abstract Point GetDocumentPointFromViewPoint(Point viewPoint);

        public abstract Point GetViewPointFromDocumentPosition(DocumentPosition position);

        public abstract void UpdateProofingTextDecoration();

        public abstract void HandlePageUp();

        public abstract void HandlePageDown();

        public abstract int GetCurrentPage();

        public abstract void ScrollToNote(Note note);

        public abstract void UpdateScrollOffsetFromDocumentPosition(DocumentPosition position);

        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        Rect IDocumentEditorPresenter.GetCurrentSectionBoundsInView()
        {
            return this.GetCurrentSectionBoundsInViewOverride();
        }

        void IDocumentEditorPresenter.UpdateLayout()
        {
            this.UpdateLayout();
        }

        protected abstract DropPositionMarker GetDropPositionMarker();

        protected abstract void SetCaretBlinking(bool isBlinking);

        protected abstract Rect GetCurrentSectionBoundsInViewOverride();

        #endregion

        #region Properties

        protected double VerticalScrollOffset
        {
            get;
            set;
        }

        protected double HorizontalScrollOffset
        {
            get;
            set;
        }

        public Size ScaleFactor
        {
            get;
            private set;
        }

        /// <summary>
        /// Switching instances moves the SelectionDragged subscription from the old handler to the
        /// new one; assigning the same instance does nothing, so the handler is never subscribed
        /// twice.
        /// </summary>
        internal MouseSelectionHandler MouseSelectionHandler
        {
            get
            {
                return this.mouseSelectionHandler;
            }
            set
            {
                if (this.mouseSelectionHandler != value)
                {
                    if (this.mouseSelectionHandler != null)
                    {
                        this.mouseSelectionHandler.SelectionDragged -= new EventHandler<SelectionDragEventArgs>(this.mouseSelectionHandler_SelectionDragged);
                    }
                    this.mouseSelectionHandler = value;
                    if (this.mouseSelectionHandler != null)
                    {
                        this.mouseSelectionHandler.SelectionDragged += new EventHandler<SelectionDragEventArgs>(this.mouseSelectionHandler_SelectionDragged);
                    }
                }
            }
        }

        protected internal KeyboardSelectionHandler KeyboardSelectionHandler
        {
            get;
            set;
        }

        protected DocumentPosition CaretPosition
        {
            get
            {
                // Needs Owner and its Document to be non-null.
                return this.Owner.Document.CaretPosition;
            }
        }

        public RadRichTextBox Owner
        {
            get
            {
                return this.owner;
            }
            set
            {
                // Re-assigning the current owner returns early so events are not hooked twice.
                if (this.owner == value)
                {
                    return;
                }
                // The order matters: OnOwnerChanging must still see the old owner to unhook it,
                // and OnOwnerChanged must see the new one.
                this.OnOwnerChanging();
                this.owner = value;
                this.OnOwnerChanged();
            }
        }

        IDocumentEditorPresenterContainer IDocumentEditorPresenter.Owner
        {
            get { return this.Owner; }
            set { this.Owner = (RadRichTextBox)value; }
        }

        #endregion

        #region Methods

        public virtual void DoOnDocumentChanging()
        {
            // Unhooks caret events from the document that is about to go away; also reached from
            // OnOwnerChanging when the owner is replaced.
            if (this.Owner.Document != null)
            {
                this.Owner.Document.CaretPosition.PositionChanged -= CaretPosition_PositionChanged;
                this.Owner.Document.CaretPosition.PositionChanging -= CaretPosition_PositionChanging;
            }
        }

        public virtual void DoOnDocumentChanged()
        {
            if (this.Owner.Document != null)
            {
                // A new document starts at the top-left; both calls clamp against the current
                // scroll bar ranges.
                this.ScrollToVerticalOffset(0);
                this.ScrollToHorizontalOffset(0);

                // Assigning through the property re-wires SelectionDragged to the new mouse
                // handler and drops it from the old one.
                this.MouseSelectionHandler = new MouseSelectionHandler(this.Owner.Document, this);
                this.KeyboardSelectionHandler = new KeyboardSelectionHandler(this.Owner.Document);

                // Caret events are hooked only after both handlers exist, since the event handlers
                // read them.
                this.Owner.Document.CaretPosition.PositionChanged += CaretPosition_PositionChanged;
                this.Owner.Document.CaretPosition.PositionChanging += CaretPosition_PositionChanging;
            }
        }

        public void ShowDropMarker(DocumentPosition position)
        {
            // Subclasses without a drop marker return null, which makes showing, moving and hiding
            // the marker no-ops.
            DropPositionMarker markerElement = this.GetDropPositionMarker();
            if (markerElement == null)
            {
                return;
            }

            markerElement.Visibility = Telerik.WinControls.ElementVisibility.Visible;
            this.MoveDropMarker(position);
        }

        /// <summary>
        /// this is just a one-time call when the DropPosition has been changed
        /// </summary>
        /// <param name="documentPosition"></param>
        public void MoveDropMarker(DocumentPosition documentPosition)
        {
            // Places the marker at the view point of the position and sizes it from the baseline
            // of the inline box beside it; no layout pass is needed because it only changes margin
            // and height.
            DropPositionMarker markerElement = this.GetDropPositionMarker();
            if (markerElement == null)
            {
                return;
            }
            // no need to store view point for marker and may recalculate its size
            Point viewPoint = GetViewPointFromDocumentPosition(documentPosition);

            // A copy, so MoveToPrevious below leaves the caller's position untouched.
            var tmp = new DocumentPosition(documentPosition);

            double height = 0;

            //two cases here - when the position points at the begining/end of the line and when it id somewhere in the middle
            if (tmp.GetCurrentInlineBox() != null)
            {
                var currentInlineBox = tmp.GetCurrentInlineBox();
                var currentLineInfo = tmp.GetCurrentInlineBox().LineInfo;
                // Stepping back one position finds the box before the drop point; it decides which
                // side the marker measures its height from.
                tmp.MoveToPrevious();
                var box = tmp.GetCurrentInlineBox();

                // Same line: the marker takes the previous box's baseline as its height and moves
                // up by the baseline difference, e.g. previous baseline 14 and current 10 raise Y
                // by 4 and give height 14. At a line start the previous box is on another line, so
                // the current box's baseline is used; with no inline box the height stays 0.
                if (currentLineInfo == box.LineInfo)
                {
                    height = box.BaselineOffset;
                    viewPoint.Y -= box.BaselineOffset - currentInlineBox.BaselineOffset;
                }
                else
                {
                    height = currentInlineBox.BaselineOffset;
                }
            }


            // The margin holds the marker's offset from the presenter's top-left corner.
            markerElement.Margin = new Thickness(viewPoint.X, viewPoint.Y, 0, 0);
            markerElement.Height = height;//only height required to determine the size of the caret

            ElementTree.Control.Invalidate(true); // InvalidateArrange when there is no layout cycle does not update the UI
        }

        /// <summary>
        /// Hides the drop position marker.
        /// </summary>
        public void HideDropMarker()
        {
            DropPositionMarker markerElement = this.GetDropPositionMarker();
            if (markerElement == null)
            {
                return;
            }

            // Collapsed rather than hidden, so the marker takes no space in layout.
            markerElement.Visibility = Telerik.WinControls.ElementVisibility.Collapsed;
        }

        /// <summary>
        /// Invalidates the arrange cycle of the presenter.
        /// </summary>
        public void InvalidatePresenterArrange()
        {
            // Invalidates this element, then lets a subclass invalidate its own parts through the
            // override hook.
            this.InvalidateArrange();
            this.InvalidatePresenterArrangeOverride();
        }

        /// <summary>
        /// Invalidates the measure cycle of the presenter.
        /// </summary>
        public void InvalidatePresenterMeasure()
        {
            // Same pattern as the arrange variant, for the measure pass.
            this.InvalidateMeasure();
            this.InvalidatePresenterMeasureOverride();
        }

        /// <summary>
        /// Scroll content along horizontal axis.
        /// </summary>
        public void ScrollToHorizontalOffset(double offset)
        {
            // NaN is rejected; other values, infinities included, are clamped to the scroll bar
            // range by ChangeHorizontalScrollOffset.
            if (double.IsNaN(offset))
            {
                throw new ArgumentOutOfRangeException("offset");
            }

            this.ChangeHorizontalScrollOffset(offset);
        }

        /// <summary>
        /// Scroll content along Vertical axis.
        /// </summary>
        public void ScrollToVerticalOffset(double offset)
        {
            // NaN is rejected; other values are clamped to the vertical scroll bar range by
            // ChangeVerticalScrollOffset.
            if (double.IsNaN(offset))
            {
                throw new ArgumentOutOfRangeException("offset");
            }

            this.ChangeVerticalScrollOffset(offset);
        }

        #endregion

        #region Helpers/Internal methods/Properties

        public static void UpdateViewBoxValue(Telerik.WinForms.Documents.UI.IDocumentEditorPresenterContainer container)
        {
            // Copies the document's ViewBox onto the container.
            container.ViewBox = container.Document.ViewBox;
        }

        public static bool IsCtrlOrMacPressed
        {
            get
            {
                // Only the Control modifier is tested, whatever the platform name suggests.
                return (Control.ModifierKeys & Keys.Control) == Keys.Control;
            }
        }

        /// <summary>
        /// Update cursor when CTRL key is pressed
        /// </summary>
        public void UpdateCursorOnCtrlKey()
        {
            // This does not apply in Click navigation mode.
            if (this.Owner.HyperlinkNavigationMode == HyperlinkNavigationMode.Click)
            {
                // Click mode is left out here because UpdateCursor itself forces the hand cursor
                // over hyperlinks in that mode.
                return;
            }

            // Hit-tests the layout box under the last document-space mouse point, since this runs
            // on a key press with no mouse event at hand.
            InlineLayoutBox inlineBox = this.Owner.Document.GetLayoutBoxByPosition(this.lastMousePositionInDocument.ToPointF()) as InlineLayoutBox;
            if (inlineBox != null && inlineBox.AssociatedInline.IsInHyperlink)
            {
                HyperlinkUIProviderBase hyperlinkElement = DocumentPresenterBase.GetHyperlinkProvider(inlineBox, ((IDocumentEditorPresenterContainer)this.Owner).GetUIProviderRegistry());

                if (hyperlinkElement != null)
                {
                    // Hand when the current navigation mode fires hyperlink clicks, IBeam
                    // otherwise; UpdateCursor then re-picks the control cursor at the last view
                    // point, rounded to whole pixels.
                    hyperlinkElement.UIElement.Cursor = HyperlinkNavigationModeHelper.ShouldFireHyperlinkClick(this.Owner.HyperlinkNavigationMode) ? System.Windows.Forms.Cursors.Hand : System.Windows.Forms.Cursors.IBeam;
                    this.UpdateCursor(System.Drawing.Point.Round(this.lastMousePositionInView));
                }
            }
        }

        protected virtual void InvalidatePresenterArrangeOverride()
        {
        }

        protected virtual void InvalidatePresenterMeasureOverride()
        {
        }

        protected virtual void OnOwnerChanging()
        {
            // Runs while Owner still holds the old value; with no previous owner there is nothing
            // to unhook.
            if (this.Owner == null)
            {
                return;
            }
            // Removes exactly the handlers OnOwnerChanged adds, including the vertical
            // ScrollParameterChanged that maps to VerticalScrollBar_Scroll, so a replaced owner no
            // longer drives this presenter.
            this.Owner.MouseDown -= new MouseEventHandler(Owner_MouseButtonDown);
            this.Owner.MouseUp -= new MouseEventHandler(Owner_MouseButtonUp);
            this.Owner.MouseMove -= new MouseEventHandler(this.Owner_MouseMove);
            this.Owner.MouseWheel -= new MouseEventHandler(this.Owner_MouseWheel);
            this.Owner.HorizontalScrollBar.ValueChanged -= new EventHandler(this.HorizontalScrollBar_Scroll);
            this.Owner.VerticalScrollBar.ValueChanged -= new EventHandler(this.VerticalScrollBar_Scroll);
            this.Owner.HorizontalScrollBar.ScrollParameterChanged -= new EventHandler(this.HorizontalScrollBar_ScrollParamChanged);
            this.Owner.VerticalScrollBar.ScrollParameterChanged -= new EventHandler(this.VerticalScrollBar_Scroll);
            this.Owner.ScaleFactorChanged -= new EventHandler(this.Owner_ScaleFactorChanged);
            // Also detaches caret events from the old owner's document.
            this.DoOnDocumentChanging();
        }

        protected virtual void OnOwnerChanged()
        {
            if (this.Owner == null)
            {
                return;
            }

            // Wheel, mouse, scroll and scale events of the new owner all route into this presenter
            // from here on.
            this.Owner.MouseDown += new MouseEventHandler(Owner_MouseButtonDown);
            this.Owner.MouseUp += new MouseEventHandler(Owner_MouseButtonUp);
            this.Owner.MouseMove += new MouseEventHandler(this.Owner_MouseMove);
            this.Owner.MouseWheel += new MouseEventHandler(this.Owner_MouseWheel);
            this.Owner.HorizontalScrollBar.ValueChanged += new EventHandler(this.HorizontalScrollBar_Scroll);
            this.Owner.VerticalScrollBar.ValueChanged += new EventHandler(this.VerticalScrollBar_Scroll);
            this.Owner.HorizontalScrollBar.ScrollParameterChanged += new EventHandler(this.HorizontalScrollBar_ScrollParamChanged);
            // The vertical bar reuses its scroll handler for parameter changes, so a new range or
            // viewport re-clamps the vertical offset at once.
            this.Owner.VerticalScrollBar.ScrollParameterChanged += new EventHandler(this.VerticalScrollBar_Scroll);
            this.Owner.ScaleFactorChanged += new EventHandler(this.Owner_ScaleFactorChanged);

            // Starting steps of 16 and 320 pixels; UpdateScrollBar later replaces LargeChange with
            // the real viewport size.
            this.Owner.HorizontalScrollBar.SmallChange = 16;
            this.Owner.HorizontalScrollBar.LargeChange = 320;

            this.Owner.VerticalScrollBar.SmallChange = 16;
            this.Owner.VerticalScrollBar.LargeChange = 320;

            // The owner's scale is clamped before it is stored, so ScaleFactor stays within the
            // allowed range.
            this.ScaleFactor = this.GetValidScaleFactor(this.Owner.ScaleFactor.Width, this.Owner.ScaleFactor.Height);
            this.IsFocusable = this.Owner.IsFocusable;

            this.UpdateCurrentVisiblePage(this.GetCurrentPage());

            // Runs last, after scroll bars and scale are set up, so resetting offsets and creating
            // selection handlers see the configured owner.
            this.DoOnDocumentChanged();
        }

        protected Size GetValidScaleFactor(double width, double height)
        {
            // Clamps each axis on its own: below MinScaleFactor it is raised to it, above
            // MaxScaleFactor it is lowered to it, and values in range pass unchanged.
            return new Size(
                Math.Min(Math.Max(RadRichTextBox.MinScaleFactor, width), RadRichTextBox.MaxScaleFactor),
                Math.Min(Math.Max(RadRichTextBox.MinScaleFactor, height), RadRichTextBox.MaxScaleFactor));
        }

        protected bool IsNavigationKey(Keys key)
        {
            // Next and Prior are the Page Down and Page Up keys. A value carrying modifier flags,
            // such as Shift plus Left, matches no case and returns false.
            switch (key)
            {
                case (Keys.Right):
                case (Keys.Left):
                case (Keys.Up):
                case (Keys.Down):
                case (Keys.Home):
                case (Keys.End):
                case (Keys.Next):
                case (Keys.Prior):
                    return true;
            }

            return false;
        }

        protected void InvalidateLayout(bool recursive = false)
        {
            // Only marks measure and arrange as dirty; the work happens in the next layout pass.
            this.InvalidateMeasure(recursive);
            this.InvalidateArrange(recursive);
        }

        protected void InvalidateAndUpdateLayout(bool recursive = false)
        {
            // Unlike InvalidateLayout, this runs the layout at once and then repaints the host
            // control, so new offsets or scale show without waiting for a layout cycle.
            this.InvalidateMeasure(recursive);
            this.InvalidateArrange(recursive);
            this.UpdateLayout();

            if (this.ElementTree != null && this.ElementTree.Control != null)
            {
                this.ElementTree.Control.Invalidate();
            }
        }

        protected static void UpdateScrollBar(double viewportSize, double max, RadScrollBarElement scrollBar, ScrollBarVisibility suggestedVisibility)
        {
            // LargeChange is the viewport truncated to whole pixels and at least 16; e.g. a
            // viewport of 500.7 gives 500 and one of 10 gives 16.
            scrollBar.LargeChange = Math.Max(16, (int)viewportSize);

            // A non-positive content extent leaves a Maximum of 0, so nothing can scroll.
            if (max > 0)
            {
                scrollBar.Maximum = (int)max;
            }
            else
            {
                scrollBar.Maximum = 0;
            }

            if (suggestedVisibility == ScrollBarVisibility.Disabled || suggestedVisibility == ScrollBarVisibility.Hidden)
            {
                scrollBar.Visibility = ElementVisibility.Collapsed;
            }
            else if (suggestedVisibility == ScrollBarVisibility.Visible)
            {
                scrollBar.Visibility = ElementVisibility.Visible;
            }
            else
            {
                // Automatic visibility: the bar shows only when the extent exceeds the page, e.g.
                // max 1200 with LargeChange 500 is visible, max 400 is collapsed.
                scrollBar.Visibility = max > scrollBar.LargeChange ? ElementVisibility.Visible : ElementVisibility.Collapsed;
            }
        }

        /// <summary>
        /// Forwards the page number to the owner through the container interface, so Owner must be
        /// set.
        /// </summary>
        protected void UpdateCurrentVisiblePage(int newValue)
        {
            ((IDocumentEditorPresenterContainer)this.Owner).UpdateCurrentVisiblePage(newValue);
        }

        private void CaretPosition_PositionChanging(object sender, EventArgs e)
        {
            // The Shift state tells the keyboard handler whether the coming caret move extends the
            // selection; skipped when selection is disabled on the owner.
            if (this.KeyboardSelectionHandler != null && this.owner.IsSelectionEnabled)
            {
                this.KeyboardSelectionHandler.HandleDocumentCaretPositionChanging((Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift);
            }
        }

        private void CaretPosition_PositionChanged(object sender, EventArgs e)
        {
            // Captured before the mouse handler processes the change, so the keyboard handler sees
            // whether the caret moved during a drag or click selection.
            bool keyboardClearSelection = false;
            if (this.MouseSelectionHandler != null)
            {
                keyboardClearSelection = this.MouseSelectionHandler.IsDragging || this.MouseSelectionHandler.IsClickSelecting;
                this.MouseSelectionHandler.HandleDocumentCaretPositionChanged((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control, (Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift);
            }

            if (this.KeyboardSelectionHandler != null && this.owner.IsSelectionEnabled)
            {
                this.KeyboardSelectionHandler.HandleDocumentCaretPositionChanged(keyboardClearSelection, (Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift);
            }
            // Each caret move re-reports the visible page and repaints.
            this.UpdateCurrentVisiblePage(this.GetCurrentPage());
            this.Invalidate();
        }

        private void scrollTimer_Tick(object sender, EventArgs e)
        {
            // Stopping first makes the timer one-shot; the next scroll event starts it again.
            this.scrollTimer.Stop();
            this.InvalidateLayout(false);
        }

        private void dragTimer_Tick(object sender, EventArgs e)
        {
            // The drag timer stops itself once dragging ends or the handler is gone.
            if (this.MouseSelectionHandler == null || !this.MouseSelectionHandler.IsDragging)
            {
                this.dragTimer.Stop();
            }
            else
            {
                // Each tick shifts both offsets by the drag direction (clamped to the scroll
                // ranges), then replays the last view point so the selection extends into the
                // newly revealed content.
                this.ChangeVerticalScrollOffset(this.VerticalScrollOffset + dragScrollDirection.Y);
                this.ChangeHorizontalScrollOffset(this.HorizontalScrollOffset + dragScrollDirection.X);
                this.MouseSelectionHandler.RegisterDocumentMouseMove(lastMousePositionInView, SourceType.Mouse);
            }
            // Layout is updated immediately on every tick, including the final one that stops the
            // timer.
            this.InvalidateAndUpdateLayout(false);
        }

        private void ChangeVerticalScrollOffset(double newValue)
        {
            // Without an owner there is no scroll bar to clamp against, so the offset is left as
            // it is.
            if (this.Owner != null)
            {
                this.VerticalScrollOffset = newValue;
                // Clamps to the bar's range before pushing the truncated value to it, e.g. with
                // Minimum 0 and Maximum 1000 a request of 1200 becomes 1000 and -5 becomes 0. The
                // bar's ValueChanged handler may then narrow the offset further.
                this.VerticalScrollOffset = Math.Min(this.VerticalScrollOffset, this.Owner.VerticalScrollBar.Maximum);
                this.VerticalScrollOffset = Math.Max(this.VerticalScrollOffset, this.Owner.VerticalScrollBar.Minimum);

                this.Owner.VerticalScrollBar.Value = (int)this.VerticalScrollOffset;
            }
        }

        /// <summary>
        /// Same clamping as the vertical case, applied to the horizontal bar.
        /// </summary>
        private void ChangeHorizontalScrollOffset(double newValue)
        {
            if (this.Owner != null)
            {
                this.HorizontalScrollOffset = newValue;
                this.HorizontalScrollOffset = Math.Min(this.HorizontalScrollOffset, this.Owner.HorizontalScrollBar.Maximum);
                this.HorizontalScrollOffset = Math.Max(this.HorizontalScrollOffset, this.Owner.HorizontalScrollBar.Minimum);

                this.Owner.HorizontalScrollBar.Value = (int)this.HorizontalScrollOffset;
            }
        }

        private void VerticalScrollBar_Scroll(object sender, EventArgs e)
        {
            RadScrollBarElement scrollBar = sender as RadScrollBarElement;
            // The offset is capped at Maximum - LargeChange + 1, the last value at which a full
            // page still fits; e.g. Maximum 1000 and LargeChange 320 cap it at 681, and a page
            // larger than the range caps it at 0.
            this.VerticalScrollOffset = Math.Min(scrollBar.Value, Math.Max(0, scrollBar.Maximum - scrollBar.LargeChange + 1));
            // Starting the one-shot timer instead of invalidating here merges rapid changes into
            // one layout pass.
            if (!this.scrollTimer.IsEnabled)
            {
                this.scrollTimer.Start();
            }
        }

        private void HorizontalScrollBar_Scroll(object sender, EventArgs e)
        {
            RadScrollBarElement scrollBar = sender as RadScrollBarElement;
            this.HorizontalScrollOffset = Math.Min(scrollBar.Value, Math.Max(0, scrollBar.Maximum - scrollBar.LargeChange + 1));
            // Records the distance from the right end, e.g. Maximum 1000, LargeChange 320 and
            // offset 100 give 581.
            rtlHScrollValue = scrollBar.Maximum - scrollBar.LargeChange + 1 - (int)this.HorizontalScrollOffset;
            if (!this.scrollTimer.IsEnabled)
            {
                this.scrollTimer.Start();
            }
        }

        private void HorizontalScrollBar_ScrollParamChanged(object sender, EventArgs e)
        {
            if (this.Owner == null)
            {
                return;
            }

            RadScrollBarElement scrollBar = sender as RadScrollBarElement;
            // Left-to-right layouts just re-clamp the offset as for a value change.
            if (!this.Owner.RightToLeft)
            {
                this.HorizontalScrollBar_Scroll(sender, e);
            }
            else
            {
                // update the value if the scroll is Visible and there's no scroll event
                // usually process when the Caret is moving
                if (scrollBar.Visibility == ElementVisibility.Visible)
                {
                    // Right-to-left keeps the same distance from the right end when the range
                    // changes, e.g. Maximum grown to 1200 with LargeChange 320 and a stored 581
                    // gives Value 300; a negative result becomes 0.
                    scrollBar.Value = Math.Max(0, scrollBar.Maximum - scrollBar.LargeChange + 1 - rtlHScrollValue);
                }
            }
        }

        private void Owner_ScaleFactorChanged(object sender, EventArgs e)
        {
            // The owner's value is clamped first, so an out-of-range owner scale maps to the same
            // stored value as the nearest limit.
            Size scaleFactor = this.GetValidScaleFactor(this.Owner.ScaleFactor.Width, this.Owner.ScaleFactor.Height);

            // Relayout happens only when the clamped scale really differs, and then recursively
            // because every child depends on it.
            if (this.ScaleFactor != scaleFactor)
            {
                this.ScaleFactor = scaleFactor;
                this.InvalidateAndUpdateLayout(true);
            }
        }

        void Owner_MouseWheel(object sender, MouseEventArgs e)
        {
            // Wheel events over an embedded UI container belong to that element and are left
            // alone.
            RadElement element = this.owner.ElementTree.GetElementAtPoint(e.Location);
            if (element != null && element.FindAncestor<RadElementUIContainer>() != null)
            {
                return;
            }
            this.Owner.MiniToolBarManager.RegisterMouseWheel();

            // A disabled vertical scroll bar turns off both wheel scrolling and Ctrl+wheel zoom.
            if (this.Owner.VerticalScrollBarVisibility == ScrollBarVisibility.Disabled)
            {
                return;
            }

            if (IsCtrlOrMacPressed)
            {
                if (this.Owner.AllowScaling)
                {
                    // One standard notch of 120 changes each scale axis by 0.4, before clamping.
                    double delta = e.Delta / 300.0;
                    this.Owner.ScaleFactor = this.GetValidScaleFactor(this.ScaleFactor.Width + delta, this.ScaleFactor.Height + delta);
                }
                // Ctrl+wheel never scrolls, even when scaling is not allowed.
                return;
            }
            else if (this.VerticalScrollOffset > e.Delta)
            {
                // Wheel down has a negative Delta, so it scrolls down. The result is capped at the
                // last full page, e.g. Maximum 1000, LargeChange 320, Value 650 and Delta -120:
                // 770 exceeds 681, so the step shrinks to 31.
                double scrollValue = -e.Delta;
                if (this.Owner.VerticalScrollBar.Value + scrollValue > (this.Owner.VerticalScrollBar.Maximum - this.Owner.VerticalScrollBar.LargeChange + 1))
                {
                    scrollValue = this.Owner.VerticalScrollBar.Maximum - this.Owner.VerticalScrollBar.LargeChange + 1 - this.Owner.VerticalScrollBar.Value;
                }
                else
                {
                    ((MouseButtonEventArgs)e).Handled = true;
                }

                this.Owner.VerticalScrollBar.Value += (int)scrollValue;
            }
            else
            {
                // Scrolling up from within one wheel step of the top snaps straight to 0 and sets
                // the offset directly.
                this.Owner.VerticalScrollBar.Value = 0;
                this.VerticalScrollOffset = 0;
            }

            // Only marks layout as dirty; the offset itself is updated through the scroll bar's
            // ValueChanged handler.
            this.InvalidateLayout(false);
        }

        void Owner_MouseButtonDown(object sender, MouseEventArgs e)
        {

            // Stays null when the element under the pointer is not a UIElement; the selection
            // handler then receives no source element.
            UIElement originalSource = null;
            if (this.Owner.ElementTree != null)
            {
                RadElement element = this.owner.ElementTree.GetElementAtPoint(e.Location);
                // Presses over embedded containers return before the button flags are set, so
                // their release is ignored too.
                if (element != null && element.FindAncestor<RadElementUIContainer>() != null)
                {
                    return;
                }
                originalSource = element as UIElement;
            }
            if (e.Button == MouseButtons.Left)
            {
                this.leftBtnDownPressed = true;
                this.Owner.MiniToolBarManager.RegisterMouseLeftButtonDown();
                // The position is relative to the owner control, i.e. a view point before scroll
                // offsets are applied.
                Point p = e.GetPosition(this.Owner);
                this.HandleMouseLeftButtonDownOnPosition(p, originalSource);
            }
            else if (e.Button == MouseButtons.Right)
            {
                // The right button needs a document because the following release looks up
                // positions in it.
                if (this.Owner == null || this.Owner.Document == null)
                {
                    return;
                }
                this.rightBtnDownPressed = true;

                this.HandleMouseRightBtnDownOnPosition(originalSource);
            }
        }

        void Owner_MouseButtonUp(object sender, MouseEventArgs e)
        {
            RadElement element = this.owner.ElementTree.GetElementAtPoint(e.Location);
            if (element != null && element.FindAncestor<RadElementUIContainer>() != null)
            {
                return;
            }
            if (e.Button == MouseButtons.Left)
            {
                // A release without a recorded press here, e.g. one that started over an embedded
                // container, is dropped.
                if (!leftBtnDownPressed)
                {
                    return;
                }
                this.leftBtnDownPressed = false;
                if (this.MouseSelectionHandler != null)
                {
                    Point p = e.GetPosition(this.Owner);
                    this.HandleMouseLeftButtonUpOnPosition(p);
                }
            }
            else if (e.Button == MouseButtons.Right)
            {
                if (this.Owner == null || this.Owner.Document == null)
                {
                    return;
                }
                // Same pairing rule as the left button, so the context menu opens only for a press
                // that began in the document.
                if (!this.rightBtnDownPressed)
                {
                    return;
                }
                this.rightBtnDownPressed = false;
                Point clickPosition = e.GetPosition(this.Owner);
                this.HandleMouseRightButtonUpOnPosition(clickPosition);
            }
        }

        void UpdateCursor(System.Drawing.Point point)
        {
            // In Click navigation mode a hyperlink under the last document point always gets the
            // hand cursor, whatever the child elements say.
            if (this.Owner.HyperlinkNavigationMode == HyperlinkNavigationMode.Click)
            {
                InlineLayoutBox inlineBox = this.Owner.Document.GetLayoutBoxByPosition(this.lastMousePositionInDocument.ToPointF()) as InlineLayoutBox;
                if (inlineBox != null && inlineBox.AssociatedInline.IsInHyperlink)
                {
                    this.ElementTree.Control.Cursor = System.Windows.Forms.Cursors.Hand;
                    return;
                }
            }

            FrameworkElement pointerCursorOwner = null;

            // Visits descendants breadth-first, so deeper elements come later and can replace an
            // earlier pick.
            IList<RadElement> children = System.Linq.Enumerable.ToList(this.GetDescendants(x => x is FrameworkElement, TreeTraversalMode.BreadthFirst));
            foreach (FrameworkElement current in children)
            {
                if (current.Visibility != ElementVisibility.Visible)
                {
                    continue;
                }

                if (current.Cursor == null)
                {
                    continue;
                }

                if (!current.HitTest(point))
                {
                    continue;
                }

                // An element that does not handle mouse input wins only if nothing picked so far
                // handles input; an element that handles input always replaces the pick. The last
                // qualifying element of the same kind wins.
                if (!current.ShouldHandleMouseInput && (pointerCursorOwner == null || !pointerCursorOwner.ShouldHandleMouseInput))
                {
                    pointerCursorOwner = current;
                }
                else if (current.ShouldHandleMouseInput)
                {
                    pointerCursorOwner = current;
                }
            }

            if (this.ElementTree != null)
            {
                // With no element hit, the control falls back to the default cursor.
                this.ElementTree.Control.Cursor = pointerCursorOwner == null ? System.Windows.Forms.Cursors.Default : pointerCursorOwner.Cursor;
            }
        }

        void HandleMouseLeftButtonDownOnPosition(Point position, UIElement originalSource = null, SourceType source = SourceType.Mouse)
        {
            // The view point is shifted by the scroll offsets into document space only for the
            // layout box lookup; the selection handler below gets the unshifted view point.
            Point point = new Point(position.X + this.HorizontalScrollOffset, position.Y + this.VerticalScrollOffset);
            LayoutBox box = this.Owner.Document.GetLayoutBoxByPosition(point.ToPointF());
            if (box != null)
            {
                this.Owner.OnSelectedLayoutBoxChanged(box);
            }

            // Focus is taken before the selection handler registers the press, and the caret is
            // focused afterwards.
            this.Focus();

            if (this.MouseSelectionHandler != null)
            {
                this.MouseSelectionHandler.RegisterDocumentMouseDown((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control,
                    (Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift, position, originalSource, source);
            }

            this.FocusCaret();
        }

        void HandleMouseLeftButtonUpOnPosition(Point position, SourceType source = SourceType.Mouse)
        {
            if (this.MouseSelectionHandler != null)
            {
                // Read before RegisterDocumentMouseUp so it reflects the state during the gesture;
                // Shift counts as selecting, and non-mouse sources never show the mini toolbar.
                bool wasClickSelecting = source == SourceType.Mouse ? this.MouseSelectionHandler.IsDragging || this.MouseSelectionHandler.IsClickSelecting || ((Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift) : false;
                this.MouseSelectionHandler.RegisterDocumentMouseUp(source);

                if (wasClickSelecting)
                {
                    // The mini toolbar is told to show its context menu when Shift or Ctrl was
                    // held on release.
                    bool showContextMenu = ((Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift) || ((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control);
                    this.Owner.MiniToolBarManager.RegisterMouseLeftButtonUp(position, showContextMenu);
                }
            }
        }

        void HandleMouseRightBtnDownOnPosition(UIElement orignalSource = null)
        {
            // Reached only after Owner_MouseButtonDown has checked that a document exists.
            this.MouseSelectionHandler.RegisterDocumentMouseRightButtonDown(orignalSource, SourceType.Mouse);
            this.Owner.MiniToolBarManager.RegisterMouseRightButtonDown();
        }

        void HandleMouseRightButtonUpOnPosition(Point clickPosition)
        {
            if (this.Owner == null || this.Owner.Document == null)
            {
                return;
            }

            DocumentPosition position = this.GetDocumentPositionFromViewPoint(clickPosition);
            // Inside the selection a fresh position is used so the caret and selection stay put;
            // outside it the caret itself is moved below, which fires the caret position events.
            DocumentPosition clickPositionInSelection = this.Owner.Document.Selection.ContainsPosition(position) ? new DocumentPosition(owner.Document) : this.CaretPosition;

            // During a click selection the position is left where it was.
            if (this.MouseSelectionHandler != null && !this.MouseSelectionHandler.IsClickSelecting)
            {
                clickPositionInSelection.SetPosition(this.GetDocumentPointFromViewPoint(clickPosition).ToPointF());
            }
            // The control's context menu takes priority; the mini toolbar is the fallback.
            if (this.Owner.IsContextMenuEnabled && this.Owner.ContextMenu != null)
            {
                this.Owner.ShowContextMenuAtDocumentPosition(clickPosition, clickPositionInSelection);
            }
            else
            {
                this.Owner.MiniToolBarManager.ShowRelativeTo(clickPosition);
            }
        }

        void HandleMouseMoveOnPosition(Point position, SourceType source = SourceType.Mouse)
        {
            this.lastMousePositionInView = position;
            // Both mouse positions are stored for later use by the drag timer and cursor updates.
            this.lastMousePositionInDocument = this.GetDocumentPointFromViewPoint(this.lastMousePositionInView);

            if (this.MouseSelectionHandler != null)
            {
                this.MouseSelectionHandler.RegisterDocumentMouseMove(this.lastMousePositionInView, source);
                // Auto-scroll needs room for an inner rectangle, i.e. the presenter must be wider
                // and taller than 2 * DragMargin (64 pixels).
                if (this.MouseSelectionHandler.IsDragging &&
                    this.ActualWidth > 2 * DragMargin && this.ActualHeight > 2 * DragMargin)
                {
                    // The inner rectangle is the presenter inset by DragMargin on each side; the
                    // pointer leaving it starts auto-scroll.
                    Rect dragBounds = new Rect(DragMargin, DragMargin, this.ActualWidth - (2 * DragMargin), this.ActualHeight - (2 * DragMargin));
                    if (!dragBounds.Contains(this.lastMousePositionInView))
                    {
                        if (lastMousePositionInView.Y < dragBounds.Top)
                        {
                            // The step grows with the distance past the edge and is capped at
                            // DragMargin, e.g. height 400 gives Bottom 368: Y 380 scrolls 12 per
                            // tick, Y 450 scrolls 32; Y 10 at the top gives -22.
                            dragScrollDirection.Y = Math.Max(lastMousePositionInView.Y - dragBounds.Top, -DragMargin);
                        }
                        else if (lastMousePositionInView.Y > dragBounds.Bottom)
                        {
                            dragScrollDirection.Y = Math.Min(lastMousePositionInView.Y - dragBounds.Bottom, DragMargin);
                        }
                        else
                        {
                            dragScrollDirection.Y = 0;
                        }
                        if (lastMousePositionInView.X < dragBounds.Left)
                        {
                            this.dragScrollDirection.X = Math.Max(lastMousePositionInView.X - dragBounds.Left, -DragMargin);
                        }
                        else if (lastMousePositionInView.X > dragBounds.Right)
                        {
                            this.dragScrollDirection.X = Math.Min(lastMousePositionInView.X - dragBounds.Right, DragMargin);
                        }
                        else
                        {
                            dragScrollDirection.X = 0;
                        }
                        if (!this.dragTimer.IsEnabled)
                        {
                            this.dragTimer.Start();
                        }
                    }
                    else
                    {
                        // Back inside the inner rectangle, auto-scroll stops while the drag goes
                        // on.
                        this.dragTimer.Stop();
                    }
                }
            }
        }

        private void mouseSelectionHandler_SelectionDragged(object sender, SelectionDragEventArgs e)
        {
            // Ctrl on drop copies the dragged selection; otherwise it is moved and the source
            // deleted.
            bool deleteSelection = !((Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control);
            ExcecuteMoveSelection(this.Owner, e.DropPosition, deleteSelection);
        }

        static void ExcecuteMoveSelection(RadRichTextBox rtb, DocumentPosition position, bool deleteSelection)
        {
            MoveSelectionCommand command = rtb.Commands.MoveSelectionCommand;
            MoveSelectionCommandParameter param = new MoveSelectionCommandParameter(position, deleteSelection);
            // CanExecute is asked without the parameter; the parameter goes only to Execute, and
            // nothing happens when the command is unavailable.
            if (command.CanExecute(null))
            {
                command.Execute(param);
            }
        }

        internal static HyperlinkUIProviderBase GetHyperlinkProvider(InlineLayoutBox inlineBox, UIProviderRegistry registry)
        {
            // Falls back to the image provider so linked images get a hyperlink element too; may
            // still return null.
            HyperlinkUIProviderBase hyperlinkElement = registry.GetUIProvider<HyperlinkUIProvider>(inlineBox);
            if (hyperlinkElement == null)
            {
                hyperlinkElement = registry.GetUIProvider<ImageUIProvider>(inlineBox);
            }
            return hyperlinkElement;
        }

        internal static void ExecuteImageResized(Telerik.WinForms.Documents.UI.IDocumentEditorPresenterContainer owner, Action updateLayoutAction, ImageResizedEventArgs e)
        {
            // Read-only owners ignore the resize.
            if (!owner.IsReadOnly)
            {
                owner.DocumentEditor.ChangeImageSize(e.TargetImageInline, e.NewSize);
            }
        }

        internal static void ExecuteImageRotated(Telerik.WinForms.Documents.UI.IDocumentEditorPresenterContainer owner, Action updateLayoutAction, ImageRotatedEventArgs e)
        {
            // Read-only owners ignore the rotation.
            if (!owner.IsReadOnly)
            {
                owner.DocumentEditor.ChangeImageRotateAngle(e.TargetImageInline, e.NewAngle);
            }
        }

        internal static void ExecuteBlockMoved(Telerik.WinForms.Documents.UI.IDocumentEditorPresenterContainer owner, Action updateLayoutAction, BlockMovedEventArgs e)
        {
            if (!owner.IsReadOnly)
            {
                // One undo group, so the horizontal and vertical position changes and the anchor
                // move undo as a single step.
                using (UndoGroupScope undo = new UndoGroupScope(owner.Document, LocalizationManager.GetString("Documents_Commands_MoveSelectionCommand_Name")))
                {
                    FloatingBlockHorizontalPosition newHorizontalPosition;
                    FloatingBlockVerticalPosition newVerticalPosition;
                    DocumentPosition newDocumentPosition;

                    // The calculator derives both new floating positions and the document position
                    // the block's anchor moves to.
                    FloatingBlockMovedCalculator.CalculateFloatingBlockMovedPosition(owner, e, out newHorizontalPosition, out newVerticalPosition, out newDocumentPosition);

                    ChangeFloatingBlockPropertyCommandContext<FloatingBlockHorizontalPosition> horizontalChangeContext = new ChangeFloatingBlockPropertyCommandContext<FloatingBlockHorizontalPosition>(owner.Document, e.TargetFloatingBlock, newHorizontalPosition);
                    DocumentCommands.ChangeFloatingBlockHorizontalPosition.Execute(horizontalChangeContext);

                    ChangeFloatingBlockPropertyCommandContext<FloatingBlockVerticalPosition> verticalChangeContext = new ChangeFloatingBlockPropertyCommandContext<FloatingBlockVerticalPosition>(owner.Document, e.TargetFloatingBlock, newVerticalPosition);
                    DocumentCommands.ChangeFloatingBlockVerticalPosition.Execute(verticalChangeContext);

                    RadRichTextBox rtbElement = owner as RadRichTextBox;
                    // A RadRichTextBox goes through its MoveSelectionCommand, subject to
                    // CanExecute; other containers call the editor directly. Both delete the
                    // original.
                    if (rtbElement != null)
                    {
                        ExcecuteMoveSelection(rtbElement, newDocumentPosition, true);
                    }
                    else
                    {
                        owner.DocumentEditor.MoveSelection(newDocumentPosition, true);
                    }
                }
            }
        }

        internal void Owner_MouseMove(object sender, MouseEventArgs e)
        {
            // Moves over embedded containers are left to them, without updating the cursor or the
            // selection.
            RadElement element = this.owner.ElementTree.GetElementAtPoint(e.Location);
            if (element != null && element.FindAncestor<RadElementUIContainer>() != null)
            {
                return;
            }
            this.Owner.MiniToolBarManager.RegisterMouseMove(e.GetPosition(Owner));
            // The cursor is refreshed only when no button is held, so a drag keeps its cursor.
            if (e.Button == MouseButtons.None)
            {
                this.UpdateCursor(e.Location);
            }

            // Selection tracking and drag auto-scroll run for every move, with or without a button
            // held.
            this.HandleMouseMoveOnPosition(e.GetPosition(this.Owner));
        }

        #endregion
    }
}
