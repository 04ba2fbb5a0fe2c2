using System;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model.Notes
{
    /// <summary>
    /// A footnote's or endnote's content: its own body document, which starts with the note's reference mark,
    /// and an optional custom mark that replaces the automatic number.
    /// </summary>
    public class Note
    {
        private RadDocument body;
        private bool isFootnote = true;

        public event EventHandler BodyChanged;

        /// <summary>
        /// Raised when the body's content changes, so the reference in the main document is laid out again.
        /// </summary>
        public event EventHandler BodyContentChanged;

        public RadDocument Body
        {
            get
            {
                return this.body;
            }
            set
            {
                if (this.body == value)
                {
                    return;
                }

                if (this.body != null)
                {
                    this.body.ContentChanged -= this.OnBodyContentChanged;
                }

                this.body = value;
                if (this.body != null)
                {
                    this.body.ContentChanged += this.OnBodyContentChanged;
                }

                EventHandler handler = this.BodyChanged;
                if (handler != null)
                {
                    handler(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// The end marker in the main document that holds this note.
        /// </summary>
        public NoteRangeEndBase AssociatedRangeEnd { get; internal set; }

        /// <summary>
        /// The mark shown instead of the number; null or empty for a numbered note.
        /// </summary>
        public string CustomMark { get; set; }

        /// <summary>
        /// Whether this is a footnote (else an endnote): the kind of the range end that holds it, or, before it
        /// stands in a document, the kind it was created as.
        /// </summary>
        public bool IsFootnote
        {
            get { return this.AssociatedRangeEnd != null ? this.AssociatedRangeEnd is FootnoteRangeEnd : this.isFootnote; }
            internal set { this.isFootnote = value; }
        }

        /// <summary>The document the note stands in (that of its range end); null before it is inserted.</summary>
        public RadDocument Document
        {
            get { return this.AssociatedRangeEnd == null ? null : this.AssociatedRangeEnd.GetRootDocument(); }
        }

        public bool HasCustomMark
        {
            get { return !string.IsNullOrEmpty(this.CustomMark); }
        }

        public static Note CreateDefaultFootnote()
        {
            return CreateNote(RadDocumentDefaultStyles.FootnoteTextStyleName, RadDocumentDefaultStyles.FootnoteReferenceStyleName, null, null);
        }

        public static Note CreateDefaultEndnote()
        {
            return CreateNote(RadDocumentDefaultStyles.EndnoteTextStyleName, RadDocumentDefaultStyles.EndnoteReferenceStyleName, null, null);
        }

        public static Note CreateCustomMarkFootnote(string customMark, FontFamily fontFamily)
        {
            return CreateNote(RadDocumentDefaultStyles.FootnoteTextStyleName, RadDocumentDefaultStyles.FootnoteReferenceStyleName, customMark, fontFamily);
        }

        public static Note CreateCustomMarkEndnote(string customMark, FontFamily fontFamily)
        {
            return CreateNote(RadDocumentDefaultStyles.EndnoteTextStyleName, RadDocumentDefaultStyles.EndnoteReferenceStyleName, customMark, fontFamily);
        }

        /// <summary>
        /// A note whose body is a copy of this one's and that has the same custom mark.
        /// </summary>
        public Note CreateDeepCopy()
        {
            Note copy = new Note();
            copy.CustomMark = this.CustomMark;
            copy.IsFootnote = this.IsFootnote;
            if (this.body != null)
            {
                copy.Body = (RadDocument)this.body.CreateDeepCopy();
            }

            return copy;
        }

        /// <summary>
        /// A body of one paragraph in the note text style: the reference mark (the number or the custom mark, in
        /// the reference style) and a space after which the note's text is typed.
        /// </summary>
        private static Note CreateNote(string textStyleName, string referenceStyleName, string customMark, FontFamily fontFamily)
        {
            Note note = new Note();
            note.CustomMark = customMark;
            note.IsFootnote = textStyleName == RadDocumentDefaultStyles.FootnoteTextStyleName;

            Span markSpan = new Span(string.IsNullOrEmpty(customMark) ? MarkRangeStartBase.DEFAULT_TEXT : customMark);
            markSpan.StyleName = referenceStyleName;
            if (fontFamily != null)
            {
                markSpan.FontFamily = fontFamily;
            }

            NoteReferenceMarkStart markStart = new NoteReferenceMarkStart();
            NoteReferenceMarkEnd markEnd = new NoteReferenceMarkEnd();
            markEnd.PairWithStart(markStart);

            Paragraph paragraph = new Paragraph();
            paragraph.StyleName = textStyleName;
            paragraph.Inlines.Add(markStart);
            paragraph.Inlines.Add(markSpan);
            paragraph.Inlines.Add(markEnd);
            paragraph.Inlines.Add(new Span(" "));

            Section section = new Section();
            section.Blocks.Add(paragraph);

            RadDocument body = new RadDocument();
            body.Sections.Add(section);
            note.Body = body;
            return note;
        }

        private void OnBodyContentChanged(object sender, EventArgs e)
        {
            EventHandler handler = this.BodyContentChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }
}
