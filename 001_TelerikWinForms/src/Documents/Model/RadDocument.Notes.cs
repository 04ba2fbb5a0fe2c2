using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Members the document's partial files call that no other part of the class holds: the
    /// content-changed flag, the current user, the bibliographic style change, inserting notes
    /// and setting the default document style.
    /// </summary>
    public partial class RadDocument
    {
        private bool isContentChanged;

        /// <summary>
        /// Whether a command with the given behaviour in protected documents may run at the
        /// selection, respecting read-only ranges, protection and permission ranges.
        /// </summary>
        internal bool CanExecuteRespectingRanges(Telerik.WinForms.Documents.RichTextBoxCommands.CanExecuteBehaviorInProtectedDocument behavior, bool respectReadOnlyRanges, bool respectProtection, bool isDeleting)
        {
            return PermissionChecker.CanExecuteRespectingRanges(this, behavior, respectReadOnlyRanges, respectProtection, isDeleting);
        }

        /// <summary>The plain text of the document, one line per paragraph (as the text format provider writes it).</summary>
        internal string GetText()
        {
            return new Telerik.WinForms.Documents.FormatProviders.Txt.TxtFormatProvider().Export(this);
        }

        /// <summary>True once the content changed (set a while after each change); raises ContentChanged when it becomes true.</summary>
        public bool IsContentChanged
        {
            get
            {
                return this.isContentChanged;
            }
            set
            {
                if (this.isContentChanged == value)
                {
                    return;
                }

                this.isContentChanged = value;
                if (value && this.ContentChanged != null)
                {
                    this.ContentChanged(this, System.EventArgs.Empty);
                }
            }
        }

        /// <summary>The user the host says is working on the document (RequestCurrentUserInfo), or null.</summary>
        internal UserInfo GetCurrentUser()
        {
            RequestCurrentUserInfoEventArgs args = new RequestCurrentUserInfoEventArgs();
            this.OnRequestCurrentUserInfo(args);
            return args.CurrentUser;
        }

        /// <summary>Selects the style and shows the citations and the bibliography in it.</summary>
        internal bool ChangeBibliographicStylePublicSubstitute(BibliographicReferenceStyleBase newBibliographicStyle)
        {
            this.SelectedBibliographicStyle = newBibliographicStyle;
            foreach (FieldRangeStart fieldStart in this.EnumerateChildrenOfType<FieldRangeStart>().Where(f => f.Field is CitationField || f.Field is BibliographyField).ToList())
            {
                this.ReplaceFieldContent(fieldStart, true);
            }

            return true;
        }

        internal bool InsertFootnoteInternal(Note footnote, FootnoteType type)
        {
            return this.InsertNote(new FootnoteRangeStart(), new FootnoteRangeEnd(), footnote ?? Note.CreateDefaultFootnote());
        }

        internal bool InsertEndnoteInternal(Note endnote, FootnoteType type)
        {
            return this.InsertNote(new EndnoteRangeStart(), new EndnoteRangeEnd(), endnote ?? Note.CreateDefaultEndnote());
        }

        /// <summary>Puts a note's reference mark at the caret (its markers around the mark in the note reference style); the note's number is worked out with the others.</summary>
        private bool InsertNote(NoteRangeStartBase start, NoteRangeEndBase end, Note note)
        {
            end.PairWithStart(start);
            end.Note = note;
            Span mark = new Span(note.HasCustomMark ? note.CustomMark : MarkRangeStartBase.DEFAULT_TEXT);
            mark.StyleName = start.NoteStyleName;

            DocumentFragment fragment = new DocumentFragment();
            fragment.Add(start);
            fragment.Add(mark);
            fragment.Add(end);
            this.BeginStructureChange();
            this.InsertFragmentPublicSubstitute(fragment);
            this.EndStructureChange(true);
            this.UpdateNotesCacheAfterMeasure();
            return true;
        }

        /// <summary>The default document style was replaced: the document takes the new one.</summary>
        internal void SetStyle(StyleDefinition style)
        {
            this.Style = style;
        }
    }

    /// <summary>Keeps the reference marks of footnotes and endnotes numbered in document order.</summary>
    internal class NotesCache
    {
        private readonly RadDocument document;

        public NotesCache(RadDocument document)
        {
            this.document = document;
        }

        /// <summary>Renumbers the marks; true when a mark's text changed (the layout must measure again).</summary>
        public bool Update()
        {
            bool changed = false;
            foreach (NoteRangeStartBase start in this.document.EnumerateChildrenOfType<NoteRangeStartBase>().ToList())
            {
                Span span = start.AssociadedSpan;
                string before = span != null ? span.Text : null;
                start.UpdateAssociatedSpan();
                changed |= span != null && span.Text != before;
            }

            return changed;
        }
    }
}
