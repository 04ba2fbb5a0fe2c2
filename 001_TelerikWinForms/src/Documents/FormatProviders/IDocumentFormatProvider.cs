using System.Collections.Generic;
using System.IO;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders
{
    /// <summary>
    /// Reads and writes documents in one file format.
    /// </summary>
    public interface IDocumentFormatProvider
    {
        string Name { get; }

        IEnumerable<string> SupportedExtensions { get; }

        string FilesDescription { get; }

        bool CanImport { get; }

        bool CanExport { get; }

        RadDocument Import(Stream input);

        RadDocument Import(byte[] input);

        void Export(RadDocument document, Stream output);

        byte[] Export(RadDocument document);
    }

    /// <summary>
    /// A format whose documents are text (HTML, RTF, plain text), read from and written to strings.
    /// </summary>
    public interface ITextBasedDocumentFormatProvider : IDocumentFormatProvider
    {
        RadDocument Import(string input);

        new string Export(RadDocument document);
    }

    /// <summary>
    /// The HTML format with its import and export settings.
    /// </summary>
    public interface IConfigurableHtmlFormatProvider : ITextBasedDocumentFormatProvider
    {
        Html.Import.HtmlImportSettings ImportSettings { get; set; }

        Html.HtmlExportSettings ExportSettings { get; set; }
    }

    public interface IConfigurableRtfFormatProvider : ITextBasedDocumentFormatProvider
    {
        Rtf.RtfImportSettings ImportSettings { get; set; }

        Rtf.RtfExportSettings ExportSettings { get; set; }
    }

    /// <summary>A provider that measures the document's UI elements on the editor's measuring panel.</summary>
    public interface IUIElementMeasuringFormatProvider : IDocumentFormatProvider
    {
        Telerik.WinControls.RichTextEditor.UI.Panel MeasuringPanel { get; set; }
    }

    public interface IConfigurablePdfFormatProvider : IDocumentFormatProvider
    {
        Pdf.PdfExportSettings ExportSettings { get; set; }
    }

    public interface IConfigurableXamlFormatProvider : ITextBasedDocumentFormatProvider
    {
        Xaml.XamlImportSettings ImportSettings { get; set; }

        Xaml.XamlExportSettings ExportSettings { get; set; }
    }
}
