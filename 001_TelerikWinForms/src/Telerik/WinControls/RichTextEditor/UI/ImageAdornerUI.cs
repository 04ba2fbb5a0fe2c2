/*
 * Draws a selection frame over an image or a floating image block in the rich text editor and
 * turns mouse gestures on it into resize, rotate and move requests. ShowInlineSelection binds the
 * adorner to an inline, reads the allowed operations back from the settings' showing event, and
 * sizes the frame from the image model; HideSelection unbinds it. Nine thumbs on an inner
 * container report drags, and a per-thumb DragData table decides how each drag changes the frame's
 * width, height and offset, or its angle. Nothing is written to the document here: when a gesture
 * ends, ImageResized, ImageRotated or BlockMoved carries the new values out, and
 * GetSizeFromImageBox then resets the frame to the model's current size and angle. Moving a
 * floating block takes a separate path through OnMouseDown, OnMouseMove and OnMouseUp, which
 * slides a translucent copy of the image.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Telerik.WinControls.Primitives;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using System.Drawing.Drawing2D;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.UI;
using SizeF = System.Drawing.SizeF;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Represents a container for a <see cref="Image"/> or <see cref="FloatingImageBlock"/>. Allows resizing and rotating of the image.
    /// </summary>
    public class ImageAdornerUI : FrameworkElement, IInlineSelectionHandler
    {
        #region Constants

        /// <summary>
        /// Smallest width or height a resize drag may produce; a smaller result is clamped back up
        /// to this value.
        /// </summary>
        private static readonly double MIN_SIZE = 8;
        /// <summary>
        /// Step in degrees that rotation snaps to while Ctrl (or the Mac equivalent) is held; for
        /// example 37 degrees becomes 30, since 37/15 rounds to 2.
        /// </summary>
        private static readonly double DEGREE_SNAP = 15;

        #endregion

        #region Fields

        /// <summary>
        /// Backs CanRotate, whose setter acts only when the value changes, so the rotate thumb's
        /// visibility is updated only when this flips.
        /// </summary>
        private bool canRotate = true;

        /// <summary>
        /// Backs CanResize; the eight resize thumbs are shown or hidden together only when this
        /// value flips.
        /// </summary>
        private bool canResize = true;

        /// <summary>
        /// Backs CanDrag; ShowInlineSelection sets it, and it can be true only for a floating image
        /// block that is not read-only.
        /// </summary>
        private bool canDrag = false;

        /// <summary>
        ///     0-nothing, 1-previous, 2-this
        /// </summary>
        private int overThumbCurrently = 0;

        /// <summary>
        /// Maps each of the nine thumbs to the DragData that tells OnThumbDragDelta whether the
        /// thumb sizes or rotates, and how its drag changes width, height and offset; the keys are
        /// also the set of thumbs wired to drag events and included in HitTest.
        /// </summary>
        private Dictionary<Thumb, DragData> dragDataCollection = new Dictionary<Thumb, DragData>();
        /// <summary>
        /// Get or set the <see cref="LayoutBox"/> associated with this ImageAdornerUI.
        /// </summary>
        private LayoutBox associatedLayoutBoxBox;
        /// <summary>
        /// Get or set the <see cref="ImageInline"/> associated with this ImageAdornerUI.
        /// </summary>
        private ImageInline imageInline;
        /// <summary>
        /// Get or set the <see cref="Inline"/> associated with this ImageAdornerUI.
        /// </summary>
        private Inline associatedInline;

        /// <summary>
        /// Used to restore the default pointer after a thumb drag; while it is null, nothing is
        /// restored.
        /// </summary>
        private ICursor cursor;
        /// <summary>
        /// Thumb being dragged, set in OnThumbDragStarted and cleared on completion;
        /// OnThumbDragDelta uses it to look up the DragData.
        /// </summary>
        private Thumb draggedThumb;
        /// <summary>
        /// Total mouse travel since the drag started, summed from the incremental DragDelta
        /// changes, so each step recomputes the size from the start state instead of compounding
        /// rounding.
        /// </summary>
        private Point dragDelta;
        /// <summary>
        /// Operation of the current thumb drag; it stays None between drags, and then
        /// OnThumbDragDelta does nothing.
        /// </summary>
        private DragType currentDragOperation = DragType.None;
        /// <summary>
        /// Snapshot taken at drag start: X and Y hold the container's offset, and Width and Height
        /// hold the adorner's size.
        /// </summary>
        private Rect startDragState;
        private double startDragAngle;
        private Point startMousePosRelativeToCenter;

        /// <summary>
        /// True between StartImageDragging and StopImageDragging while a floating block is being
        /// moved.
        /// </summary>
        private bool isImageDragging;
        /// <summary>
        /// Mouse position, relative to the adorner, where the current block move began; the preview
        /// offset is measured from here.
        /// </summary>
        private Point startImageDragPosition;
        /// <summary>
        /// Set when a move starts from the selecting click, so that the first move away from the
        /// mouse-down point re-takes the start position.
        /// </summary>
        private bool updateStartPositionOnFirstMove;

        /// <summary>
        /// Corner thumbs: by their alignments, 00 is top-left, 01 bottom-left, 10 top-right and 11
        /// bottom-right.
        /// </summary>
        private Thumb resize00;
        private Thumb resize01;
        private Thumb resize10;
        private Thumb resize11;
        private Thumb resizeTop;
        private Thumb resizeBottom;
        private Thumb resizeLeft;
        private Thumb resizeRight;
        /// <summary>
        /// Rotate thumb, placed 20 units above the top center at the end of the vertical rotate
        /// line.
        /// </summary>
        private Thumb rotate;

        /// <summary>
        /// Translucent copy shown while a floating block is moved; it is a child of the adorner
        /// itself rather than of the rotated container, so it is given the image's angle
        /// separately.
        /// </summary>
        private Image dragImagePreview;
        /// <summary>
        /// Translucent copy inside the container, shown during a thumb drag and kept at the frame's
        /// size as it changes.
        /// </summary>
        private Image imagePreview;
        /// <summary>
        /// Inner element holding the outline, thumbs and resize preview; its PositionOffset and
        /// AngleTransform carry the live shift and rotation of the frame.
        /// </summary>
        private FrameworkElement container;

        #endregion

        #region Initialize

        /// <summary>
        /// Builds the thumb table. The thumb fields must already hold instances here, because
        /// Dictionary.Add throws on a null key. Each entry pairs a thumb with signs for
        /// OnThumbDragDelta: WidthChange and HeightChange turn mouse travel into growth (-1 on a
        /// left or top edge, so dragging outward enlarges), and HSignInverse and VSign choose which
        /// edge stays fixed when the offset is corrected.
        /// </summary>
        public ImageAdornerUI()
        {
            this.dragDataCollection.Add(this.resize00, 
                new DragData() { 
                    CursorAngle = 45, DragType = DragType.Size, 
                    WidthChange = -1, HeightChange = -1, 
                    HSignInverse = -1, VSign = 1, PreserveRatio = true });

            this.dragDataCollection.Add(this.resize10, 
                new DragData() { 
                    CursorAngle = 135, DragType = DragType.Size, 
                    WidthChange = 1, HeightChange = -1, 
                    HSignInverse = 1, VSign = 1, PreserveRatio = true });

            this.dragDataCollection.Add(this.resize01, 
                new DragData() { 
                    CursorAngle = 135, DragType = DragType.Size, 
                    WidthChange = -1, HeightChange = 1, 
                    HSignInverse = -1, VSign = -1, PreserveRatio = true });

            this.dragDataCollection.Add(this.resize11, 
                new DragData() { 
                    CursorAngle = 45, DragType = DragType.Size, 
                    WidthChange = 1, HeightChange = 1, 
                    HSignInverse = 1, VSign = -1, PreserveRatio = true });

            // Edge thumbs change one dimension only and do not keep the aspect ratio.
            this.dragDataCollection.Add(this.resizeTop, 
                new DragData() { 
                    CursorAngle = 90, DragType = DragType.Size, 
                    WidthChange = 0, HeightChange = -1, 
                    HSignInverse = -1, VSign = 1, PreserveRatio = false });

            this.dragDataCollection.Add(this.resizeBottom, 
                new DragData() { 
                    CursorAngle = 90, DragType = DragType.Size, 
                    WidthChange = 0, HeightChange = 1, 
                    HSignInverse = 1, VSign = -1, PreserveRatio = false });

            this.dragDataCollection.Add(this.resizeLeft, 
                new DragData() { 
                    CursorAngle = 0, DragType = DragType.Size, 
                    WidthChange = -1, HeightChange = 0, 
                    HSignInverse = -1, VSign = 1, PreserveRatio = false });

            this.dragDataCollection.Add(this.resizeRight, 
                new DragData() { 
                    CursorAngle = 0, DragType = DragType.Size, 
                    WidthChange = 1, HeightChange = 0, 
                    HSignInverse = 1, VSign = -1, PreserveRatio = false });

            // The rotate entry needs only its DragType; the sign fields are not read for rotation.
            this.dragDataCollection.Add(this.rotate,
                new DragData() { CursorAngle = 0, DragType = DragType.Rotate});

          // Every thumb in the table shares the same three handlers, which tell the thumbs apart
          // through the sender.
          foreach (Thumb thumb in this.dragDataCollection.Keys)
          {
            thumb.DragStarted += this.OnThumbDragStarted;
            thumb.DragDelta += this.OnThumbDragDelta;
            thumb.DragCompleted += this.OnThumbDragCompleted;
          }
        }

        /// <summary>
        /// Builds the visual tree. The container fills the adorner and holds the outline, the
        /// rotate line, the eight resize thumbs, the rotate thumb and the resize preview, while the
        /// move preview sits directly under the adorner.
        /// </summary>
        protected override void CreateChildElements()
        {
            base.CreateChildElements();

            container = new ImageAdornerUI.ImageAdornerContainer(this);
            container.StretchHorizontally = container.StretchVertically = true;
            this.Children.Add(container);

            BorderPrimitive outline = new BorderPrimitive();
            outline.GradientStyle = GradientStyles.Solid;
            outline.ForeColor = Colors.DarkBlue;
            outline.BoxStyle = BorderBoxStyle.SingleBorder;
            outline.BorderThickness = new System.Windows.Forms.Padding(1);
            container.Children.Add(outline);

            LinePrimitive rotateLine = new LinePrimitive();
            rotateLine.SeparatorOrientation = SepOrientation.Vertical;
            rotateLine.BackColor = Colors.DarkBlue;
            rotateLine.GradientStyle = GradientStyles.Solid;
            rotateLine.StretchHorizontally = rotateLine.StretchVertically = false;
            rotateLine.LineWidth = 1;
            rotateLine.MinSize = new System.Drawing.Size(1, 20);
            rotateLine.Alignment = ContentAlignment.TopCenter;
            // Shifts the 20-high line up by its own height, so it runs from the top edge to the
            // rotate thumb.
            rotateLine.PositionOffset = new SizeF(0.5F, -20F);
            rotateLine.SmoothingMode = SmoothingMode.HighQuality;
            container.Children.Add(rotateLine);

            this.resize00 = new Thumb();
            this.resize00.Alignment = ContentAlignment.TopLeft;
            container.Children.Add(this.resize00);

            this.resize01 = new Thumb();
            this.resize01.Alignment = ContentAlignment.BottomLeft;
            container.Children.Add(this.resize01);

            this.resize10 = new Thumb();
            this.resize10.Alignment = ContentAlignment.TopRight;
            container.Children.Add(this.resize10);

            this.resize11 = new Thumb();
            this.resize11.Alignment = ContentAlignment.BottomRight;
            container.Children.Add(this.resize11);

            this.resizeTop = new Thumb();
            this.resizeTop.Alignment = ContentAlignment.TopCenter;
            container.Children.Add(this.resizeTop);

            this.resizeBottom = new Thumb();
            this.resizeBottom.Alignment = ContentAlignment.BottomCenter;
            container.Children.Add(this.resizeBottom);

            this.resizeLeft = new Thumb();
            this.resizeLeft.Alignment = ContentAlignment.MiddleLeft;
            container.Children.Add(this.resizeLeft);

            this.resizeRight = new Thumb();
            this.resizeRight.Alignment = ContentAlignment.MiddleRight;
            container.Children.Add(this.resizeRight);

            this.rotate = new Thumb();
            this.rotate.Alignment = ContentAlignment.TopCenter;
            this.rotate.PositionOffset = new SizeF(0, -20);
            this.rotate.IsRotateThumb = true;
            container.Children.Add(this.rotate);

            this.imagePreview = new Image();
            this.imagePreview.Opacity = 0.6;
            container.Children.Add(this.imagePreview);

            this.dragImagePreview = new Image();
            this.dragImagePreview.Opacity = 0.6;
            this.Children.Add(this.dragImagePreview);
        }

        /// <summary>
        /// Starts collapsed, so nothing shows until ShowInlineSelection; AutoSize is off because
        /// Width and Height are set explicitly from the image and during resizes.
        /// </summary>
        protected override void InitializeFields()
        {
            base.InitializeFields();

            this.AutoSize = false;
            this.ShouldHandleMouseInput = true;
            this.Visibility = ElementVisibility.Collapsed;
            this.Cursor = Cursors.Hand;
            this.SmoothingMode = SmoothingMode.AntiAlias;
        }

        #endregion

        #region IInlineSelectionHandler Implementation

        /// <summary>
        /// Shows the this.ImageAdornerUI for an specified Inline.
        /// </summary>
        /// <param name="inline">The inline.</param>
        /// <param name="readOnly">if set to <c>true</c> [read only].</param>
        public void ShowInlineSelection(Inline inline, bool readOnly)
        {
            //set the image to draw
            if (this.associatedInline != inline)
            {
                // Lets subscribers adjust which operations are allowed before the adorner binds;
                // the flags are read back from args below, so a handler's changes take effect.
                ImageSelectionAdornerShowingEventArgs args = new ImageSelectionAdornerShowingEventArgs(this.ImageSelectionAdornerSettings.CanRotate, this.ImageSelectionAdornerSettings.CanDrag, this.ImageSelectionAdornerSettings.CanResize);
                this.ImageSelectionAdornerSettings.OnImageSelectionAdornerShowing(args);

                this.associatedInline = inline;
                //get the imageInline
                this.imageInline = inline as ImageInline;
                if (this.imageInline == null)
                {
                    // Any inline that is not an ImageInline is cast to FloatingImageBlock, and the
                    // cast throws for other types; only this branch can enable dragging.
                    FloatingImageBlock floating = (FloatingImageBlock)inline;
                    this.imageInline = floating.ImageInline;
                    
                    this.CanDrag = !readOnly && args.CanDrag;

                    // When the mouse-down that selected the block landed on the block, the move
                    // begins at once, and the flag makes OnMouseMove re-take the start point on
                    // the first real move.
                    if (this.ShouldStartDragging(inline))
                    {
                        this.updateStartPositionOnFirstMove = true;
                        this.StartImageDragging(this.LastMouseDownArgs);
                    }
                }
                else
                {
                    // Inline images flow with the text and are never moved by this adorner.
                    this.CanDrag = false;
                }
                // Only the inline's first layout box is tracked; the adorner and its container are
                // both bound to it.
                this.associatedLayoutBoxBox = inline.FirstLayoutBox;

                this.SetAssociatedLayoutBox(this.associatedLayoutBoxBox);
                container.SetAssociatedLayoutBox(this.associatedLayoutBoxBox);
                
                // Read-only disables rotate and resize regardless of the settings, just as it
                // disabled dragging above.
                this.CanRotate = !readOnly && args.CanRotate;
                this.CanResize = !readOnly && args.CanResize;

                if (readOnly)
                {
                    this.Cursor = Cursors.Arrow;
                }
                else
                {
                    this.Cursor = Cursors.Hand;
                }
                //show the adorner
                this.Visibility = ElementVisibility.Visible;
            }
            // Runs on every call, even for the same inline, so a stale mouse-down cannot start a
            // move later; the frame is then re-synced to the image's size and angle.
            this.LastMouseDownArgs = null;
            GetSizeFromImageBox();
        }

        public ImageSelectionAdornerSettings ImageSelectionAdornerSettings { get; set; }

        /// <summary>
        /// Returns a <see cref="bool"/> value indicating whether this image adorner should start dragging
        /// after its update.
        /// </summary>
        /// <param name="inline">An <see cref="Inline"/> object used to compare with the <see cref="LayoutBox"/> of the last element under the mouse cursor.</param>
        public bool ShouldStartDragging(Inline inline)
        {
            // Hit-tests the last mouse-down location for a UIElement and returns true only if that
            // element's layout box belongs to the given inline; the result is false when there is
            // no mouse-down or no element tree.
            if (this.LastMouseDownArgs != null && this.ElementTree != null)
            {
                UIElement elementUnderCursor = this.ElementTree.GetElementAtPoint(this.LastMouseDownArgs.Location, delegate(RadElement x) { return x is UIElement; }) as UIElement;

                if (elementUnderCursor != null)
                {
                    LayoutBox associatedLayoutBox = elementUnderCursor.GetAssociatedLayoutBox();

                    if (associatedLayoutBox != null &&
                        associatedLayoutBox.AssociatedDocumentElement == inline)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Hides the this.ImageAdornerUI.
        /// </summary>
        public void HideSelection()
        {
            // Stops any block move first, so mouse capture is released, then unbinds the adorner
            // and container; the Can flags keep their values until the next ShowInlineSelection.
            this.Visibility = ElementVisibility.Collapsed;
            this.StopImageDragging();
            this.associatedLayoutBoxBox = null;
            this.associatedInline = null;

            this.SetAssociatedLayoutBox(null);
            container.SetAssociatedLayoutBox(null);
        }

        public UIElement GetUIElement()
        {
            return this;
        }
        #endregion

        #region Thumb Events Handlers

        void OnThumbDragStarted(object sender, DragStartedEventArgs e)
        {
            // Indexing throws if the sender is not in the table, so only the nine registered
            // thumbs can raise this handler.
            this.currentDragOperation = this.dragDataCollection[(Thumb)sender].DragType;

            this.draggedThumb = (Thumb)sender;
            this.dragDelta = new Point(0, 0);

            // Resizes are computed against this snapshot plus the accumulated delta.
            this.startDragState = new Rect() { X = this.container.PositionOffset.Width, Y = this.container.PositionOffset.Height, Width = this.Width, Height = this.Height };
            this.startDragAngle = this.container.AngleTransform;
            //Get the mouse position [-imageWidth/2, imageWidth/2][-imageHeight/2, imageHeight/2]
            this.startMousePosRelativeToCenter.X = e.HorizontalOffset - this.Width / 2;
            this.startMousePosRelativeToCenter.Y = e.VerticalOffset - this.Height / 2;

            //set the preview image
            this.imagePreview.Source = this.imageInline.ImageSource;
            // The preview starts at the model's size with no offset, then follows the frame in
            // OnThumbDragDelta.
            this.imagePreview.Width = this.imageInline.Width;
            this.imagePreview.Height = this.imageInline.Height;
            this.imagePreview.PositionOffset = SizeF.Empty;
            this.imagePreview.Visibility = ElementVisibility.Visible;
        }

        void OnThumbDragCompleted(object sender, DragCompletedEventArgs e)
        {
            this.imagePreview.Visibility = ElementVisibility.Collapsed;
            // Copies the operation before clearing it, so the adorner already reads as idle while
            // the event handlers run.
            DragType currentDragOperation = this.currentDragOperation;
            this.currentDragOperation = DragType.None;
            this.draggedThumb = null;

            if (this.overThumbCurrently == 0 && this.cursor != null)
            {
                this.cursor.Show(CursorType.Default);
            }

            if (currentDragOperation == DragType.Size)
            {
                this.OnImageResized();
            }
            else if (currentDragOperation == DragType.Rotate)
            {
                this.OnImageRotated();
            }
            // Resets the frame from the model; if no handler applied the change, the frame snaps
            // back to the old size and angle.
            this.GetSizeFromImageBox();
        }

        void OnThumbDragDelta(object sender, DragDeltaEventArgs e)
        {
            // The event supplies only the change since the last step, so it is added to the
            // running total.
            this.dragDelta.X += e.HorizontalChange;
            this.dragDelta.Y += e.VerticalChange;

            DragData dragData = this.draggedThumb == null ? null : this.dragDataCollection[this.draggedThumb];
            switch (this.currentDragOperation)
            {
                case DragType.Size:
                    double widthDelta = this.dragDelta.X;
                    double heightDelta = this.dragDelta.Y;

                    bool ctrlPressed = DocumentPresenterBase.IsCtrlOrMacPressed;

                    // The signs orient the growth: for resizeLeft (WidthChange -1), a 10-unit drag
                    // to the left gives dragDelta.X -10 and widthDelta 10.
                    widthDelta *= dragData.WidthChange;
                    heightDelta *= dragData.HeightChange;

                    // With Ctrl held, the frame grows on both sides around its center, so the
                    // change is doubled.
                    if (ctrlPressed)
                    {
                        widthDelta *= 2;
                        heightDelta *= 2;
                    }

                    // A 20-wide frame dragged 30 inward gives widthDelta -30, which is replaced by
                    // 8 - 20 = -12, leaving a width of 8.
                    if (this.startDragState.Width + widthDelta < MIN_SIZE)
                    {
                        widthDelta = MIN_SIZE - this.startDragState.Width;
                    }

                    if (this.startDragState.Height + heightDelta < MIN_SIZE)
                    {
                        heightDelta = MIN_SIZE - this.startDragState.Height;
                    }

                    // Corner thumbs keep the start ratio by taking the larger of the two requested
                    // changes in width terms: at 200x100 (ratio 2) with deltas 10 and 30,
                    // widthDelta becomes max(10, 60) = 60 and heightDelta becomes 30, giving
                    // 260x130.
                    if (dragData.PreserveRatio)
                    {
                        var ratio = this.startDragState.Width / this.startDragState.Height;

                        widthDelta = Math.Max(widthDelta, heightDelta * ratio);
                        heightDelta = widthDelta / ratio;
                    }

                    double widthDelta2 = widthDelta / 2;
                    double heightDelta2 = heightDelta / 2;

                    if (ctrlPressed)
                    {
                        // For a centered resize, half of each change moves the offset back; for
                        // example, growing from 100 wide to 120 shifts X by -10.
                        this.Width = this.startDragState.Width + widthDelta;
                        this.Height = this.startDragState.Height + heightDelta;
                        this.container.PositionOffset = new SizeF((float)(this.startDragState.X - widthDelta2), (float)(this.startDragState.Y - heightDelta2));
                    }
                    else
                    {
                        //Transform the move offset matrix to compensate for the rotation(container angle transform)
                        Telerik.WinForms.Documents.Model.PointF offset = new Telerik.WinForms.Documents.Model.PointF((float)(dragData.HSignInverse * widthDelta2), (float)(dragData.VSign * heightDelta2));

                        // Rotates the half-delta offset by the negative of the container angle, so
                        // the edge opposite the dragged thumb stays put inside the rotated frame.
                        Telerik.WinForms.Documents.Layout.RadMatrix matrix = Telerik.WinForms.Documents.Layout.RadMatrix.Identity;
                        matrix.Rotate(-this.container.AngleTransform);
                        Telerik.WinForms.Documents.Model.PointF transformedOffset = matrix.TransformPoint(offset);

                        // At angle 0 with resize11 (HSignInverse 1, VSign -1), both shifts are 0
                        // and the top-left corner stays put; with resize00 (-1, 1), the offset
                        // moves by -widthDelta and -heightDelta, which keeps the bottom-right
                        // corner in place.
                        double widthShift = transformedOffset.X - widthDelta2;
                        double heightShift = transformedOffset.Y + heightDelta2;

                        this.Width = this.startDragState.Width + widthDelta;
                        this.Height = this.startDragState.Height + heightDelta;
                        this.container.PositionOffset = new SizeF((float)(this.startDragState.X + widthShift), (float)(this.startDragState.Y - heightShift));
                    }
                    this.imagePreview.Width = this.Width;
                    this.imagePreview.Height = this.Height;
                    // Redraws the hosting control at once, so the frame follows the mouse.
                    this.ElementTree.Control.Invalidate();

                    break;
                case DragType.Rotate:
                    // Angle of the mouse around the frame's center: 0 directly above, growing
                    // clockwise because screen Y points down, so a point straight to the right
                    // gives atan2(x, 0) = 90 degrees. The start angle is not added, so the frame
                    // points at the mouse.
                    Point mosPos = Mouse.GetPosition(this);
                    var angle = DegFromRad(Math.Atan2(mosPos.X - this.Width / 2, -(mosPos.Y - this.Height / 2)));
                    if (DocumentPresenterBase.IsCtrlOrMacPressed)
                    {
                        angle = Math.Round(angle / DEGREE_SNAP) * DEGREE_SNAP;
                    }
                    this.container.AngleTransform = (float)angle;
                    this.ElementTree.Control.Invalidate();

                    break;
                default:
                    break;
            }
        }

        #endregion

        #region Dragging Image Logic

        /// <summary>
        /// When dragging is allowed, a left click toggles the move: it starts one, or ends a
        /// running one without raising BlockMoved. The event is marked handled in both cases.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);

            if (this.CanDrag)
            {
                if (e.Button == System.Windows.Forms.MouseButtons.Left)
                {
                    if (this.isImageDragging)
                    {
                        this.StopImageDragging();
                    }
                    else
                    {
                        this.StartImageDragging(e);
                    }

                    ((MouseButtonEventArgs) e).Handled = true;
                }
            }
        }

        /// <summary>
        /// Ends a running move and raises BlockMoved only if the preview has shifted at least 3
        /// units on either axis, so a plain click does not move the block.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);

            if (this.CanDrag)
            {
                if (this.isImageDragging)
                {
                    this.StopImageDragging();

                    var position = (Point)this.dragImagePreview.PositionOffset.ToPointF();

                    if (Math.Abs(position.X) >= 3 || Math.Abs(position.Y) >= 3)
                    {
                        this.OnBlockMoved(position, this.startImageDragPosition, e);
                    }

                    ((MouseButtonEventArgs)e).Handled = true;
                }
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            if (this.CanDrag)
            {
                // While waiting for the first real move, events at the mouse-down position are
                // ignored; the first move elsewhere becomes the start point.
                if (this.updateStartPositionOnFirstMove)
                {
                    if (this.LastMouseDownArgs != null && this.LastMouseDownArgs.GetPosition(this) == e.GetPosition(this))
                    {
                        return;
                    }

                    this.updateStartPositionOnFirstMove = false;
                    this.startImageDragPosition = e.GetPosition(this);
                }

                if (this.isImageDragging)
                {
                    var position = e.GetPosition(this);

                    // The preview offset equals the mouse travel from the start point.
                    this.dragImagePreview.PositionOffset = new SizeF((float)(position.X - this.startImageDragPosition.X), (float)(position.Y - this.startImageDragPosition.Y));
                    this.ElementTree.Control.Invalidate();

                    ((MouseButtonEventArgs)e).Handled = true;
                }
            }
        }

        /// <summary>
        /// Shows a translucent copy of the image at its model size and angle with no offset, and
        /// captures the mouse so that moves outside the adorner still arrive here.
        /// </summary>
        private void StartImageDragging(MouseEventArgs e)
        {
            this.dragImagePreview.Source = this.imageInline.ImageSource;
            this.dragImagePreview.Width = this.imageInline.Width;
            this.dragImagePreview.Height = this.imageInline.Height;
            this.dragImagePreview.AngleTransform = (float)this.imageInline.RotateAngle;
            this.dragImagePreview.PositionOffset = SizeF.Empty;
            this.dragImagePreview.Visibility = ElementVisibility.Visible;
            this.CaptureMouse();

            this.isImageDragging = true;

            this.startImageDragPosition = e.GetPosition(this);
        }

        /// <summary>
        /// Clears the preview and releases capture; it is also called from HideSelection and from a
        /// second left click.
        /// </summary>
        private void StopImageDragging()
        {
            this.dragImagePreview.Source = null;
            this.dragImagePreview.Visibility = ElementVisibility.Collapsed;
            this.dragImagePreview.Margin = new Thickness();

            this.ReleaseMouseCapture();

            this.isImageDragging = false;
        }

        #endregion

        /// <summary>
        /// Does nothing when no layout box is bound, as after HideSelection; otherwise it clears
        /// the live offset and sets the angle and size back to the ImageInline values.
        /// </summary>
        private void GetSizeFromImageBox()
        {
            if (this.associatedLayoutBoxBox != null)
            {
                this.container.InvalidateTransformations();
                this.container.PositionOffset = SizeF.Empty;
                this.container.AngleTransform = (float)this.imageInline.RotateAngle;
                this.Width = this.imageInline.Width;
                this.Height = this.imageInline.Height;
            }
        }

        /// <summary>
        /// Converts radians to degrees; for example, pi/2 gives 90.
        /// </summary>
        private double DegFromRad(double angle)
        {
            return angle * 180 / Math.PI;
        }

        /// <summary>
        /// Reports a hit if the adorner or any thumb is hit, so the rotate thumb above the frame
        /// and the thumbs on its edges stay clickable.
        /// </summary>
        public override bool HitTest(System.Drawing.Point point)
        {
            var result = base.HitTest(point);
            foreach (Thumb thumb in this.dragDataCollection.Keys)
            {
                result |= thumb.HitTest(point);
            }
            return result;
        }

        #region Properties

        /// <summary>
        /// Gets or sets a boolean value indicating whether the ImageAdornerUI can rotate the image. Default is True.
        /// </summary>
        public bool CanRotate
        {
            get
            {
                return this.canRotate;
            }

            set
            {
                // Only the rotate thumb is shown or hidden; the rotate line is not touched.
                if (this.canRotate != value)
                {
                    this.canRotate = value;
                    if (this.canRotate)
                    {
                        this.rotate.Visibility = ElementVisibility.Visible;
                    }
                    else
                    {
                        this.rotate.Visibility = ElementVisibility.Collapsed;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets a boolean value indicating whether the ImageAdornerUI can resize the image. Default is True.
        /// </summary>
        public bool CanResize
        {
            get
            {
                return this.canResize;
            }

            set
            {
                if (this.canResize != value)
                {
                    this.canResize = value;
                    if (this.canResize)
                    {
                        this.resize00.Visibility = ElementVisibility.Visible;
                        this.resize01.Visibility = ElementVisibility.Visible;
                        this.resize10.Visibility = ElementVisibility.Visible;
                        this.resize11.Visibility = ElementVisibility.Visible;
                        this.resizeTop.Visibility = ElementVisibility.Visible;
                        this.resizeBottom.Visibility = ElementVisibility.Visible;
                        this.resizeLeft.Visibility = ElementVisibility.Visible;
                        this.resizeRight.Visibility = ElementVisibility.Visible;
                    }
                    else
                    {
                        this.resize00.Visibility = ElementVisibility.Collapsed;
                        this.resize01.Visibility = ElementVisibility.Collapsed;
                        this.resize10.Visibility = ElementVisibility.Collapsed;
                        this.resize11.Visibility = ElementVisibility.Collapsed;
                        this.resizeTop.Visibility = ElementVisibility.Collapsed;
                        this.resizeBottom.Visibility = ElementVisibility.Collapsed;
                        this.resizeLeft.Visibility = ElementVisibility.Collapsed;
                        this.resizeRight.Visibility = ElementVisibility.Collapsed;
                    }
                }
            }
        }

        /// <summary>
        /// Gets a boolean value indicating whether the ImageAdornerUI can drag the image. Default is False.
        /// </summary>
        public bool CanDrag
        {
            get
            {
                return this.canDrag;
            }

            // Private: only ShowInlineSelection decides whether the block may be moved.
            private set
            {
                if (this.canDrag != value)
                {
                    this.canDrag = value;
                }
            }
        }

        #endregion

        #region FIELDS

        /// <summary>
        /// Set from outside before ShowInlineSelection, so a click that selects a floating block
        /// can begin the move; it is cleared at the end of every ShowInlineSelection call.
        /// </summary>
        public MouseButtonEventArgs LastMouseDownArgs { get; set; }

        #endregion

        #region ImageAdornerContainer

        /// <summary>
        /// Inner element that carries the frame's offset and rotation; it follows the owner's size
        /// whenever the owner's bounds change.
        /// </summary>
        private class ImageAdornerContainer : FrameworkElement
        {
            private ImageAdornerUI owner;

            public ImageAdornerContainer(ImageAdornerUI owner)
            {
                this.owner = owner;
                this.owner.RadPropertyChanged += this.owner_RadPropertyChanged;
            }

            private void owner_RadPropertyChanged(object sender, RadPropertyChangedEventArgs e)
            {
                if (e.Property == RadElement.BoundsProperty)
                {
                    // Keeps the container matching the adorner, so Width and Height changes during
                    // a resize reach the outline and thumbs.
                    this.Size = this.owner.Size;
                    this.InvalidateMeasure(true);
                }
            }

            protected override void InitializeFields()
            {
                base.InitializeFields();
                this.AutoSize = false;
                this.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            }

            public override bool HitTest(System.Drawing.Point point)
            {
                // Defers to the owner first, so a point on any thumb also counts as a hit on the
                // container.
                if (this.owner.HitTest(point))
                {
                    return true;
                }

                return base.HitTest(point);
            }
        }

        #endregion

        #region Events
        public event EventHandler<ImageResizedEventArgs> ImageResized;
        public event EventHandler<ImageRotatedEventArgs> ImageRotated;
        public event EventHandler<BlockMovedEventArgs> BlockMoved;

        private void OnImageResized()
        {
            // Sends the adorner's final size; with no handler the change is dropped, and
            // GetSizeFromImageBox resets the frame.
            if (this.ImageResized != null)
            { 
                this.ImageResized(this, new ImageResizedEventArgs(this.imageInline, new Size(this.Width, this.Height)));
            }
        }

        private void OnImageRotated()
        {
            if (this.ImageRotated != null)
            {
                // Sends the container's final angle, which may have been snapped to 15-degree
                // steps.
                this.ImageRotated(this, new ImageRotatedEventArgs(this.imageInline, this.container.AngleTransform));
            }
        }

        private void OnBlockMoved(Point offset, Point positionInInamge, MouseEventArgs e)
        {
            if (this.BlockMoved != null)
            {
                // The bound element is cast to FloatingBlock. The offset is the preview's travel,
                // and the second point is where the move began, both in adorner coordinates.
                this.BlockMoved(this, new BlockMovedEventArgs((FloatingBlock)this.associatedLayoutBoxBox.AssociatedDocumentElement, offset, positionInInamge, e));
            }
        }

        #endregion
    }
}
