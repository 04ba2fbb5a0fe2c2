/*
 * Holds a settable BookmarkName and AnnotationID pair and has no behaviour of its own.
 */
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	public class BookmarkRangeStartInfo
	{
		public string BookmarkName { get; set; }

		public string AnnotationID { get; set; }
	}
}
