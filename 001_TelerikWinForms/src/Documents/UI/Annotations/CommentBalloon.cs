using System;
using System.Drawing;
using Telerik.WinControls;
using Telerik.WinControls.Paint;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;
using SizeF = System.Drawing.SizeF;
using RectangleF = System.Drawing.RectangleF;
using PointF = System.Drawing.PointF;

namespace Telerik.WinForms.Documents.UI.Annotations
{
    /// <summary>
    /// The balloon of a comment in the comments pane: a header with the author and the date,
    /// and below it an editor over the comment's body. The editor is read-only while the balloon
    /// is (the comments layer binds this to the main editor's read-only state).
    /// </summary>
    public class CommentBalloon : FrameworkElement
    {
        public static readonly RadProperty IsReadOnlyProperty = RadProperty.Register(
            "IsReadOnly", typeof(bool), typeof(CommentBalloon), new RadPropertyMetadata(false, OnIsReadOnlyChanged));

        /// <summary>The space above the body editor that the header takes, in pixels.</summary>
        private const float HeaderHeight = 18f;
        private const float ContentPadding = 4f;

        private Comment comment;

        public CommentBalloon()
        {
            this.CommentRichTextBox = new RadRichTextBox();
            this.CommentRichTextBox.IsSpellCheckingEnabled = false;
            this.CommentRichTextBox.IsSelectionMiniToolBarEnabled = false;
            this.CommentRichTextBox.LayoutMode = DocumentLayoutMode.Flow;
            this.Children.Add(this.CommentRichTextBox);
        }

        /// <summary>The editor of the comment's body.</summary>
        public RadRichTextBox CommentRichTextBox { get; private set; }

        public bool IsReadOnly
        {
            get { return (bool)this.GetValue(IsReadOnlyProperty); }
            set { this.SetValue(IsReadOnlyProperty, value); }
        }

        /// <summary>Set when the balloon got the keyboard focus since it was last shown.</summary>
        public bool HasReceivedFocus { get; set; }

        public Comment Comment
        {
            get
            {
                return this.comment;
            }
            set
            {
                if (this.comment == value)
                {
                    return;
                }

                this.comment = value;
                this.CommentRichTextBox.Document = value != null && value.Body != null ? value.Body : new RadDocument();
                this.Invalidate();
            }
        }

        /// <summary>The header: author (or initials) and the date of the comment.</summary>
        public string HeaderText
        {
            get
            {
                if (this.comment == null)
                {
                    return string.Empty;
                }

                string author = !string.IsNullOrEmpty(this.comment.Author) ? this.comment.Author : this.comment.Initials;
                return this.comment.Date == default(DateTime)
                    ? author ?? string.Empty
                    : (author ?? string.Empty) + "  " + this.comment.Date.ToString("g", System.Globalization.CultureInfo.CurrentCulture);
            }
        }

        /// <summary>Puts the keyboard focus into the comment's body (the caret at its end).</summary>
        public void FocusComment()
        {
            this.HasReceivedFocus = true;
            if (this.CommentRichTextBox.Document != null)
            {
                this.CommentRichTextBox.Document.CaretPosition.MoveToLastPositionInDocument();
            }

            this.CommentRichTextBox.Focus();
        }

        private static void OnIsReadOnlyChanged(RadObject sender, RadPropertyChangedEventArgs e)
        {
            CommentBalloon balloon = (CommentBalloon)sender;
            balloon.CommentRichTextBox.IsReadOnly = (bool)e.NewValue;
        }

        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            SizeF size = base.ArrangeOverride(finalSize);
            float width = Math.Max(0, finalSize.Width - 2 * ContentPadding);
            float height = Math.Max(0, finalSize.Height - HeaderHeight - ContentPadding);
            this.CommentRichTextBox.Arrange(new RectangleF(ContentPadding, HeaderHeight, width, height));
            return size;
        }

        protected override void PaintElement(IGraphics graphics, float angle, SizeF scale)
        {
            base.PaintElement(graphics, angle, scale);
            RadGdiGraphics gdi = graphics as RadGdiGraphics;
            string header = this.HeaderText;
            if (gdi == null || string.IsNullOrEmpty(header))
            {
                return;
            }

            using (Font font = new Font(SystemFonts.DefaultFont.FontFamily, 7.5f, System.Drawing.FontStyle.Bold))
            {
                gdi.Graphics.DrawString(header, font, Brushes.Black, new PointF(ContentPadding, 2f));
            }
        }
    }
}
