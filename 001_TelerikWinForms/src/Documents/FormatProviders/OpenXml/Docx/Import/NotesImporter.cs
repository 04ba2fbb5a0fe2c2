/*
 * Imports a footnotes or endnotes part into Note objects keyed by their w:id. The two factories
 * fix the part path and tag names. Import walks the root element and reads each note as its own
 * document through MainDocumentImporter.BuildDocumentFromBlocks. GetNoteByID only finds notes once
 * Import has run.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Model.Notes;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    internal class NotesImporter : DocxPartImporterBase
    {
        private readonly string partPath;
        private readonly string rootNotesTag;
        private readonly string singleNoteTag;
        /// <summary>
        /// Filled by Import and read by GetNoteByID.
        /// </summary>
        private readonly Dictionary<string, Note> notesById;

        public override string PartPath
        {
            get
            {
                return this.partPath;
            }
        }

        /// <summary>
        /// Private, so instances come only from the footnote and endnote factories.
        /// </summary>
        private NotesImporter(string partPath, string rootNotesTag, string singleNoteTag, DocxImporter reader)
            : base(reader)
        {
            this.partPath = partPath;
            this.rootNotesTag = rootNotesTag;
            this.singleNoteTag = singleNoteTag;
            this.notesById = new Dictionary<string, Note>();
        }

        public override void Import()
        {
            this.Reader.ReadXmlDeclaration();
            this.Reader.Read();

            this.Reader.EnsureStartElementWithName(this.rootNotesTag);
            while (this.Reader.Read())
            {
                if (this.Reader.IsEndElementWithName(this.rootNotesTag))
                {
                    break;
                }

                if (this.Reader.IsStartElementWithName(this.singleNoteTag))
                {
                    string noteId;
                    Note note = this.ReadComment(out noteId);
                    // Indexer assignment means a repeated w:id keeps the last note read instead of
                    // throwing.
                    this.notesById[noteId] = note;
                }
            }
        }

        private Note ReadComment(out string noteId)
        {
            this.Reader.EnsureStartElementWithName(this.singleNoteTag);
            noteId = this.Reader.GetStringAttribute("w:id");

            Note note = new Note();
            // Decided from the tag the importer was built with, so every endnote gets false.
            note.IsFootnote = this.singleNoteTag == "w:footnote";

            // Each note gets a fresh importer whose document ends at the note's closing tag. No
            // watermark settings are passed on.
            MainDocumentImporter importer = new MainDocumentImporter(this.Reader);
            importer.BuildDocumentFromBlocks(this.singleNoteTag);
            note.Body = importer.Document;

            return note;
        }

        public Note GetNoteByID(string noteId)
        {
            // Throws KeyNotFoundException for an id that Import did not read.
            return this.notesById[noteId];
        }

        public static NotesImporter GetFootnotesImporter(DocxImporter reader)
        {
            return new NotesImporter(@"word\footnotes.xml", "w:footnotes", "w:footnote", reader);
        }

        public static NotesImporter GetEndnotesImporter(DocxImporter reader)
        {
            return new NotesImporter(@"word\endnotes.xml", "w:endnotes", "w:endnote", reader);
        }
    }
}
