/*
 * Holds one settable AnnotationID string and has no behaviour of its own.
 */
namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Import
{
	public class AnnotationRangeEndInfo
	{
		public string AnnotationID { get; set; }
	}
}
