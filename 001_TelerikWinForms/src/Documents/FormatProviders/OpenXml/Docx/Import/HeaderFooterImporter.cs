/*
 * Imports one header or footer part, found through a relationship, into its own RadDocument along
 * with watermark settings. It resolves the part path, requires a w:hdr or w:ftr root, and hands
 * block parsing to a MainDocumentImporter that stops at the matching end tag.
 */
using System;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    internal class HeaderFooterImporter : DocxPartImporterBase
    {
        private PartRelationship part;

        public HeaderFooterImporter(DocxImporter reader, PartRelationship part)
            : base(reader)
        {
            this.part = part;
        }

        public override string PartPath
        {
            get
            {
                // A relative target is read as relative to the word folder, so "header1.xml"
                // becomes "word/header1.xml". A target that starts with a slash or backslash is
                // kept as it is.
                string path = this.part.Target;
                if (!path.StartsWith("/") && !path.StartsWith("\\"))
                {
                    path = "word/" + path;
                }
                return path;
            }
        }

        public RadDocument Body { get; private set; }
        public DocumentWatermarkSettings WatermarkSettings { get; private set; }

        public override void Import()
        {
            this.Reader.ReadXmlDeclaration();

            // An empty part, or any root other than w:hdr or w:ftr, leaves Body and
            // WatermarkSettings null.
            if (!this.Reader.Read())
            {
                return;
            }

            string endElementName = null;

            if (this.Reader.IsStartElementWithName("w:hdr"))
            {
                endElementName = "w:hdr";
            }
            else if (this.Reader.IsStartElementWithName("w:ftr"))
            {
                endElementName = "w:ftr";
            }
            else
            {
                return;
            }            

            MainDocumentImporter importer = new MainDocumentImporter(this.Reader);
            this.WatermarkSettings = new DocumentWatermarkSettings();
            // The same instance is handed down to the paragraph and table importers, so anything
            // they set on it is visible through WatermarkSettings here.
            importer.WatermarkSettings = this.WatermarkSettings;
            importer.BuildDocumentFromBlocks(endElementName);
            this.Body = importer.Document;
        }
    }
}
