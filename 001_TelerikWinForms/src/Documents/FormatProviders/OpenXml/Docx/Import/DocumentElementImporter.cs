/*
 * Base for importers that read one document element of type T through the shared DocxImporter,
 * given the style of its parent.
 */
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	internal abstract class DocumentElementImporter<T> where T : DocumentElement
	{
		protected DocxImporter Reader { get; private set; }

		public DocumentElementImporter(DocxImporter reader)
		{
			this.Reader = reader;
		}

		public abstract T Import(Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing.Style parentStyle);

		/// <summary>
		/// When StyleID is empty, returns the repository's default style name for the style type,
		/// unless BuiltInStyles counts that name as a default style. In that case, and whenever
		/// StyleID is set, StyleID is returned unchanged.
		/// </summary>
		internal string GetStyleId(Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Parsing.Style style)
		{
			if (string.IsNullOrEmpty(style.StyleID))
			{
				string styleName = Reader.StyleRepository.GetDefaultStyleName(style.StyleType);
				if (!BuiltInStyles.IsDefaultStyle(styleName))
				{
					return styleName;
				}
			}
			return style.StyleID;
		}
	}
}
