/*
 * Writes the package's content-types part. Its Types root, in the OPC content-types namespace,
 * holds one Default entry for each file extension the writer reports as used. Override entries
 * follow for a fixed set of WordprocessingML part names, then any overrides queued through
 * AddOverride. The queue lives on this instance, so AddOverride must be called before Export for
 * its entries to appear in the output.
 */
using System;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    class ContentTypesExporter : DocxPartExporterBase
    {
        /// <summary>
        /// Part name of the content-types part, with no folder prefix.
        /// </summary>
        public override string PartPath
        {
            get
            {
                return @"[Content_Types].xml";
            }
        }

        /// <summary>
        /// Queued part-name and content-type pairs. They are written after the fixed overrides, in
        /// the order they were added, and no duplicate check is made.
        /// </summary>
        private List<Tuple<string, string>> overrides = new List<Tuple<string, string>>();

        public ContentTypesExporter(DocxExporter writer)
            : base(writer)
        {

        }

        public override void Export()
        {
            Writer.WriteStartElement("Types", "http://schemas.openxmlformats.org/package/2006/content-types");
            // Defaults are written before Overrides. The finally closes Types even when a child
            // write throws.
            try
            {
                this.ExportContentTypeDefaults();
                this.ExportContentTypeOverrides();
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        private void ExportContentTypeDefaults()
        {
            // OpenXmlHelper looks up each extension's content type from the extension itself.
            foreach (var extension in this.Writer.GetUsedExtensions())
            {
                this.Writer.WriteWmlContentTypeDefault(extension, OpenXmlHelper.GetContentTypeByExtension(extension));
            }
        }

        private void ExportContentTypeOverrides()
        {
            // These nine overrides are written on every export, with no check of which parts were
            // actually produced.
            this.Writer.WriteWmlContentTypeOverride("/word/document.xml", "application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml");
            this.Writer.WriteWmlContentTypeOverride("/word/styles.xml", "application/vnd.openxmlformats-officedocument.wordprocessingml.styles+xml");
            this.Writer.WriteWmlContentTypeOverride("/word/settings.xml", "application/vnd.openxmlformats-officedocument.wordprocessingml.settings+xml");
            this.Writer.WriteWmlContentTypeOverride("/word/numbering.xml", "application/vnd.openxmlformats-officedocument.wordprocessingml.numbering+xml");
            this.Writer.WriteWmlContentTypeOverride("/word/comments.xml", "application/vnd.openxmlformats-officedocument.wordprocessingml.comments+xml");
            this.Writer.WriteWmlContentTypeOverride("/word/footnotes.xml", "application/vnd.openxmlformats-officedocument.wordprocessingml.footnotes+xml");
            this.Writer.WriteWmlContentTypeOverride("/word/endnotes.xml", "application/vnd.openxmlformats-officedocument.wordprocessingml.endnotes+xml");
            this.Writer.WriteWmlContentTypeOverride("/customXml/itemProps1.xml", "application/vnd.openxmlformats-officedocument.customXmlProperties+xml");
            this.Writer.WriteWmlContentTypeOverride("/word/theme/theme1.xml", "application/vnd.openxmlformats-officedocument.theme+xml");

            foreach (Tuple<string, string> rule in this.overrides)
            {
                this.Writer.WriteWmlContentTypeOverride(rule.Item1, rule.Item2);
            }
        }

        /// <summary>
        /// Queues one override for the next Export. Adding the same pair twice writes it twice.
        /// </summary>
        public void AddOverride(string partName, string contentType)
        {
            this.overrides.Add(new Tuple<string, string>(partName, contentType));
        }
    }
}
