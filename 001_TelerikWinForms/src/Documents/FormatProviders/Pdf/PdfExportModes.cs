namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
	/// <summary>
	/// How images go into the PDF: Automatic picks per image.
	/// </summary>
	public enum PdfImagesCompressionMode
	{
		Automatic,
		None,
		Deflate,
		Jpeg,
	}

	public enum PdfContentsCompressionMode
	{
		Automatic,
		None,
		Deflate,
	}

	/// <summary>
	/// The icon of a PDF text annotation (/Name).
	/// </summary>
	public enum PdfTextAnnotationType
	{
		Comment,
		Help,
		Insert,
		Key,
		NewParagraph,
		Note,
		Paragraph,
	}

	/// <summary>
	/// Whether comments are exported as PDF annotations; NativeAnnotations is the same choice under the name the
	/// editor's export command sets.
	/// </summary>
	public enum PdfCommentsExportMode
	{
		None,
		NativePdfAnnotations,
		NativeAnnotations = NativePdfAnnotations,
	}
}
