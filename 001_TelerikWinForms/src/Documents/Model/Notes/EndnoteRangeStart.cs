/*
 * Endnote version of the note range start. It styles its reference mark with the endnote reference
 * style, numbers itself among the document's EndnoteRangeStart markers, and reads its numbering
 * rules from the section's endnote settings.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.Themes;

namespace Telerik.WinForms.Documents.Model.Notes
{
    public class EndnoteRangeStart : NoteRangeStartBase
    {
        public override string NoteStyleName
        {
            get
            {
                return RadDocumentDefaultStyles.EndnoteReferenceStyleName;
            }
        }

        /// <summary>
        /// Takes restart type, format and first number from the section's endnote fields, so
        /// endnote numbering is configured apart from footnotes.
        /// </summary>
        protected override void GetNoteSettings(Section section, out NumberingRestartType restartType, out ListNumberingFormat numberingFormat, out int notesFirstNumber)
        {
            restartType = section.EndnotesNumberingRestartType;
            numberingFormat = section.EndnotesNumberingFormat;
            notesFirstNumber = section.EndnotesFirstNumber;
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new EndnoteRangeStart();
        }

        protected override IEnumerable<NoteRangeStartBase> GetNotesCollection(RadDocument doc)
        {
            return doc.GetAnnotationMarkersOfType<EndnoteRangeStart>();
        }
    }
}
