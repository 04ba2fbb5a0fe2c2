/*
 * Keeps one boxed object for each ElementVisibility value, so callers that need an object get the
 * same shared instance instead of a new box each time.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinControls;

namespace Telerik.WinForms.Documents.Layout
{
    static class VisibilityBoxes
    {
        internal static object VisibleBox = ElementVisibility.Visible;
        internal static object HiddenBox = ElementVisibility.Hidden;
        internal static object CollapsedBox = ElementVisibility.Collapsed;

        /// <summary>
        /// Any value other than Visible or Hidden maps to the collapsed box.
        /// </summary>
        internal static object Box(ElementVisibility value)
        {
            if (value == ElementVisibility.Visible)
            {
                return VisibleBox;
            }
            if (value == ElementVisibility.Hidden)
            {
                return HiddenBox;
            }
            return CollapsedBox;
        }
    }
}
