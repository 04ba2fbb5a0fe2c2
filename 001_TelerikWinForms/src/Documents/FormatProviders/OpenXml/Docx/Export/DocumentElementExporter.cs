/*
 * Base for exporters that write one kind of document element through a shared DocxExporter.
 * Context is read through that writer, so every subclass sees the same export state.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    internal abstract class DocumentElementExporter<T> where T : DocumentElement
    {
        protected DocxExporter Writer
        {
            get;
            private set;
        }

        protected ExportContext Context
        {
            get { return this.Writer.Context; }
        }

        public DocumentElementExporter(DocxExporter writer)
        {
            this.Writer = writer;
        }

        public abstract void Export(T element);
    }
}
