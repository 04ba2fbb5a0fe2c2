/*
 * End marker that owns a note and its body document and keeps the two linked both ways. Assigning
 * Note first detaches the old note by clearing its back-reference and unsubscribing. It then
 * stores the new note, gives start and end a shared annotation ID, and attaches the new note. When
 * the body's content changes, the start marker's layout is invalidated and the main document is
 * redrawn. When the body itself is replaced, it is reattached to the root document.
 */
using System;
using System.Windows.Markup;

namespace Telerik.WinForms.Documents.Model.Notes
{
    [ContentProperty("Note")]
    public abstract class NoteRangeEndBase : MarkRangeEndBase, IContainChildDocument
    {
        Note note;

        [XamlSerializable]
        /// <summary>The note this range end holds, with its content document.</summary>
        public RelatedNote RelatedNote
        {
            // Builds a new RelatedNote wrapper on every read, or returns null when no note is set.
            get { return this.Note == null ? null : new RelatedNote(this.Note); }
        }

        public Note Note
        {
            get
            {
                return this.note;
            }
            set
            {
                // The old note must be detached before the field changes, because NoteChanging
                // works through this.Note.
                if (this.note != value)
                {
                    this.NoteChanging();
                    this.note = value;
                    this.UpdateAnnotationID();
                    this.NoteChanged();
                }
            }
        }

        public override void UpdateAnnotationID()
        {
            if (this.note == null)
            {
                return;
            }
            // The note's hash code becomes the ID on both markers, so they pair up by note; with
            // no start yet, nothing is assigned.
            int id = this.Note.GetHashCode();
            if (this.Start != null)
            {
                this.AnnotationID = id;
                this.Start.AnnotationID = id;
            }
        }

        void NoteChanging()
        {
            if (this.Note != null)
            {
                // The back-reference is cleared only if it still points here, so another end that
                // has taken the note is not cut off.
                if (this.Note.AssociatedRangeEnd == this)
                {
                    this.Note.AssociatedRangeEnd = null;
                }
                this.Note.BodyContentChanged -= BodyContentChanged;
                ((IContainChildDocument)this).OnChildDocumentContainerChanging();
            }
        }

        void NoteChanged()
        {
            if (this.Note != null)
            {
                this.Note.AssociatedRangeEnd = this;

                this.Note.BodyContentChanged += new EventHandler(BodyContentChanged);
                ((IContainChildDocument)this).OnChildDocumentContainerChanged();
            }
        }

        void BodyContentChanged(object sender, EventArgs e)
        {
            // Without a start there are no boxes to invalidate, so body edits are ignored.
            if (this.Start != null)
            {
                this.Start.InvalidateAssociatedBoxesLayout();
                RadDocument document = this.GetRootDocument();
                if (document != null)
                {
                    document.RaisePresentationChanged(true);
                }
            }
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);
            NoteRangeEndBase fromEnd = (NoteRangeEndBase)fromElement;
            if (fromEnd.Note != null)
            {
                // Goes through the setter, so the copied note is subscribed and gets a fresh ID; a
                // null source note leaves this one unchanged.
                this.Note = fromEnd.Note.CreateDeepCopy();
            }
        }

        void IContainChildDocument.SetMainDocument(RadDocument document)
        {
            // Acts only when the body is attached to a different document; detaching with null
            // also clears the layout box link.
            if (this.Note.Body != null && this.Note.Body.MainDocument != document)
            {
                this.Note.Body.MainDocument = document;
                this.Note.Body.AssociatedLayoutBoxInMainDocument = document == null ? null : this.FirstLayoutBox;
            }
        }

        void IContainChildDocument.OnChildDocumentContainerChanging()
        {
            this.Note.BodyChanged -= Note_BodyChanged;
        }

        void IContainChildDocument.OnChildDocumentContainerChanged()
        {
            this.Note.BodyChanged += new EventHandler(Note_BodyChanged);
        }

        void Note_BodyChanged(object sender, EventArgs e)
        {
            RadDocument doc = this.GetRootDocument();
            if (doc != null)
            {
                ((IContainChildDocument)this).SetMainDocument(doc);
            }
        }
    }
}
