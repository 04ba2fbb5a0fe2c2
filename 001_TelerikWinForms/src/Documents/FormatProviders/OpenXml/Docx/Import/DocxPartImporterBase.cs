/*
 * Base for importers of one package part: PartPath names the part, and Import reads it through the
 * shared DocxImporter.
 */
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	internal abstract class DocxPartImporterBase
	{
		public abstract string PartPath { get; }

		protected DocxImporter Reader { get; private set; }

		public DocxPartImporterBase(DocxImporter reader)
		{
			this.Reader = reader;
		}

		public abstract void Import();
	}
}
