/*
 * Numbers a note reference and keeps its visible marks in sync, reaching the note through the
 * paired end marker. GetNoteReferenceText finds the note's position among notes of the same kind
 * in the root document and skips those excluded from numbering. It formats the number with the
 * section's settings; a custom mark wins outright and a detached marker shows "*".
 * UpdateAssociatedSpan writes the result into the span after the marker and into the reference
 * marks inside the note body.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;

namespace Telerik.WinForms.Documents.Model.Notes
{
    public abstract class NoteRangeStartBase : MarkRangeStartBase
    {
        public abstract string NoteStyleName { get; }
        protected abstract IEnumerable<NoteRangeStartBase> GetNotesCollection(RadDocument doc);
        protected abstract void GetNoteSettings(Section section, out NumberingRestartType restartType, out ListNumberingFormat numberingFormat, out int notesFirstNumber);

        public Note Note
        {
            get
            {
                // With no paired end yet there is no note.
                NoteRangeEndBase end = (NoteRangeEndBase)this.End;
                return end == null ? null : end.Note;
            }
        }

        public bool HasCustomMark
        {
            get
            {
                Note note = this.Note;
                if (note != null)
                {
                    return note.HasCustomMark;
                }
                return false;
            }
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }

        internal SectionLayoutBox GetCurrentSectionBox()
        {
            return this.FirstLayoutBox.GetCurrentSectionBox();
        }

        public void UpdateBodyDocumentMarks(string markText)
        {
            bool changed = false;
            // Every NoteReferenceMarkStart in the body gets the text, and the body is redrawn only
            // if at least one mark actually changed.
            foreach (NoteReferenceMarkStart reference in this.Note.Body.EnumerateChildrenOfType<NoteReferenceMarkStart>())
            {
                if (reference.MarkText != markText)
                {
                    reference.MarkText = markText;
                    changed = true;
                }
            }

            if (changed)
            {
                this.Note.Body.RaisePresentationChanged(true);
            }
        }

        public override void UpdateAssociatedSpan()
        {
            Span span = this.AssociadedSpan;
            // Needs both a following span and a note; otherwise nothing is updated.
            if (span != null && this.Note != null)
            {
                string text = this.GetNoteReferenceText();
                span.Text = text;
                this.UpdateBodyDocumentMarks(text);
            }
        }

        string GetNoteReferenceText()
        {
            RadDocument doc = this.GetRootDocument();
            // A marker outside any document cannot be numbered.
            if (doc == null)
            {
                return DEFAULT_TEXT;
            }

            IEnumerable<NoteRangeStartBase> notesCollection = this.GetNotesCollection(doc);

            List<NoteRangeStartBase> footnotesCollectionAsList = notesCollection.ToList<NoteRangeStartBase>();

            return this.GetNoteReferenceTextInCollection(footnotesCollectionAsList);
        }

        internal string GetNoteReferenceTextInCollection(IEnumerable<NoteRangeStartBase> footnoteCollection)
        {
            if (this.HasCustomMark)
            {
                return this.Note.CustomMark;
            }

            // The marker must have a layout box, because the section and page come from its
            // current section box.
            SectionLayoutBox sectionBox = this.GetCurrentSectionBox();

            Section section = sectionBox.AssociatedSection;

            NumberingRestartType restartType;
            ListNumberingFormat numberingFormat;
            int notesFirstNumber;
            this.GetNoteSettings(section, out restartType, out numberingFormat, out notesFirstNumber);

            bool foundCurrentFootnote = false;
            int currentFootnoteCount = 0;
            int currentFootnoteIndex = 0;
            // Walks the notes before this one. The index counts every one of them, while the count
            // counts those that do not advance the number: a custom mark, no layout, another
            // section under EachSection, or another section box under EachPage.
            foreach (NoteRangeStartBase currentFootnote in footnoteCollection)
            {
                if (currentFootnote == this)
                {
                    foundCurrentFootnote = true;
                    break;
                }

                ++currentFootnoteIndex;
                if (currentFootnote.HasCustomMark)
                {
                    ++currentFootnoteCount;
                    continue;
                }

                SectionLayoutBox currentSectionBox = currentFootnote.GetCurrentSectionBox();

                if (currentSectionBox == null)
                {
                    ++currentFootnoteCount;
                    continue;
                }

                if (restartType == NumberingRestartType.EachSection && currentSectionBox.AssociatedSection != section)
                {
                    ++currentFootnoteCount;
                    continue;
                }

                if (restartType == NumberingRestartType.EachPage && currentSectionBox != sectionBox)
                {
                    ++currentFootnoteCount;
                    continue;
                }
            }

            if (foundCurrentFootnote)
            {
                // With a first number of 1 and three earlier notes, one of them with a custom
                // mark, this gives 3 - 1 + 1 = 3, formatted by numberingFormat.
                string result = ListItemStringFormatter.GetBulletString(numberingFormat, currentFootnoteIndex - currentFootnoteCount + notesFirstNumber);
                return result;
            }

            // This marker was not in the collection, so the placeholder mark is used.
            return DEFAULT_TEXT;
        }

        /// <summary>
        /// Builds the mark span from the custom mark if there is one, else from "*", styled with
        /// NoteStyleName; the number is written separately by UpdateAssociatedSpan.
        /// </summary>
        internal Span CreateSpan()
        {
            Span result = null;

            Note note = this.Note;
            if (note != null && note.HasCustomMark)
            {
                result = new Span(note.CustomMark);
            }
            else
            {
                result = new Span(DEFAULT_TEXT);
            }
            result.StyleName = this.NoteStyleName;
            return result;
        }
    }
}
