/*
 * Decides when the editor's floating selection and image toolbars appear, where they are placed,
 * and how the selection toolbar fades. The editor reports input through the Register methods:
 * wheel, key-down and left or right button presses hide both toolbars, and a left-button release
 * shows the selection toolbar near the mouse. While the mouse is held down with Ctrl or Shift,
 * showing is put off until key-up, using the last mouse position. The selection toolbar's opacity
 * then follows the mouse's distance from it, and the toolbar hides when the mouse moves too far
 * away. A selection listener shows the image toolbar when a single image is selected.
 */
using System;
using Telerik.WinControls;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinControls.RichTextEditor.UI
{
    internal class MiniToolBarManager
    {
        /// <summary>
        /// Offsets in pixels between the mouse and the selection toolbar: X shifts it 1 left, and Y
        /// leaves a 16-pixel gap above the mouse after the toolbar's own height is subtracted.
        /// </summary>
        private const int SelectionMiniToobarXOffset = -1;

        private const int SelectionMiniToobarYOffset = -16;

        private const int ImageMiniToobarXOffset = 8;

        /// <summary>
        /// At this distance from the toolbar or beyond, the computed opacity reaches 0.
        /// </summary>
        private const int DistanceToBecomeFullyTransparent = 18;

        /// <summary>
        /// Mouse distances beyond these limits, above or below and left or right respectively, hide
        /// both toolbars.
        /// </summary>
        private const int VerticalDistanceToHide = 100;

        private const int HorizontalDistanceToHide = 115;

        private readonly RadRichTextBox radRichTextBox;

        /// <summary>
        /// Selection toolbar position relative to the editor, before conversion to screen
        /// coordinates; SetOpacityOrHide measures mouse distance against it.
        /// </summary>
        private Point selectionMiniToolBarLocation;

        private bool isSelectionMiniToobarShown;

        private bool isImageMiniToolBarShown;

        /// <summary>
        /// True only for a toolbar shown by a mouse release; ShowRelativeTo clears it so a toolbar
        /// opened that way stays opaque while the mouse moves.
        /// </summary>
        private bool alterOpacityOnMouseMove;

        private Point currentMousePosition;

        /// <summary>
        /// Set when the button is released with Ctrl or Shift down; while it is set, mouse moves
        /// update currentMousePosition, and the next key-up shows the toolbar there and clears the
        /// flag.
        /// </summary>
        private bool showOnKeyUp;

        private readonly SelectionContextListener selectionListener;

        public MiniToolBarManager(RadRichTextBox radRichTextBox)
        {
            this.radRichTextBox = radRichTextBox;
            // The listener calls RegisterSelectionChanged to update the image toolbar.
            this.selectionListener = new SelectionContextListener(this.radRichTextBox, this.RegisterSelectionChanged);
        }

        internal void RegisterMouseWheel()
        {
            this.HideMiniToolBars();
        }

        internal void RegisterMouseLeftButtonDown()
        {
            this.HideMiniToolBars();
        }

        internal void RegisterMouseLeftButtonUp(Point position, bool ctrlOrShiftPressed)
        {
            if (this.radRichTextBox.IsSelectionMiniToolBarEnabled)
            {
                if (ctrlOrShiftPressed)
                {
                    this.showOnKeyUp = true;
                }
                else
                {
                    this.ShowSemitransparentSelectionMiniToolBar(position);
                }
            }
        }

        internal void RegisterMouseRightButtonDown()
        {
            this.HideMiniToolBars();
        }

        internal void ShowRelativeTo(Point position)
        {
            if (this.radRichTextBox.IsSelectionMiniToolBarEnabled)
            {
                // The toolbar opens here for an empty selection as well as for a valid text
                // selection, always fully opaque.
                if (this.radRichTextBox.Document.Selection.IsEmpty || this.IsDocumentSelectionValidToShowToolBar())
                {
                    this.alterOpacityOnMouseMove = false;
                    this.ShowTransparentSelectionMiniToolBar(position, false);
                    this.SetSelectionMiniToolBarOpacity(1);
                }
            }
        }

        internal void RegisterMouseMove(Point position)
        {
            if (this.showOnKeyUp)
            {
                this.currentMousePosition = position;
            }
            if (this.radRichTextBox.IsSelectionMiniToolBarEnabled && this.isSelectionMiniToobarShown && this.alterOpacityOnMouseMove)
            {
                // The opacity update is queued on the editor's dispatcher rather than run inside
                // the move handler.
                this.radRichTextBox.Dispatcher.BeginInvoke(new Action(() => this.SetOpacityOrHide(position, this.selectionMiniToolBarLocation)));
            }
        }

        internal void RegisterKeyDown()
        {
            this.HideMiniToolBars();
        }

        internal void RegisterKeyUp()
        {
            if (this.showOnKeyUp)
            {
                this.ShowSemitransparentSelectionMiniToolBar(this.currentMousePosition);
                this.showOnKeyUp = false;
            }
        }

        internal void RegisterParentUnload()
        {
            this.HideMiniToolBars();
        }

        internal void RegisterDisablingSelectionMiniToolBar()
        {
            this.HideSelectionMiniToolBar();
        }

        internal void RegisterDisablingImageMiniToolBar()
        {
            this.HideImageMiniToolBar();
        }

        private void RegisterSelectionChanged()
        {
            // Only a selection of exactly one image inline or floating image shows the image
            // toolbar; any other selection hides it.
            var inline = this.radRichTextBox.Document.Selection.GetSelectedSingleInline();
            if (inline is ImageInline || inline is FloatingImageBlock)
            {
                this.ShowImageMiniToolBar(inline);
            }
            else
            {
                this.HideImageMiniToolBar();
            }
        }

        /// <summary>
        /// Only the right and bottom edges are pulled back inside the editor; left and top are
        /// unchanged. Example: editor width 500, toolbar width 284 at x 300 gives right 584, so x
        /// becomes 216.
        /// </summary>
        private Point AdjustLocationToFitPlugin(Point location)
        {
            var applicationSize = this.GetApplicationSize();

            var miniToobarRect = this.GetMiniToolBarRect(location);

            double x = location.X;
            if (miniToobarRect.Right > applicationSize.Width)
            {
                x = applicationSize.Width - miniToobarRect.Width;
            }

            double y = location.Y;
            if (miniToobarRect.Bottom > applicationSize.Height)
            {
                y = applicationSize.Height - miniToobarRect.Height;
            }

            return new Point(x, y);
        }

        private Size GetApplicationSize()
        {
            return new Size(this.radRichTextBox.Size.Width, this.radRichTextBox.Size.Height);
        }

        /// <summary>
        /// Finds the distance from a point to the nearest edge of the rect and whether that
        /// distance is measured along X. Example: rect (0,0,100,30) and point (50,40) give 10
        /// vertically; point (130,60) gives 30 and 30, and the tie goes to horizontal.
        /// </summary>
        private static double GetDistanceToRect(Point point, Rect rect, out bool isHorizontal)
        {
            if (point.X > rect.Left && point.X < rect.Right && point.Y > rect.Top && point.Y < rect.Bottom)
            {
                // Point is inside the rect
                isHorizontal = true;
                return 0;
            }

            // Horizontal
            double horizontalDistance = Math.Min(Math.Abs(point.X - rect.Left), Math.Abs(point.X - rect.Right));

            // Vertical
            double verticalDistance = Math.Min(Math.Abs(point.Y - rect.Top), Math.Abs(point.Y - rect.Bottom));

            if (point.X > rect.Left && point.X < rect.Right)
            {
                isHorizontal = false;
                return verticalDistance;
            }

            if (point.Y > rect.Top && point.Y < rect.Bottom)
            {
                isHorizontal = true;
                return horizontalDistance;
            }

            if (horizontalDistance >= verticalDistance)
            {
                isHorizontal = true;
                return horizontalDistance;
            }

            isHorizontal = false;
            return verticalDistance;
        }

        private void SetSelectionMiniToolBarOpacity(double opacity)
        {
            if (this.radRichTextBox.SelectionMiniToolBar != null)
            {
                this.radRichTextBox.SelectionMiniToolBar.SetOpacity(opacity);
            }
        }

        private bool IsDocumentSelectionValidToShowToolBar()
        {
            if (DocumentHasSelectedText(this.radRichTextBox.Document))
            {
                var selectedInline = this.radRichTextBox.Document.Selection.GetSelectedSingleInline();
                // A single selected inline that is not a Span, such as an image, rules out the
                // selection toolbar.
                return selectedInline == null || selectedInline is Span;
            }

            return false;
        }

        private static bool DocumentHasSelectedText(RadDocument document)
        {
            if (document.Selection.IsEmpty)
            {
                return false;
            }

            // The selection counts as text once any selected layout box is a span box.
            foreach (var selectedBox in document.Selection.GetSelectedBoxes())
            {
                if (selectedBox is SpanLayoutBox)
                {
                    return true;
                }
            }

            return false;
        }

        private void ShowSemitransparentSelectionMiniToolBar(Point position)
        {
            if (this.IsDocumentSelectionValidToShowToolBar())
            {
                // The image toolbar is hidden first so only one toolbar is shown.
                this.HideImageMiniToolBar();

                this.alterOpacityOnMouseMove = true;
                this.ShowTransparentSelectionMiniToolBar(position, true);
                // The initial opacity comes from the same distance rule used on mouse moves, so
                // the toolbar may open faded or be hidden at once.
                this.SetOpacityOrHide(position, this.selectionMiniToolBarLocation);
            }
        }

        private void ShowImageMiniToolBar(Inline inline)
        {
            if (this.radRichTextBox.IsImageMiniToolBarEnabled && this.radRichTextBox.ImageMiniToolBar != null)
            {
                ImageInline imageInline;
                Point viewPoint;
                if (inline is ImageInline)
                {
                    imageInline = inline as ImageInline;
                    var position = new DocumentPosition(this.radRichTextBox.Document);
                    // The view point is taken from the image's first layout box at offset 0, which
                    // is its left edge.
                    position.MoveToInline((InlineLayoutBox)imageInline.FirstLayoutBox, 0);
                    viewPoint = this.radRichTextBox.ActiveEditorPresenter.GetViewPointFromDocumentPosition(position);
                }
                else if (inline is FloatingImageBlock)
                {
                    var floatingImage = inline as FloatingImageBlock;
                    imageInline = floatingImage.ImageInline;
                    if (!this.TryGetViewPoint(floatingImage, out viewPoint))
                    {
                        return;
                    }
                }
                else
                {
                    return;
                }

                var location = viewPoint;
                // The toolbar is placed right of the image: its scaled width plus 8. Example: at
                // view x 100, width 40 and scale 1.5 give x 168.
                location.X += imageInline.FirstLayoutBox.ControlBoundingRectangle.Width * this.radRichTextBox.ScaleFactor.Width + ImageMiniToobarXOffset;

                this.radRichTextBox.SynchronizeDialogFormSettings(this.radRichTextBox.ImageMiniToolBar);
                this.radRichTextBox.ImageMiniToolBar.Show(location, imageInline, this.radRichTextBox.ReplaceCurrentImage, this.radRichTextBox);
                this.isImageMiniToolBarShown = true;
            }
        }

        private bool TryGetViewPoint(FloatingImageBlock floatingImage, out Point viewPoint)
        {
            viewPoint = new Point();
            LayoutBox section = floatingImage.FirstLayoutBox;
            // The loop climbs layout parents to the enclosing section box; with no section,
            // TryGetViewPoint returns false and no toolbar is shown.
            while (section != null && !(section is SectionLayoutBox))
            {
                section = section.Parent;
            }

            if (section == null)
            {
                return false;
            }

            var sectionRect = section.ControlBoundingRectangle;
            var imageRect = floatingImage.ImageInline.FirstLayoutBox.ControlBoundingRectangle;

            // The image's offset inside its section is scaled and then shifted by the section's
            // bounds in view. Example: image (150,200), section (50,40), scale 1.5 and view offset
            // (10,20) give (160,260).
            viewPoint = new Point(imageRect.X - sectionRect.X, imageRect.Top - sectionRect.Y);
            viewPoint.X *= this.radRichTextBox.ScaleFactor.Width;
            viewPoint.Y *= this.radRichTextBox.ScaleFactor.Height;

            var viewPort = this.radRichTextBox.ActiveEditorPresenter.GetCurrentSectionBoundsInView();
            viewPoint.X += viewPort.X;
            viewPoint.Y += viewPort.Y;

            return true;
        }

        private void ShowTransparentSelectionMiniToolBar(Point mousePosition, bool applyHorizontalOffset)
        {
            if (this.radRichTextBox.IsSelectionMiniToolBarEnabled && this.radRichTextBox.SelectionMiniToolBar != null)
            {
                this.selectionMiniToolBarLocation = new Point();
                if (applyHorizontalOffset)
                {
                    this.selectionMiniToolBarLocation.X = mousePosition.X + SelectionMiniToobarXOffset;
                }
                else
                {
                    this.selectionMiniToolBarLocation.X = mousePosition.X;
                }

                // Example: mouse (200,150) with a 30-high toolbar and horizontal offset gives
                // (199,104) before edge clamping.
                this.selectionMiniToolBarLocation.Y = mousePosition.Y + SelectionMiniToobarYOffset - this.radRichTextBox.SelectionMiniToolBar.Height;
                this.selectionMiniToolBarLocation = this.AdjustLocationToFitPlugin(this.selectionMiniToolBarLocation);

                var miniToolBarAbsolutePosition = (Point)this.radRichTextBox.PointToScreen(this.radRichTextBox.Location);
                miniToolBarAbsolutePosition.X += this.selectionMiniToolBarLocation.X;
                miniToolBarAbsolutePosition.Y += this.selectionMiniToolBarLocation.Y;

                // The toolbar is set to opacity 0 before Show; callers then set the real opacity.
                this.radRichTextBox.SelectionMiniToolBar.SetOpacity(0.0);
                this.radRichTextBox.SynchronizeDialogFormSettings(this.radRichTextBox.SelectionMiniToolBar);
                this.radRichTextBox.SelectionMiniToolBar.Show(miniToolBarAbsolutePosition, this.radRichTextBox);
                // Focus is moved back to the editor after the toolbar form is shown.
                this.radRichTextBox.Focus();
                this.isSelectionMiniToobarShown = true;
            }
        }

        private void SetOpacityOrHide(Point mousePosition, Point miniToolBarPosition)
        {
            if (this.radRichTextBox.SelectionMiniToolBar != null)
            {
                var miniToolBarRect = this.GetMiniToolBarRect(miniToolBarPosition);
                bool isHorizontal;
                var distance = GetDistanceToRect(mousePosition, miniToolBarRect, out isHorizontal);
                // && binds tighter than ||, so each distance is checked against the limit for its
                // own direction.
                if (isHorizontal && distance > HorizontalDistanceToHide || !isHorizontal && distance > VerticalDistanceToHide)
                {
                    this.HideMiniToolBars();
                    return;
                }

                double opacity;
                if (distance > 0)
                {
                    // Example: a distance of 12 gives (18 - 12) / 12 = 0.5, and any distance of 18
                    // or more gives 0.
                    opacity = Math.Max(0, DistanceToBecomeFullyTransparent - distance) / distance;
                }
                else
                {
                    opacity = 1;
                }

                this.SetSelectionMiniToolBarOpacity(opacity);
            }
        }

        private Rect GetMiniToolBarRect(Point miniToolBarPosition)
        {
            // The rect uses the selection toolbar's size, which AdjustLocationToFitPlugin also
            // relies on when placing the image toolbar.
            var miniToolBarRect = new Rect(miniToolBarPosition.X, miniToolBarPosition.Y, this.radRichTextBox.SelectionMiniToolBar.Width, this.radRichTextBox.SelectionMiniToolBar.Height);
            return miniToolBarRect;
        }

        public void HideMiniToolBars()
        {
            this.HideSelectionMiniToolBar();
            this.HideImageMiniToolBar();
        }

        public void HideImageMiniToolBar()
        {
            // The shown flags keep the hide methods from calling Hide again on a toolbar this
            // manager has not shown.
            if (this.isImageMiniToolBarShown && this.radRichTextBox.ImageMiniToolBar != null)
            {
                this.radRichTextBox.ImageMiniToolBar.Hide();
                this.isImageMiniToolBarShown = false;
            }
        }

        public void HideSelectionMiniToolBar()
        {
            if (this.isSelectionMiniToobarShown && this.radRichTextBox.SelectionMiniToolBar != null)
            {
                this.radRichTextBox.SelectionMiniToolBar.Hide();
                this.isSelectionMiniToobarShown = false;
            }
        }
    }
}
