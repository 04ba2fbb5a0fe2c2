/*
 * Reads and writes RadDocument content as RTF. Stream work goes to RtfDocumentImporter and
 * RtfDocumentExporter, each given this instance's import or export settings. The string overloads
 * wrap the stream overloads in a MemoryStream: Export writes, rewinds and reads the text back,
 * while Import encodes the string as UTF-8 bytes first. Both settings objects are created in the
 * constructor, and their setters pass every new value through Guard.ThrowExceptionIfNull.
 */
using System.Collections.Generic;
using System.IO;
using System.Text;
using Telerik.WinForms.Documents.FormatProviders.Rtf.Export;
using Telerik.WinForms.Documents.FormatProviders.Rtf.Import;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf
{
	[DefaultDocumentFormatProvider]
	public class RtfFormatProvider : DocumentFormatProviderBase, IConfigurableRtfFormatProvider
	{
		private static readonly string NAME = "RtfFormatProvider";
		private static readonly IEnumerable<string> SUPPORTED_EXTENSIONS = new string[] { ".rtf" };

		private RtfExportSettings exportSettings;
		private RtfImportSettings importSettings;

		#region IDocumentFormatProvider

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
				return "Rich Text Format";
			}
		}

		public override IEnumerable<string> SupportedExtensions
		{
			get
			{
				return SUPPORTED_EXTENSIONS;
			}
		}

		public override bool CanExport
		{
			get
			{
				return true;
			}
		}

		public override bool CanImport
		{
			get
			{
				return true;
			}
		}

		#endregion

		#region IConfigurableFormatProvider

		public RtfExportSettings ExportSettings
		{
			get
			{
				return this.exportSettings;
			}
			set
			{
				Guard.ThrowExceptionIfNull(value, "ExportSettings");
				this.exportSettings = value;
			}
		}

		public RtfImportSettings ImportSettings
		{
			get
			{
				return this.importSettings;
			}
			set
			{
				Guard.ThrowExceptionIfNull(value, "ImportSettings");
				this.importSettings = value;
			}
		}

		#endregion

		public RtfFormatProvider()
		{
			this.importSettings = new RtfImportSettings();
			this.exportSettings = new RtfExportSettings();
		}

		/// <summary>
		/// Document layout is ensured here and again inside the stream overload, so both entry
		/// points export a measured document.
		/// </summary>
		public string Export(RadDocument document)
		{
			document.EnsureDocumentMeasuredAndArranged();

			Stream output = new MemoryStream();

			try
			{
				this.Export(document, output);
				// The exporter leaves the stream position at the end, so without this rewind
				// ReadToEnd would return an empty string.
				output.Seek(0, SeekOrigin.Begin);

				// StreamReader decodes the bytes as UTF-8 by default unless a byte order mark
				// names another encoding.
				StreamReader tr = new StreamReader(output);
				return tr.ReadToEnd();
			}
			finally
			{
				if (output != null)
				{
					output.Dispose();
				}
			}
		}

		public override void Export(RadDocument document, Stream output)
		{
			// Measuring and arranging must come before the exporter is created and run.
			document.EnsureDocumentMeasuredAndArranged();
			RtfDocumentExporter exporter = new RtfDocumentExporter(document, output, this.ExportSettings);
			exporter.Export();
		}

		public override RadDocument Import(Stream input)
		{
			// A new importer is made for each call, so no importer state carries over between
			// imports.
			return new RtfDocumentImporter().Import(input, this.ImportSettings);
		}

		public RadDocument Import(string input)
		{
			// Plain ASCII RTF maps one byte per character; any non-ASCII character becomes a
			// multi-byte UTF-8 sequence in the stream.
			byte[] buffer = Encoding.UTF8.GetBytes(input);
			MemoryStream ms = new MemoryStream(buffer);

			try
			{
				return Import(ms);
			}
			finally
			{
				if (ms != null)
				{
					ms.Dispose();
				}
			}
		}
	}
}
