namespace Telerik.WinForms.Documents.FormatProviders.Utils
{
	/// <summary>
	/// What a slot of the table grid holds: nothing yet, a cell, or the continuation of a cell merged across
	/// (HMerge) or down (VMerge).
	/// </summary>
	public enum TableCellType
	{
		Empty,
		Cell,
		HMerge,
		VMerge,
	}
}
