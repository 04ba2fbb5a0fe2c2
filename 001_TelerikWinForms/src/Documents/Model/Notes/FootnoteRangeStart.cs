/*
 * Footnote version of the note range start. Its mark uses the footnote reference style, and it is
 * numbered among the document's FootnoteRangeStart markers using the section's footnote restart
 * type, format and first number. It lays out through a NoteStartMarkerLayoutBox.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.Model.Notes
{
    public class FootnoteRangeStart : NoteRangeStartBase
    {
        public override string NoteStyleName
        {
            get
            {
                return RadDocumentDefaultStyles.FootnoteReferenceStyleName;
            }
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new FootnoteRangeStart();
        }

        protected override void GetNoteSettings(Section section, out NumberingRestartType restartType, out ListNumberingFormat numberingFormat, out int notesFirstNumber)
        {
            restartType = section.FootnotesNumberingRestartType;
            numberingFormat = section.FootnotesNumberingFormat;
            notesFirstNumber = section.FootnotesFirstNumber;
        }

        protected override IEnumerable<NoteRangeStartBase> GetNotesCollection(RadDocument doc)
        {
            return doc.GetAnnotationMarkersOfType<FootnoteRangeStart>();
        }

        /// <summary>
        /// Unlike EndnoteRangeStart, which keeps the inherited layout box, a footnote start
        /// supplies its own note marker box.
        /// </summary>
        public override LayoutBox CreateLayoutBox(Telerik.WinForms.Documents.DocumentStructure.DocumentStructureCollection documentCollection)
        {
            return new Layout.NoteStartMarkerLayoutBox(this, documentCollection);
        }
    }
}
