namespace Telerik.WinControls.RichTextEditor.UI
{
    public partial class UIElement
    {
        /// <summary>
        /// The part of the control to repaint when this element changes: its bounds in control
        /// coordinates. Elements that paint outside their bounds (a page with its caret at the
        /// edge) return a larger area.
        /// </summary>
        public virtual System.Drawing.Rectangle GetInvalidateBounds()
        {
            return this.ControlBoundingRectangle;
        }

        /// <summary>Repaints the area GetInvalidateBounds gives.</summary>
        public new void Invalidate()
        {
            if (this.ElementTree != null && this.ElementTree.Control != null && this.ElementTree.Control.IsHandleCreated)
            {
                this.ElementTree.Control.Invalidate(this.GetInvalidateBounds());
            }
        }
    }
}
