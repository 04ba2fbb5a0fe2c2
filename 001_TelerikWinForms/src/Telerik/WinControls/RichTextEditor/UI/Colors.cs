/*
 * Opaque named colors, plus Transparent, with each getter building a fresh value on every call.
 * Color's own named properties forward here, so both sets give the same values.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Named colors of the editor's UI layer.
    /// </summary>
    public static class Colors
    {
        /// <summary>
        /// White channels at alpha 0: this draws nothing, yet it differs from Color.Empty and is
        /// not IsEmpty.
        /// </summary>
        public static Color Transparent { get { return Color.FromArgb(0, 255, 255, 255); } }
        public static Color Black { get { return Color.FromArgb(255, 0, 0, 0); } }
        public static Color DarkBlue { get { return Color.FromArgb(255, 0, 0, 139); } }
        public static Color Magenta { get { return Color.FromArgb(255, 255, 0, 255); } }
        public static Color Purple { get { return Color.FromArgb(255, 128, 0, 128); } }
        public static Color White { get { return Color.FromArgb(255, 255, 255, 255); } }
        public static Color Red { get { return Color.FromArgb(255, 255, 0, 0); } }
        public static Color Green { get { return Color.FromArgb(255, 0, 128, 0); } }
        public static Color Blue { get { return Color.FromArgb(255, 0, 0, 255); } }
        public static Color Cyan { get { return Color.FromArgb(255, 0, 255, 255); } }
        public static Color Yellow { get { return Color.FromArgb(255, 255, 255, 0); } }
        public static Color Gray { get { return Color.FromArgb(255, 128, 128, 128); } }
        /// <summary>
        /// DarkGray (169) is lighter than Gray (128), and DimGray (105) is the darkest of the
        /// grays.
        /// </summary>
        public static Color LightGray { get { return Color.FromArgb(255, 211, 211, 211); } }
        public static Color DarkGray { get { return Color.FromArgb(255, 169, 169, 169); } }
        public static Color DimGray { get { return Color.FromArgb(255, 105, 105, 105); } }
        public static Color Silver { get { return Color.FromArgb(255, 192, 192, 192); } }
        public static Color LightBlue { get { return Color.FromArgb(255, 173, 216, 230); } }
    }
}
