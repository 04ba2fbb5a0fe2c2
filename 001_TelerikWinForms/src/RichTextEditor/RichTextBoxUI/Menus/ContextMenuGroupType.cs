/*
 * Kinds of context menu item groups. Values are implicit: Custom is 0 and the rest follow in
 * declared order.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
	public enum ContextMenuGroupType
	{
		Custom,
		ClipboardCommands,
		TextEditCommands,
		SpellCheckingCommands,
		TableCommands,
		ListCommands,
		HyperlinkCommands,
		FieldCommands,
		ImageCommands,
		FloatingBlockCommands,
		HeaderFooterCommands,
		TrackChangesCommands,
		CodeBlockCommands,
	}
}
