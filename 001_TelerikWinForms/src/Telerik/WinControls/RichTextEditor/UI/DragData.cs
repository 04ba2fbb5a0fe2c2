namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// What dragging one of the image adorner's handles does: resize (and which way each size
    /// changes, which edge stays put, whether the aspect ratio is kept) or rotate, and the angle
    /// of the resize cursor shown over it.
    /// </summary>
    internal class DragData
    {
        /// <summary>The direction of the handle's resize arrow, in degrees (0: horizontal).</summary>
        public double CursorAngle { get; set; }

        public DragType DragType { get; set; }

        /// <summary>-1, 0 or 1: how the width follows the horizontal drag.</summary>
        public int WidthChange { get; set; }

        /// <summary>-1, 0 or 1: how the height follows the vertical drag.</summary>
        public int HeightChange { get; set; }

        /// <summary>Sign of the horizontal shift of the frame while resizing (which edge stays fixed).</summary>
        public int HSignInverse { get; set; }

        /// <summary>Sign of the vertical shift of the frame while resizing.</summary>
        public int VSign { get; set; }

        /// <summary>Whether the corner handles keep the aspect ratio.</summary>
        public bool PreserveRatio { get; set; }
    }

    /// <summary>The kinds of mouse cursor the adorner asks for.</summary>
    public enum CursorType
    {
        Default,
        Move,
        Resize,
        Rotate,
    }

    /// <summary>Shows a mouse cursor of the given kind (the adorner's cursor host).</summary>
    public interface ICursor
    {
        void Show(CursorType cursorType);
    }
}
