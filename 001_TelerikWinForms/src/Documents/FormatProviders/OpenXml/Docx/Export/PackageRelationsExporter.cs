/*
 * Writes the package-level relationships part: a single Relationship of the officeDocument type
 * that points the package at word/document.xml. Its Id is built by
 * OpenXmlHelper.GetDocumentRelationID from a counter held by this instance.
 */
using System;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    /// <summary>
    /// Provides functionality to export the package relations file.
    /// </summary>
    internal class PackageRelationsExporter : DocxPartExporterBase
    {
        /// <summary>
        /// Starts at 0 and is incremented after each use, so the first Export writes the ID for 0
        /// and a second call on the same instance would use 1.
        /// </summary>
        private int nextRelationshipID;

        public override string PartPath
        {
            get
            {
                return "_rels\\.rels";
            }
        }

        public PackageRelationsExporter(DocxExporter writer)
            : base(writer)
        {
        }

        public override void Export()
        {
            // Uses the plain element writer with the package relationships namespace rather than
            // the Wml helpers, since this part is not WordprocessingML.
            this.Writer.WriteStartElement("Relationships", "http://schemas.openxmlformats.org/package/2006/relationships");
            try
            {
                this.Writer.WriteStartElement("Relationship");
                try
                {
                    this.Writer.WriteAttributeString("Id", OpenXmlHelper.GetDocumentRelationID(this.nextRelationshipID++));
                    this.Writer.WriteAttributeString("Type", "http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument");
                    this.Writer.WriteAttributeString("Target", "word/document.xml");
                }
                finally
                {
                    this.Writer.WriteEndElement();
                }
            }
            finally
            {
                this.Writer.WriteEndElement();
            }
        }
    }
}
