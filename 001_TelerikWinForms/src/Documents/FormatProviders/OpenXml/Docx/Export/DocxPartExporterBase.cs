namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
	/// <summary>
	/// Base of the exporters that each write one part of the package through the DocxExporter.
	/// </summary>
	internal abstract class DocxPartExporterBase
	{
		protected DocxPartExporterBase(DocxExporter writer)
		{
			this.Writer = writer;
		}

		/// <summary>
		/// Package-relative path of the part, the name of its zip entry.
		/// </summary>
		public abstract string PartPath { get; }

		protected DocxExporter Writer { get; private set; }

		/// <summary>
		/// Writes the part's XML through Writer.
		/// </summary>
		public abstract void Export();
	}
}
