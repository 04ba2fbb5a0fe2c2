using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
	/// <summary>
	/// Represents a command that deletes all comments in the RadDocument. It removes the content marked as a comment as well.
	/// </summary>	
	public class DeleteAllCommentsCommand : CommentCommandBase
	{
		/// <summary>
		/// Cached so CanExecute does not scan the whole document each time it is queried.
		/// </summary>
		private bool canExecute;
		private DocumentContextListener contextListener;

		protected override bool CanExecuteInReadOnlyRange
		{
			get
			{
				return true;
			}
		}
		
		/// <summary>
		/// Initializes a new instance of the <see cref="DeleteAllCommentsCommand"/> class.
		/// </summary>
		/// <param name="editor">The editor the command will be associated with.</param>
		public DeleteAllCommentsCommand(RadRichTextBox editor)
			: base(editor)
		{
			// Comments can be added or removed by editing, so availability is rechecked on caret
			// and selection changes.
			this.contextListener = new SelectionAndPositionContextListener(editor, this.UpdateCanExecute);
		}

		/// <summary>
		/// Executes the command.
		/// </summary>
		/// <param name="parameter">The parameter.</param>
		protected override void ExecuteOverride(object parameter)
		{
			// Removes the commented content as well as the comment markers.
			this.AssociatedRichTextBox.DeleteAllComments();
		}

		protected override bool CanExecuteOverride(object parameter)
		{
			return this.canExecute;
		}

		private void UpdateCanExecute()
		{
			bool canExecute = this.CanExecuteDeleteAllComments(this.AssociatedRichTextBox.Document);

			if (this.canExecute != canExecute)
			{
				this.canExecute = canExecute;
				this.OnCanExecuteChanged();
			}
		}
				
		private bool CanExecuteDeleteAllComments(RadDocument document)
		{
			// Enabled whenever any comment start marker exists anywhere, wherever the caret is.
			bool valid = document.ContainsAnnotationMarkersOfType<CommentRangeStart>();
			
			return valid;
		}
	}
}
