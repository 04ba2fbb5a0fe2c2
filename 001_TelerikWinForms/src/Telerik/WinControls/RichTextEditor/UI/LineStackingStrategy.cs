namespace Telerik.WinControls.RichTextEditor.UI
{
	/// <summary>
	/// How a text block stacks its lines: by the tallest content of each line, or at the block's line height.
	/// </summary>
	public enum LineStackingStrategy
	{
		MaxHeight,
		BlockLineHeight,
	}
}
