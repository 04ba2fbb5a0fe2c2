using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// A comment on a range of the document: who wrote it and its own small document (the body).
    /// </summary>
    public class Comment
    {
        public Comment()
        {
            this.Body = new RadDocument();
        }

        public Comment(RadDocument body)
        {
            this.Body = body;
        }

        [XamlSerializable]
        public string Author { get; set; }

        [XamlSerializable]
        public string Initials { get; set; }

        /// <summary>The name the RTF reader gives the comment (its \atnid): the author's initials.</summary>
        public string Name
        {
            get { return this.Initials; }
            set { this.Initials = value; }
        }

        [XamlSerializable]
        public System.DateTime Date { get; set; }

        [XamlCompositePropertySerializable]
        public RadDocument Body { get; set; }

        /// <summary>
        /// The plain text of the comment.
        /// </summary>
        public string Content
        {
            get { return this.Body != null ? this.Body.GetText() : string.Empty; }
        }

        /// <summary>
        /// The colours the editor shows this comment with (the editor may change them in its CommentShowing event).
        /// </summary>
        public CommentAppearanceSettings InitializeCommentSettingsFromPresenter(IDocumentEditorPresenterContainer presenter)
        {
            RadRichTextBox editor = presenter as RadRichTextBox;
            return editor != null ? editor.GetApperanceSettingsForComment(this) : new CommentAppearanceSettings();
        }

        public Comment CreateDeepCopy()
        {
            return new Comment(this.Body != null ? this.Body.CreateDeepCopy() as RadDocument : null)
            {
                Author = this.Author,
                Initials = this.Initials,
                Date = this.Date
            };
        }
    }
}
