using System;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Attaching mouse-down handlers to the editor's elements from outside the element (the
    /// handlers run when the primary button goes down on the element).
    /// </summary>
    public static class Mouse
    {
        /// <summary>Where the mouse pointer is now, relative to the element's top-left corner.</summary>
        public static Point GetPosition(RadElement relativeTo)
        {
            System.Windows.Forms.Control control = relativeTo != null && relativeTo.ElementTree != null ? relativeTo.ElementTree.Control : null;
            if (control == null)
            {
                return new Point(0, 0);
            }

            System.Drawing.Point client = control.PointToClient(System.Windows.Forms.Control.MousePosition);
            System.Drawing.Rectangle bounds = relativeTo.ControlBoundingRectangle;
            return new Point(client.X - bounds.X, client.Y - bounds.Y);
        }

        public static void AddMouseDownHandler(UIElement element, EventHandler<MouseButtonEventArgs> handler)
        {
            if (element != null && handler != null)
            {
                element.MouseLeftButtonDown += handler;
            }
        }

        public static void RemoveMouseDownHandler(UIElement element, EventHandler<MouseButtonEventArgs> handler)
        {
            if (element != null && handler != null)
            {
                element.MouseLeftButtonDown -= handler;
            }
        }
    }
}
