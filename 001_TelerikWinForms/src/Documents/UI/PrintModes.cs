namespace Telerik.WinForms.Documents.UI
{
	/// <summary>
	/// How the document is printed: Native prints the pages through the print preview/print dialog.
	/// </summary>
	public enum PrintMode
	{
		Native,
	}

	/// <summary>
	/// None prints pages at their size; ShrinkToPageSize scales a page down to the paper.
	/// </summary>
	public enum PrintScaling
	{
		None,
		ShrinkToPageSize,
	}
}
