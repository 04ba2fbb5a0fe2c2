namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// The system colours (as the editor's Color), read from System.Drawing.SystemColors.
    /// </summary>
    public static class SystemColors
    {
        public static Color ControlText { get { return From(System.Drawing.SystemColors.ControlText); } }
        public static Color ActiveBorderColor { get { return From(System.Drawing.SystemColors.ActiveBorder); } }
        public static Color ActiveCaptionColor { get { return From(System.Drawing.SystemColors.ActiveCaption); } }
        public static Color ActiveCaptionTextColor { get { return From(System.Drawing.SystemColors.ActiveCaptionText); } }
        public static Color AppWorkspaceColor { get { return From(System.Drawing.SystemColors.AppWorkspace); } }
        public static Color DesktopColor { get { return From(System.Drawing.SystemColors.Desktop); } }
        public static Color GrayTextColor { get { return From(System.Drawing.SystemColors.GrayText); } }
        public static Color HighlightColor { get { return From(System.Drawing.SystemColors.Highlight); } }
        public static Color HighlightTextColor { get { return From(System.Drawing.SystemColors.HighlightText); } }
        public static Color InactiveBorderColor { get { return From(System.Drawing.SystemColors.InactiveBorder); } }
        public static Color InactiveCaptionColor { get { return From(System.Drawing.SystemColors.InactiveCaption); } }
        public static Color InactiveCaptionTextColor { get { return From(System.Drawing.SystemColors.InactiveCaptionText); } }
        public static Color InfoTextColor { get { return From(System.Drawing.SystemColors.InfoText); } }
        public static Color MenuColor { get { return From(System.Drawing.SystemColors.Menu); } }
        public static Color MenuTextColor { get { return From(System.Drawing.SystemColors.MenuText); } }
        public static Color ScrollBarColor { get { return From(System.Drawing.SystemColors.ScrollBar); } }
        public static Color WindowColor { get { return From(System.Drawing.SystemColors.Window); } }
        public static Color WindowFrameColor { get { return From(System.Drawing.SystemColors.WindowFrame); } }
        public static Color WindowTextColor { get { return From(System.Drawing.SystemColors.WindowText); } }

        private static Color From(System.Drawing.Color color)
        {
            return Color.FromArgb(color.A, color.R, color.G, color.B);
        }
    }
}
