namespace Telerik.WinForms.Documents.FormatProviders.Rtf.Import
{
	/// <summary>
	/// The element that the RTF border words read next apply to.
	/// </summary>
	public enum BorderedElementType
	{
		Paragprah,
		TableRow,
		TableCell,
	}
}
