using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Layout
{
    public static class ExtensionMethods
    {
        /// <summary>
        /// The same four widths as a UI thickness.
        /// </summary>
        public static Thickness ToThickness(this Padding padding)
        {
            return new Thickness(padding.Left, padding.Top, padding.Right, padding.Bottom);
        }
    }
}
