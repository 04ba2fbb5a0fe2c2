/*
 * Abstract command base that restricts SupportedTargets to CommandTargets.Note for every subclass.
 */
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
	public abstract class CommentCommandBase : RichTextBoxCommandBase
	{
		protected CommentCommandBase(RadRichTextBox editor) : base(editor)
		{
		}

		protected override CommandTargets SupportedTargets
		{
			get
			{
				return CommandTargets.Note;
			}
		}
	}
}
