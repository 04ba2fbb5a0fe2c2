using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// The colours a comment is shown with: its balloon, the balloon's border and the highlight of the commented
    /// text.
    /// </summary>
    public class CommentAppearanceSettings
    {
        public CommentAppearanceSettings()
        {
            this.BackgroundColor = DocumentDefaultSettings.COMMENT_DEFAULT_BACKGROUND;
            this.BorderColor = DocumentDefaultSettings.COMMENT_DEFAULT_BORDER;
            this.HighlightColor = DocumentDefaultSettings.COMMENT_DEFAULT_HIGHLIGHT;
        }

        public Color BackgroundColor { get; set; }
        public Color BorderColor { get; set; }
        public Color HighlightColor { get; set; }

        public System.Drawing.Brush BackgroundBrush
        {
            get { return new System.Drawing.SolidBrush(this.BackgroundColor); }
        }

        public System.Drawing.Brush BorderBrush
        {
            get { return new System.Drawing.SolidBrush(this.BorderColor); }
        }
    }
}
