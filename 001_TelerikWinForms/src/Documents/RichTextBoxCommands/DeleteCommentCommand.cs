using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
	/// <summary>
	/// Represents a command that deletes the comment at the current insertion position or removes the comment at the current selection. 
	/// The command removed the commented ranges as well.
	/// </summary>	
	public class DeleteCommentCommand : CommentCommandBase
	{
		/// <summary>
		/// Recomputed on caret or selection changes so the command state follows the caret.
		/// </summary>
		private bool canExecute;
		private DocumentContextListener contextListener;

		/// <summary>
		/// Initializes a new instance of the <see cref="DeleteCommentCommand"/> class.
		/// </summary>
		/// <param name="editor">The editor the command will be associated with.</param>
		public DeleteCommentCommand(RadRichTextBox editor)
			: base(editor)
		{
			this.contextListener = new SelectionAndPositionContextListener(editor, this.UpdateCanExecute);
		}

		/// <summary>
		/// Executes the command.
		/// </summary>
		/// <param name="parameter">The parameter.</param>
		protected override void ExecuteOverride(object parameter)
		{
			// The commented range is removed along with the comment.
			this.AssociatedRichTextBox.DeleteComment();
		}

		protected override bool CanExecuteOverride(object parameter)
		{
			return this.canExecute;
		}
		
		private void UpdateCanExecute()
		{
			bool canExecute = this.CanExecuteDeleteComment(this.AssociatedRichTextBox.Document);

			if (this.canExecute != canExecute)
			{
				this.canExecute = canExecute;
				this.OnCanExecuteChanged();
			}
		}

		private bool CanExecuteDeleteComment(RadDocument document)
		{
			// Several selection ranges cannot identify a single comment.
			if (document.Selection.Ranges.Count > 1)
			{
				return false;
			}

			Inline inline = CommandHelper.GetInlineFromCaretPositionOrSelection(document);
			if (inline != null)
			{
				// Enabled only when the caret or selection inline lies inside a comment.
				return document.IsInComment(inline);
			}

			return false;
		}
	}
}
