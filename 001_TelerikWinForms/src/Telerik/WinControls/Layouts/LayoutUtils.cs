// Stands in for the right-to-left helper of the Telerik WinControls core's layout utilities
// (Telerik.WinControls.Layouts.LayoutUtils); only the editor (001) calls it.
using System.Drawing;

namespace Telerik.WinControls.Layouts
{
    internal static class LayoutUtils
    {
        /// <summary>Mirrors a rectangle horizontally within the bounds (for right-to-left layout).</summary>
        public static RectangleF RTLTranslateNonRelative(RectangleF rect, RectangleF bounds)
        {
            return new RectangleF(bounds.Left + bounds.Right - rect.Right, rect.Y, rect.Width, rect.Height);
        }
    }
}
