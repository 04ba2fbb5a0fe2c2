/*
 * The pair of markers around the reference mark in a note's body. The start marker holds the
 * mark's text and writes it into the span that follows it. The end marker creates a start of the
 * same kind when it needs a new one.
 */
namespace Telerik.WinForms.Documents.Model.Notes
{
    /// <summary>
    /// Start of the reference mark inside a note's body: the span after it shows the note's number (MarkText),
    /// which the note's start marker in the main document keeps up to date.
    /// </summary>
    public class NoteReferenceMarkStart : MarkRangeStartBase
    {
        private string markText = DEFAULT_TEXT;

        public string MarkText
        {
            get
            {
                return this.markText;
            }
            set
            {
                // Setting the same text does nothing; a new value is written to the associated
                // span at once.
                if (this.markText != value)
                {
                    this.markText = value;
                    this.UpdateAssociatedSpan();
                }
            }
        }

        public override void UpdateAssociatedSpan()
        {
            Span span = this.AssociadedSpan;
            // Without an associated span, the text is only kept in the field and is written once
            // this method runs with a span present.
            if (span != null)
            {
                span.Text = this.markText;
            }
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new NoteReferenceMarkStart();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);
            // The field is copied, not the property, so copying writes nothing to any span.
            this.markText = ((NoteReferenceMarkStart)fromElement).markText;
        }
    }

    public class NoteReferenceMarkEnd : MarkRangeEndBase
    {
        protected override AnnotationRangeStart CreateRangeStartInstance()
        {
            // A new start made for this end is a reference-mark start, so both ends of the pair
            // stay of the reference-mark kind.
            return new NoteReferenceMarkStart();
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new NoteReferenceMarkEnd();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
