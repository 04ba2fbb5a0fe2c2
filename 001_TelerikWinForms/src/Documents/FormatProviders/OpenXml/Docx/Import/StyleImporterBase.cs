using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
    /// <summary>
    /// Base of the importers that read one kind of properties element (w:tblPr, w:tcPr ...) into a Style.
    /// </summary>
    internal abstract class StyleImporterBase
    {
        protected StyleImporterBase(DocxImporter reader)
        {
            this.Reader = reader;
        }

        protected DocxImporter Reader { get; private set; }

        /// <summary>
        /// Reads the properties element the reader stands on into the style.
        /// </summary>
        public abstract void ReadStyle(Style style);
    }
}
