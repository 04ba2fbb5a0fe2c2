using Telerik.WinControls.Layouts; using System; using System.Collections.Generic; using System.Windows.Forms; using Drawing = System.Drawing; using Telerik.WinForms.Documents.Layout; namespace Telerik.WinControls.RichTextEditor.UI { 
/// <summary> 
/// Represents an element that allows dragging with the mouse. 
/// </summary> 
public class ResizeThumb : FrameworkElement { 
#region Fields

 private bool isRotateThumb;
 private bool isDragging;
 private Drawing.PointF previousDragPoint;
 /// <summary>
 /// This is the inverse transform captured at press. Every move of the drag is mapped through it,
 /// so all points share one coordinate space even if the element transform changes mid-drag.
 /// </summary>
 private RadMatrix initialTransform;

 #endregion


 #region Events

 /// <summary> 
/// Raised when a Thumb receives focus and mouse capture after being pressed. 
/// </summary> 
public event EventHandler<DragStartedEventArgs> DragStarted;
 /// <summary> 
/// Raised one or more times, as mouse position changes, after a Thumb has received focus and mouse capture. 
/// </summary> 
public event EventHandler<DragDeltaEventArgs> DragDelta;
 /// <summary> 
/// Raised when a Thumb loses mouse capture in Drag mode. 
/// </summary> 
public event EventHandler<DragCompletedEventArgs> DragCompleted;
 #endregion

 #region Methods

 /// <summary> 
/// Initializes fields of the element. 
/// </summary> 
protected override void InitializeFields() { base.InitializeFields();

 // The thumb handles its own mouse input and does not pass it to the parent.
 this.ShouldHandleMouseInput = true;
 this.NotifyParentOnMouseInput = false; }
 /// <summary> 
/// Raises the <see cref="DragStarted"/> event. 
/// </summary> 
/// <param name="e"></param> 
protected virtual void OnDragStarted(DragStartedEventArgs e) { var handler = this.DragStarted;
 if (handler != null) { handler(this, e); } }
 /// <summary> 
/// Raises the <see cref="DragDelta"/> event. 
/// </summary> 
/// <param name="e"></param> 
protected virtual void OnDragDelta(DragDeltaEventArgs e) { var handler = this.DragDelta;
 if (handler != null) { handler(this, e); } }
 /// <summary> 
/// Raises the <see cref="DragCompleted"/> event. 
/// </summary> 
/// <param name="e"></param> 
protected virtual void OnDragCompleted(DragCompletedEventArgs e) { var handler = this.DragCompleted;
 if (handler != null) { handler(this, e); } }
 #endregion

 protected override void OnMouseDown(MouseEventArgs e) { base.OnMouseDown(e);
 // Only the left button starts a drag, and a second press during a drag is ignored.
 if (!this.isDragging && (e.Button == MouseButtons.Left)) { this.isDragging = true;
 // Capture keeps moves and the release arriving even when the pointer leaves the thumb.
 this.CaptureMouse();

 var transform = this.TotalTransform;
 transform.Invert();

 // The inverted transform maps the event position into element coordinates before it is reported.
 var point = transform.TransformPoint(new Drawing.PointF(e.X, e.Y));

 this.previousDragPoint = point;
 this.initialTransform = transform;

 this.OnDragStarted(new DragStartedEventArgs(point.X, point.Y));
 ((MouseButtonEventArgs)e).Handled = true; } }
 protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e);
 if (this.isDragging) { this.ReleaseMouseCapture();
 this.isDragging = false;
 // The completion always reports zero change, so listeners have to add up the DragDelta values
 // themselves.
 this.OnDragCompleted(new DragCompletedEventArgs(0, 0, false));
 ((MouseButtonEventArgs)e).Handled = true; } }
 protected override void OnMouseMove(MouseEventArgs e) { base.OnMouseMove(e);
 if (this.isDragging) { var transform = this.TotalTransform;
 transform.Invert();

 var point = this.initialTransform.TransformPoint(new Drawing.PointF(e.X, e.Y));

 // Deltas are measured from the previous move, not from the press. For example, a press at x = 10
 // followed by moves to 13 and then 15 gives deltas of 3 and then 2.
 double deltaX = point.X - this.previousDragPoint.X;
 double deltaY = point.Y - this.previousDragPoint.Y;

 this.previousDragPoint = point;

 // The thumb must have a parent here. The repaint is requested before listeners get the delta.
 this.Parent.Invalidate();

 this.OnDragDelta(new DragDeltaEventArgs((float)deltaX, (float)deltaY));
 ((MouseButtonEventArgs)e).Handled = true; } }
 public TableCellLayoutBox CellBox { get; set; }
 public double MinCanvasTop { get; set; }
 public double MinCanvasLeft { get; set; }
 public double MaxCanvasLeft { get; set; }
 public int LeftColumnIndex { get; set; }
 public float RightColumnWidth { get; set; }
 public float StartDragValue { get; set; }
 public double ResizeThumbDrag { get; set; }
 public float LeftColumnWidth { get; set; }
 public float AccumulatedDelta { get; set; }
 public bool IsLeftBorder { get; set; }
 public Cursor CursorType { get { return Cursor; } set { Cursor = value; } }
 public override bool HitTest(Drawing.Point point) { bool result = base.HitTest(point);
 return result; } } 
} 
