/*
 * Imports and exports RadDocument as HTML for the ".html" and ".htm" extensions. The stream Import
 * builds a new HtmlDocumentImporter from the current import settings, and the stream Export builds
 * a new HtmlDocumentExporter from the export settings. The string overloads wrap these calls:
 * Import encodes the string as UTF-8 into a memory stream, and Export writes to a memory stream,
 * rewinds it and reads the text back. The constructor creates both settings objects, and the
 * setters reject null. The class also holds internal marker and CSS metadata name strings that
 * other code in the assembly can use.
 */
using System.Collections.Generic;
using System.IO;
using System.Text;
using Telerik.WinForms.Documents.FormatProviders.Html.Export;
using Telerik.WinForms.Documents.FormatProviders.Html.Import;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    using Telerik.WinForms.Documents.FormatProviders;

    [DefaultDocumentFormatProvider]
    public class HtmlFormatProvider : DocumentFormatProviderBase, IConfigurableHtmlFormatProvider, ITextBasedDocumentFormatProvider
    {
        private static readonly string NAME = "HtmlFormatProvider";
        private static readonly IEnumerable<string> SUPPORTED_EXTENSIONS = new string[] { ".html", ".htm" };

        /// <summary>
        /// Paired start and end markers, one pair for inline and one for floating UI containers.
        /// </summary>
        internal static readonly string INLINE_UI_CONTAINER_START_MARKER = "{InlineUIContainer}";
        internal static readonly string INLINE_UI_CONTAINER_END_MARKER = "{/InlineUIContainer}";
        internal static readonly string FLOATING_UI_CONTAINER_START_MARKER = "{FloatingUIContainer}";
        internal static readonly string FLOATING_UI_CONTAINER_END_MARKER = "{/FloatingUIContainer}";

        /// <summary>
        /// Names of CSS properties that carry style metadata: the style type (with "local" as one
        /// value), the style name, and the names of the based-on and linked styles.
        /// </summary>
        internal static readonly string METADATA_CSS_STYLE_TYPE_LOCAL = "local";
        internal static readonly string METADATA_CSS_STYLE_TYPE = "telerik-style-type";
        internal static readonly string METADATA_CSS_STYLE_NAME = "telerik-style-name";
        internal static readonly string METADATA_CSS_STYLE_BASEDON_NAME = "telerik-based-style-name";
        internal static readonly string METADATA_CSS_STYLE_LINKED_NAME = "telerik-linked-style-name";

        internal static readonly string SPAN_STYLE_IMPORT_SUFFIX = "Character";
        internal static readonly string PARAGRAPH_STYLE_IMPORT_SUFFIX = "Paragraph";

        private HtmlImportSettings importSettings;
        private HtmlExportSettings exportSettings;

        public override string Name
        {
            get
            {
                return NAME;
            }
        }
        
        public override string FilesDescription
        {
            get
            {
                return "Web Pages";
            }
        }

        public override IEnumerable<string> SupportedExtensions
        {
            get
            {
                return SUPPORTED_EXTENSIONS;
            }
        }

        /// <summary>
        ///  Gets or sets the settings that control the import process.
        /// </summary>
        public HtmlImportSettings ImportSettings
        {
            get
            {
                return this.importSettings;
            }
            set
            {
                // Guard throws on null, and the constructor sets a value, so the getter never
                // returns null.
                Guard.ThrowExceptionIfNull(value, "ImportSettings");
                this.importSettings = value;
            }
        }

        /// <summary>
        ///  Gets or sets the settings that control the export process.
        /// </summary>
        public HtmlExportSettings ExportSettings
        {
            get
            {
                return this.exportSettings;
            }
            set
            {
                // Null is rejected here as well, so Export always has settings to pass on.
                Guard.ThrowExceptionIfNull(value, "ExportSettings");
                this.exportSettings = value;
            }
        }

        /// <summary>
        /// Both settings objects are created before any import or export can run.
        /// </summary>
        public HtmlFormatProvider()
        {
            this.exportSettings = new HtmlExportSettings();
            this.importSettings = new HtmlImportSettings();
        }

        public override bool CanImport
        {
            get
            {
                return true;
            }
        }

        public override bool CanExport
        {
            get
            {
                return true;
            }
        }

        public override void Export(RadDocument document, Stream output)
        {
            var exportSettings = this.ExportSettings ?? new HtmlExportSettings();
            HtmlDocumentExporter exporter = new HtmlDocumentExporter(exportSettings);
            exporter.Export(document, output);
        }

        public override RadDocument Import(Stream input)
        {
            // A new importer is built on each call, so a change to ImportSettings takes effect on
            // the next import.
            HtmlDocumentImporter importer = new HtmlDocumentImporter(this.ImportSettings);
            return importer.Import(input);
        }

        public RadDocument Import(string input)
        {
            // The string is turned into UTF-8 bytes, so the importer reads it from the stream as
            // UTF-8 input.
            byte[] plainTextBuffer = Encoding.UTF8.GetBytes(input);
            using (MemoryStream stream = new MemoryStream(plainTextBuffer))
            {
                return this.Import(stream);
            }
        }

        public string Export(RadDocument document)
        {
            using (Stream stream = new MemoryStream())
            {
                this.Export(document, stream);

                // After writing, the position is at the end of the stream. Without the rewind,
                // ReadToEnd would return an empty string.
                stream.Seek(0, System.IO.SeekOrigin.Begin);
                // StreamReader reads UTF-8 by default and detects a byte order mark if there is
                // one.
                StreamReader reader = new StreamReader(stream);
                string htmlContent = reader.ReadToEnd();
                return htmlContent;
            }
        }
    }
}
