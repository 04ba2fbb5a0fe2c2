/*
 * Shows a draggable table handle and a dashed outline that follows the mouse while a table is
 * being moved. Drag state is shared with the presenter through its TableAdornerInfo. A left press
 * on the icon selects the table, records the start point and, if the document allows editing,
 * starts dragging. Starting a drag captures the mouse on the icon and draws the outline at the
 * table's measured size. Mouse move and wheel events then reposition the outline, clamped to the
 * section. Releasing either button ends the drag and, if the mouse travelled far enough, sets
 * DropPosition, whose change event hands the move on to its subscribers.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableMovement;
using Telerik.WinControls.RichTextEditor.UI;
using System.Windows;
using System.Drawing;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.RichTextEditor;
using Size = System.Drawing.Size;
using SizeF = Telerik.WinForms.Documents.Model.SizeF;
using RectangleF = Telerik.WinForms.Documents.Model.RectangleF;
using Line = Telerik.WinControls.RichTextEditor.UI.Line;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class TableAdorner : FrameworkElement
    {
        /// <summary>
        /// This translation positions the handle icon, while translateRectangleTransform moves the
        /// canvas holding the four dashed lines.
        /// </summary>
        public TranslateTransform rectangleIconTranslate;
        public TranslateTransform translateRectangleTransform;

        /// <summary>
        /// moveGrid holds both the lines canvas and the icon, so collapsing it hides the whole
        /// adorner at once.
        /// </summary>
        private Canvas moveGrid;
        private Canvas linesGrid;
        private Line line1, line2, line3, line4;
        internal TableAdornerIcon adornerIcon;

        DocumentPrintLayoutPresenter printPresenter;
        DocumentWebLayoutPresenter webPresenter;
        TableAdornerInfo info;
        RectangleF tableRectangle;
        UILayerUpdateContext context;

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.rectangleIconTranslate = new TranslateTransform();
            this.translateRectangleTransform = new TranslateTransform();
            // Both transforms share one handler. Any change to X or Y re-applies the render
            // transforms of the icon and the lines canvas, and that is what makes them move.
            this.rectangleIconTranslate.PropertyChanged += translateTransform_PropertyChanged;
            this.translateRectangleTransform.PropertyChanged += translateTransform_PropertyChanged;

            line1 = new Line();
            line1.Stroke = new SolidBrush(Colors.Black);
            // Each line is dashed with dashes 4 long and gaps 2.5 long. The four lines later form
            // the outline's four edges.
            line1.StrokeDashArray = new DoubleCollection() { 4, 2.5 };

            line2 = new Line();
            line2.Stroke = new SolidBrush(Colors.Black);
            line2.StrokeDashArray = new DoubleCollection() { 4, 2.5 };

            line3 = new Line();
            line3.Stroke = new SolidBrush(Colors.Black);
            line3.StrokeDashArray = new DoubleCollection() { 4, 2.5 };

            line4 = new Line();
            line4.Stroke = new SolidBrush(Colors.Black);
            line4.StrokeDashArray = new DoubleCollection() { 4, 2.5 };

            this.adornerIcon = new TableAdornerIcon();

            adornerIcon.RenderTransform = rectangleIconTranslate;
            this.moveGrid = new Canvas();
            this.linesGrid = new Canvas();

            this.linesGrid.RenderTransform = translateRectangleTransform;


            this.Children.Add(this.moveGrid);
            this.moveGrid.Children.Add(this.linesGrid);

            this.linesGrid.Children.Add(line1);
            this.linesGrid.Children.Add(line2);
            this.linesGrid.Children.Add(line3);
            this.linesGrid.Children.Add(line4);

            this.moveGrid.Children.Add(this.adornerIcon);

            // This must come after adornerIcon is created, because the setter writes the cursor
            // onto the icon.
            this.CursorType = Cursors.Hand;

            // All mouse handling is attached to the icon. Once the icon captures the mouse, move
            // and button-up events reach these handlers even outside it.
            this.adornerIcon.MouseLeftButtonDown += MoveGridMouseLeftButtonDown;
            this.adornerIcon.MouseLeftButtonUp += MoveGridMouseLeftButtonUp;
            this.adornerIcon.MouseRightButtonUp += MoveGridMouseRightButtonUp;
            this.adornerIcon.MouseMove += MoveGridMouseMove;
            this.adornerIcon.MouseWheel += MoveMouseWheel;
        }

        void translateTransform_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            this.adornerIcon.UpdateRenderTransform();
            this.linesGrid.UpdateRenderTransform();
        }
       
        Cursor cursorType;
        public Cursor CursorType
        {
            get
            {
                return this.cursorType;
            }

            // The icon is updated only when the value actually changes.
            set
            {
                if (this.cursorType != value)
                {
                    this.cursorType = value;
                    this.adornerIcon.Cursor = value;
                }
            }
        }

        public Telerik.WinForms.Documents.Model.Table AssociatedTable
        {
            get;
            set;
        }
    
        /// <summary>
        /// This constructor leaves info unset. Only the print and web constructors fill it, from
        /// their presenter's shared TableAdornerInfo.
        /// </summary>
        public TableAdorner(UILayerUpdateContext context, TableMovementUILayer movementLayer)
        {
            this.movementLayer = movementLayer;
            this.context = context;
        }

        public TableAdorner(DocumentPrintLayoutPresenter printPresenter, UILayerUpdateContext context, TableMovementUILayer movementLayer) : this(context, movementLayer)
        {
            this.printPresenter = printPresenter;
            info = this.printPresenter.TableAdornerInfo;
        }


        public TableAdorner(DocumentWebLayoutPresenter webPresenter, UILayerUpdateContext context, TableMovementUILayer movementLayer) : this(context, movementLayer )
        {
            this.webPresenter = webPresenter;
            info = this.webPresenter.TableAdornerInfo;
        }

        public void StopTableAdornerDragging()
        {
            DragCompleted();
        }

        /// <summary>
        /// Releases any earlier capture and forgets it, so that a new drag does not leave a stale
        /// capture grid behind. It does nothing when info or CaptureGrid is null.
        /// </summary>
        public void StopCapturing()
        {
            if (info != null && info.CaptureGrid != null)
            {
                info.CaptureGrid.ReleaseMouseCapture();
                info.CaptureGrid = null;
            }
        }

        /// <summary>
        /// Marks the shared state as dragging and draws a closed rectangle the size of the table's
        /// last measured layout. For 300x120, the lines run (0,0)-(300,0), (300,0)-(300,120),
        /// (300,120)-(0,120) and (0,120)-(0,0), relative to the lines canvas.
        /// </summary>
        public void DragStarted(MouseButtonEventArgs e)
        {
            info.IsDragging = true;
            SizeF size = info.CurrentTableBox.LastMeasuredSize;
            SetLine(line1, 0, 0, size.Width, 0);
            SetLine(line2, size.Width, 0, size.Width, size.Height);
            SetLine(line3, size.Width, size.Height, 0, size.Height);
            SetLine(line4, 0, size.Height, 0, 0);
        }

        public void StartDragging(MouseButtonEventArgs e)
        {
            // The old capture is released first. The outline is then shown and placed at the
            // table, and the icon captures the mouse and is stored as CaptureGrid so that
            // StopCapturing can release it later.
            StopCapturing();
            ShowMovementLines();
            this.Show();
            this.adornerIcon.CaptureMouse();
            info.CaptureGrid = this.adornerIcon;

            DragStarted(e);
        }

        /// <summary>
        /// Replaces the context that later positioning reads the view offset and current section
        /// box from.
        /// </summary>
        internal void UpdateContext(UILayerUpdateContext context)
        {
            this.context = context;
        }

        /// <summary>
        /// Selects the whole table from the start to the end of its document element. When the
        /// table is not the first block of its parent, the selection is widened by one position on
        /// each side.
        /// </summary>
        internal void SelectTable()
        {
            currentTableBox = info.CurrentTableBox;
            RadRichTextBox radRichTextBox = context.Presenter.Owner as RadRichTextBox;
            RadDocument doc = radRichTextBox.Document;

            DocumentPosition start = new DocumentPosition(doc);
            start.MoveToStartOfDocumentElement(currentTableBox.AssociatedTable);
            DocumentPosition end = new DocumentPosition(doc);
            end.MoveToEndOfDocumentElement(currentTableBox.AssociatedTable);
            IBlockContainer parent = currentTableBox.AssociatedTable.Parent as IBlockContainer;
            if (parent.Blocks.First != currentTableBox.AssociatedTable)
            {
                start.MoveToPrevious();
                end.MoveToNext();
            }
            radRichTextBox.Document.Selection.Clear();
            radRichTextBox.Document.Selection.AddSelectionStart(start);
            radRichTextBox.Document.Selection.AddSelectionEnd(end);
        }

        public void StartTableAdornerDragging()
        {
            // Replays the drag with the mouse arguments stored in info.EventArgs by the last left
            // press on the icon.
            StartDragging(info.EventArgs);
            this.Cursor = Cursors.Hand;            
        }
        
        /// <summary>
        /// Hides the outline and the adorner and clears the owning presenter's table-dragging flag.
        /// CurrentTableBox is cleared only when IsDragging is already false, so callers that reset
        /// IsDragging first also drop the table box.
        /// </summary>
        void DragCompleted()
        {
            HideMovementLines();
            this.Hide();
            if (printPresenter != null)
            {
                printPresenter.MouseSelectionHandler.isTableDragging = false;
                if (!printPresenter.TableAdornerInfo.IsDragging)
                {
                    printPresenter.TableAdornerInfo.CurrentTableBox = null;
                }
            }
            else if (webPresenter != null)
            {
                webPresenter.MouseSelectionHandler.isTableDragging = false;
                if (!webPresenter.TableAdornerInfo.IsDragging)
                {
                    webPresenter.TableAdornerInfo.CurrentTableBox = null;
                }
            }
        }

        Telerik.WinForms.Documents.Layout.TableLayoutBox currentTableBox;

        /// <summary>
        /// Moves the outline to the mouse, offset by 12 pixels down and right, and keeps it inside
        /// the current section. Both rectangles are shifted into view coordinates by subtracting
        /// ViewOffset. For a section spanning 50..650, a table 200 wide and a mouse X of 500, the
        /// point 512 exceeds 450, so newX is 450. The left edge is tested first, so a point left of
        /// the section snaps to its left edge.
        /// </summary>
        public void DragDelta(MouseEventArgs e)
        {
            currentMousePosition = e.GetPosition(this);
            Point newPoint = new Point(currentMousePosition.X, currentMousePosition.Y);
            newPoint.X += 12;
            newPoint.Y += 12;

            RectangleF controlBoundingRectangle = context.CurrentSectionBox.ControlBoundingRectangle;
            controlBoundingRectangle.X = controlBoundingRectangle.X - this.context.ViewOffset.X;
            controlBoundingRectangle.Y = controlBoundingRectangle.Y - this.context.ViewOffset.Y;

            tableRectangle = info.CurrentTableBox.ControlBoundingRectangle;
            tableRectangle.X = tableRectangle.X - this.context.ViewOffset.X;
            tableRectangle.Y = tableRectangle.Y - this.context.ViewOffset.Y;

            float newX, newY;

            if (newPoint.X < controlBoundingRectangle.Left)
            {
                newX = controlBoundingRectangle.Left;
            }
            else if (newPoint.X > (controlBoundingRectangle.Right - tableRectangle.Width))
            {
                newX = controlBoundingRectangle.Right - tableRectangle.Width;
            }
            else
            {
                newX = (float)newPoint.X;
            }

            if (newPoint.Y < controlBoundingRectangle.Top)
            {
                newY = controlBoundingRectangle.Top;
            }
            else if (newPoint.Y > (controlBoundingRectangle.Bottom - tableRectangle.Height))
            {
                newY = controlBoundingRectangle.Bottom - tableRectangle.Height;
            }
            else
            {
                newY = (float)newPoint.Y;
            }

            this.translateRectangleTransform.X = newX;
            this.translateRectangleTransform.Y = newY;

            // A repaint is requested so the moved outline is drawn.
            if (this.Parent != null)
            {
                this.Parent.Invalidate();
            }
        }

        private void SetLine(Line line, float x1, float y1, float x2, float y2)
        {
            line.X1 = x1;
            line.Y1 = y1;
            line.X2 = x2;
            line.Y2 = y2;
        }

        void HideMovementLines()
        {
            line1.Visibility = ElementVisibility.Collapsed;
            line2.Visibility = ElementVisibility.Collapsed;
            line3.Visibility = ElementVisibility.Collapsed;
            line4.Visibility = ElementVisibility.Collapsed;
        }

        void ShowMovementLines()
        {
            line1.Visibility = ElementVisibility.Visible;
            line2.Visibility = ElementVisibility.Visible;
            line3.Visibility = ElementVisibility.Visible;
            line4.Visibility = ElementVisibility.Visible;
        }

        /// <summary>
        /// Places both the outline and the icon at the table's bounding-rectangle corner in view
        /// coordinates. The parent is invalidated only if moveGrid was not already visible.
        /// </summary>
        public void Show()
        {
            TableLayoutBox currentTableLayoutBox = info.CurrentTableBox;
            ElementVisibility previousVisibility = this.moveGrid.Visibility;
            this.moveGrid.Visibility = ElementVisibility.Visible;
            translateRectangleTransform.X = currentTableLayoutBox.BoundingRectangle.X - this.context.ViewOffset.X;
            translateRectangleTransform.Y = currentTableLayoutBox.BoundingRectangle.Y - this.context.ViewOffset.Y;
            this.rectangleIconTranslate.X = currentTableLayoutBox.BoundingRectangle.X - this.context.ViewOffset.X;
            this.rectangleIconTranslate.Y = currentTableLayoutBox.BoundingRectangle.Y - this.context.ViewOffset.Y; 
            if (this.Parent != null)
            {
                if (previousVisibility != this.moveGrid.Visibility)
                {
                    this.Parent.Invalidate();
                }
            }
        }

        /// <summary>
        /// Does nothing when the adorner is already collapsed, which avoids needless repaints.
        /// </summary>
        public void Hide()
        {
            if (this.moveGrid.Visibility != ElementVisibility.Collapsed)
            {
                this.moveGrid.Visibility = ElementVisibility.Collapsed;
                if (this.Parent != null)
                {
                    this.Parent.Invalidate();
                }
            }
        }

        private void MoveGridMouseMove(object sender, MouseEventArgs e)
        {
            if (info.IsDragging)
            {
                DragDelta(e);
            }
        }

        /// <summary>
        /// Wheel scrolling during a drag is handled like a move, so the outline keeps tracking the
        /// pointer.
        /// </summary>
        private void MoveMouseWheel(object sender, MouseEventArgs e)
        {
            if (info.IsDragging)
            {
                DragDelta(e);
            }
        }

        TableMovementUILayer movementLayer;

        /// <summary>
        /// Releasing the right button ends a drag in the same way as the left button.
        /// </summary>
        private void MoveGridMouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            this.MoveGridMouseLeftButtonUp(sender, e);
        }

        private void MoveGridMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // A press during a drag, or on a table whose layout box has been removed, cancels the
            // drag instead of starting a new one. Here DragCompleted runs while IsDragging is
            // still true, so CurrentTableBox is kept.
            if (info.IsDragging || info.CurrentTableBox.IsRemoved)
            {
                StopCapturing();
                this.StopTableAdornerDragging();
                info.IsDragging = false;
            }
            else
            {
                SelectTable();
                // The event arguments are stored for StartTableAdornerDragging, and the start
                // point is recorded relative to the owning RadRichTextBox for the distance check
                // on release.
                info.EventArgs = e;
                RadRichTextBox presenter = null;
                if (this.printPresenter != null)
                {
                    presenter = this.printPresenter.Owner;
                }
                else if (this.webPresenter != null)
                {
                    presenter = this.webPresenter.Owner;
                }
                startImageDragPosition = e.GetPosition(presenter);
                // The drag starts only when the document allows editing under its protection and
                // permission ranges. Otherwise the table is just selected.
                if (presenter.Document.CanExecuteRespectingRanges(Telerik.WinForms.Documents.RichTextBoxCommands.CanExecuteBehaviorInProtectedDocument.InPermissionRange,
                    true, true, true))
                {
                    this.StartDragging(e);
                }
            }
            // The press is always marked handled so it does not reach the editor underneath.
            e.Handled = true;
        }

        private void MoveGridMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            if (info.IsDragging)
            {
                // IsDragging is reset before DragCompleted runs, so the current table box is
                // cleared.
                info.IsDragging = false;
                this.StopTableAdornerDragging();
                StopCapturing();
                RadRichTextBox presenter = null;
                if (this.printPresenter != null)
                {
                    presenter = this.printPresenter.Owner;
                }
                else if (this.webPresenter != null)
                {
                    presenter = this.webPresenter.Owner;
                }
                Point position = e.GetPosition(presenter);

                // The drop counts only when the sum of the horizontal and vertical travel exceeds
                // 15 pixels. From (100,100), a release at (108,110) gives 18 and sets
                // DropPosition, while (105,105) gives 10 and leaves it unchanged.
                if (Math.Abs(this.startImageDragPosition.X - position.X) + Math.Abs(this.startImageDragPosition.Y - position.Y) > 15)
                {
                    info.DropPosition = presenter.ActiveEditorPresenter.GetDocumentPositionFromViewPoint(position);
                }
                e.Handled = true;
            }
        }

        Point currentMousePosition;
        Point startImageDragPosition;

        /// <summary>
        /// Any point counts as a hit while the adorner is visible. The point itself is not
        /// examined.
        /// </summary>
        public override bool HitTest(System.Drawing.Point point)
        {
            return this.Visibility == ElementVisibility.Visible;
        }
    }

    /// <summary>
    /// Drag state that the adorners and layers of one presenter share. It raises events when the
    /// section box or the drop position changes.
    /// </summary>
    class TableAdornerInfo
    {
        public bool WaitngForActiveLayer { get; set; }
        public bool IsDragging { get; set; }

        /// <summary>
        /// The set of movement layers that are involved at the moment. LostMouseCapture empties it.
        /// </summary>
        public HashSet<TableMovementUILayer> ActiveLayers;

        public TableAdornerInfo()
        {
            this.ActiveLayers = new HashSet<TableMovementUILayer>();
            this.WaitngForActiveLayer = false;
        }
        
        public TableLayoutBox CurrentTableBox { get; set; }
        public MouseButtonEventArgs EventArgs { get; set; }

        public FrameworkElement CaptureGrid { get; set; }
        
        Telerik.WinForms.Documents.Layout.SectionLayoutBox currentSectionLayoutBox;

        public event System.ComponentModel.PropertyChangedEventHandler CurrentSectionLayoutBoxChanged;

        /// <summary>
        /// The event is raised only when the section box actually changes.
        /// </summary>
        void OnCurrentSectionLayoutBoxChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args)
        {
            if (this.CurrentSectionLayoutBoxChanged != null)
            {
                this.CurrentSectionLayoutBoxChanged(sender, args);
            }
        }
        public Telerik.WinForms.Documents.Layout.SectionLayoutBox CurrentSectionLayoutBox
        {
            get
            {
                return currentSectionLayoutBox;
            }

            set
            {
                if (currentSectionLayoutBox != value)
                {
                    currentSectionLayoutBox = value;
                    OnCurrentSectionLayoutBoxChanged(this, new System.ComponentModel.PropertyChangedEventArgs("CurrentSectionLayoutBox"));
                }
            }
        }

        public bool IsTableMoveCompleted { get; set; }

        Telerik.WinForms.Documents.DocumentPosition dropPosition;

        public event System.ComponentModel.PropertyChangedEventHandler DropPositionChanged;

        /// <summary>
        /// IsTableMoveCompleted is reset to false only when something subscribes to
        /// DropPositionChanged, just before that event is raised.
        /// </summary>
        void OnDropPositionChanged(object sender, System.ComponentModel.PropertyChangedEventArgs args)
        {
            if (this.DropPositionChanged != null)
            {
                IsTableMoveCompleted = false;
                this.DropPositionChanged(sender, args);
            }
        }
        public Telerik.WinForms.Documents.DocumentPosition DropPosition
        {
            get
            {
                return dropPosition;
            }

            set
            {
                // The event is raised when no position was held before, or when the new value
                // differs under the != comparison.
                if (this.dropPosition == null || this.dropPosition != value)
                {
                    this.dropPosition = value;
                    OnDropPositionChanged(this, new System.ComponentModel.PropertyChangedEventArgs("DropPosition"));
                }
            }
        }

        /// <summary>
        /// Detaches itself from CaptureGrid.MouseUp, releases the capture, clears the active layers
        /// and ends dragging. CaptureGrid must be set when this runs.
        /// </summary>
        public void LostMouseCapture(object sender, MouseEventArgs e)
        {
            this.CaptureGrid.MouseUp -= LostMouseCapture;
            CaptureGrid.ReleaseMouseCapture();
            this.ActiveLayers.Clear();
            this.IsDragging = false;
        }
    }
}
