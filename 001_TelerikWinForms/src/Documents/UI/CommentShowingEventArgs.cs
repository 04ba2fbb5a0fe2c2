using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// Raised before a comment is shown; handlers may change or replace its appearance settings.
    /// </summary>
    public class CommentShowingEventArgs : EventArgs
    {
        public CommentShowingEventArgs(Comment comment, CommentAppearanceSettings appearanceSettings)
        {
            this.Comment = comment;
            this.AppearanceSettings = appearanceSettings;
        }

        public Comment Comment { get; private set; }

        public CommentAppearanceSettings AppearanceSettings { get; set; }
    }
}
