/*
 * Writes a footnotes or endnotes part. The two factory methods fix the part path and element
 * names, and Export wraps each note in the supplied list in its own element with a numeric id.
 * Before each note the writer's shared export context is reset and its ParentNote set, then the
 * note body's blocks are written through a MainDocumentExporter created for that body. ParentNote
 * is cleared after each note and the context is reset once more at the end, so later parts do not
 * inherit note state.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model.Notes;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    internal class NotesExporter : DocxPartExporterBase
    {
        private readonly string partPath;
        private readonly string rootNotesTag;
        private readonly string singleNoteTag;
        /// <summary>
        /// The order of this list determines each note's id, because ExportNote derives the id from
        /// its position.
        /// </summary>
        private readonly List<NoteRangeStartBase> notesToExport;

        public override string PartPath
        {
            get
            {
                return this.partPath;
            }
        }

        private NotesExporter(
            string partPath,
            string rootNotesTag,
            string singleNoteTag,
            DocxExporter writer,
            List<NoteRangeStartBase> notesToExport)
            : base(writer)
        {
            this.partPath = partPath;
            this.rootNotesTag = rootNotesTag;
            this.singleNoteTag = singleNoteTag;
            this.notesToExport = notesToExport;
        }

        public override void Export()
        {
            this.Writer.WriteWmlStartElement(this.rootNotesTag);
            try
            {
                foreach (NoteRangeStartBase noteRangeStart in this.notesToExport)
                {
                    // Reset before each note so state from the previous note or part does not
                    // carry into this one.
                    this.Writer.Context.Reset();
                    this.Writer.Context.ParentNote = noteRangeStart;
                    this.ExportNote(noteRangeStart);
                    this.Writer.Context.ParentNote = null;
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }

            // Reset after the root element closes, even when the list is empty.
            this.Writer.Context.Reset();
        }

        private void ExportNote(NoteRangeStartBase noteRangeStart)
        {
            this.Writer.WriteWmlStartElement(this.singleNoteTag);
            try
            {
                // IDs are 1-based positions in the list: the first note gets id 1 and the third
                // gets 3. IndexOf returns the first match, so a note listed twice gets the same id
                // both times.
                this.Writer.WriteWmlAttribute("id", this.notesToExport.IndexOf(noteRangeStart) + 1);
                // Only ExportBlock is used on this exporter, so no document, body or final sectPr
                // wrapper is written. Its section-break flag keeps its default false.
                var documentExporter = new MainDocumentExporter(this.Writer, noteRangeStart.Note.Body);
                foreach (var section in noteRangeStart.Note.Body.Sections)
                {
                    foreach (var block in section.Blocks)
                    {
                        documentExporter.ExportBlock(block);
                    }
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Builds the instance for word\footnotes.xml, with footnotes as the root element and
        /// footnote for each entry.
        /// </summary>
        public static NotesExporter GetFootnotesImporter(DocxExporter writer, List<NoteRangeStartBase> notesToExport)
        {
            return new NotesExporter(
                "word\\footnotes.xml",
                "footnotes",
                "footnote",
                writer,
                notesToExport);
        }

        /// <summary>
        /// Builds the instance for word\endnotes.xml, with endnotes as the root element and endnote
        /// for each entry.
        /// </summary>
        public static NotesExporter GetEndnotesImporter(DocxExporter writer, List<NoteRangeStartBase> notesToExport)
        {
            return new NotesExporter(
                "word\\endnotes.xml",
                "endnotes",
                "endnote",
                writer,
                notesToExport);
        }
    }
}
