/*
 * Exports a rich-text document to PDF; importing is not supported. Export wraps the document in a
 * RadDocumentPreparer and hands the prepared document, the export settings, the measuring panel
 * and the glyph manager to a PdfDocumentExporter. Settings and glyph metrics get defaults in the
 * constructor and may be replaced before Export is called.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
	using System;
	using System.Collections.Generic;
	using Model;
	using Telerik.WinControls.RichTextEditor.UI;
	using Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts;
	using Telerik.WinForms.Documents.Utils;

	[DefaultDocumentFormatProvider]
	public class PdfFormatProvider : DocumentFormatProviderBase, IUIElementMeasuringFormatProvider, IConfigurablePdfFormatProvider
	{
		private static readonly string NAME = "PdfFormatProvider";
		private static readonly string[] SUPPORTED_EXTENSIONS = new string[] { ".pdf" };

		private PdfExportSettings exportSettings;

		public PdfFormatProvider()
		{
			this.exportSettings = new PdfExportSettings();
			this.GlyphMetrics = new GlyphManager();
		}

		public override string Name
		{
			get
			{
				return NAME;
			}
		}

		public override IEnumerable<string> SupportedExtensions
		{
			get
			{
				return SUPPORTED_EXTENSIONS;
			}
		}

		public override bool CanImport
		{
			get
			{
				// Import always throws NotSupportedException, so this stays false to keep callers
				// from trying it.
				return false;
			}
		}

		public override bool CanExport
		{
			get
			{
				return true;
			}
		}

		public PdfExportSettings ExportSettings
		{
			get
			{
				return exportSettings;
			}
			set
			{
				Guard.ThrowExceptionIfNull(value, "ExportSettings");
				exportSettings = value;
			}
		}

		internal GlyphManager GlyphMetrics { get; set; }

		/// <summary>
		/// Passed to the exporter as it is, including when it has never been set.
		/// </summary>
		public Panel MeasuringPanel { get; set; }

		public override RadDocument Import(System.IO.Stream input)
		{
			throw new NotSupportedException();
		}

		public override void Export(RadDocument document, System.IO.Stream output)
		{
			// The exporter reads documentPreparer.Document rather than the original argument, and
			// the preparer is disposed only after Export returns.
			using (RadDocumentPreparer documentPreparer = new RadDocumentPreparer(document))
			{
				PdfDocumentExporter export = new PdfDocumentExporter(this.ExportSettings, documentPreparer.Document, output, this.MeasuringPanel, this.GlyphMetrics);
				export.Export();
			}
		}
	}
}
