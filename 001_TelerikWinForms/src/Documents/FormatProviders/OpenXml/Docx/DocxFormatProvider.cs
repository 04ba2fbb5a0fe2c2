/*
 * Plugs the Word .docx format into the provider framework: Import hands the stream to a new
 * DocxImporter, and Export hands the document and stream to a new DocxExporter with this
 * provider's export settings.
 */
using System.Collections.Generic;
using System.IO;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx
{
    /// <summary>
    /// Word documents (.docx, Office Open XML): import through DocxImporter, export through DocxExporter.
    /// </summary>
    [DefaultDocumentFormatProvider]
    public class DocxFormatProvider : DocumentFormatProviderBase
    {
        /// <summary>
        /// One shared, read-only list holding the single extension this provider answers to.
        /// </summary>
        private static readonly IEnumerable<string> SUPPORTED_EXTENSIONS = new string[] { ".docx" };

        public DocxFormatProvider()
        {
            // Default settings so that a provider created with no setup can export at once;
            // callers can replace them through ExportSettings.
            this.ExportSettings = new DocxExportSettings();
        }

        public override string Name
        {
            get { return "DocxFormatProvider"; }
        }

        public override string FilesDescription
        {
            get { return "Word Documents"; }
        }

        public override IEnumerable<string> SupportedExtensions
        {
            get { return SUPPORTED_EXTENSIONS; }
        }

        public override bool CanImport
        {
            get { return true; }
        }

        public override bool CanExport
        {
            get { return true; }
        }

        public DocxExportSettings ExportSettings { get; set; }

        public override RadDocument Import(Stream input)
        {
            // A new importer per call, so importer state does not carry over from one import to
            // the next.
            return new DocxImporter(input).Import();
        }

        public override void Export(RadDocument document, Stream output)
        {
            // If ExportSettings was set to null, the export still runs, with a fresh default
            // settings object.
            new DocxExporter(document, output, this.ExportSettings ?? new DocxExportSettings()).Export();
        }
    }
}
