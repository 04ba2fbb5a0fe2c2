/*
 * Deletes a code block annotation range with its content: either the CodeAnnotationRangeStart
 * passed as the parameter, or one that contains the inline at the caret or selection. A
 * SelectionAndPositionContextListener calls UpdateCanExecute on caret and selection changes.
 * UpdateCanExecute caches whether a single-range selection sits inside a code range, and it raises
 * CanExecuteChanged only when that cached value flips. CanExecuteOverride just returns the cache.
 */
using System.Linq;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
	/// <summary>
	/// Represents a command that deletes a code block in the RadDocument including its content.
	/// </summary>	
	public class DeleteCodeBlockCommand : RichTextBoxCommandBase
	{
		private bool canExecute;
		private DocumentContextListener contextListener;

		protected override bool IsDeletingCommand
		{
			get
			{
				return true;
			}
		}

		protected override bool CanExecuteInReadOnlyRange
		{
			get
			{
				return true;
			}
		}

		public DeleteCodeBlockCommand(RadRichTextBox editor)
			: base(editor)
		{
			this.contextListener = new SelectionAndPositionContextListener(editor, this.UpdateCanExecute);
		}

		protected override void ExecuteOverride(object parameter)
		{
			CodeAnnotationRangeStart deleteCodeEntry = parameter as CodeAnnotationRangeStart;

			if (deleteCodeEntry == null)
			{
				Inline currentInline = CommandHelper.GetInlineFromCaretPositionOrSelection(this.AssociatedRichTextBox.Document);
				// FirstOrDefault yields null when no code range contains the inline, so the
				// command then does nothing.
				deleteCodeEntry = this.AssociatedRichTextBox.Document.GetContainingAnnotationRanges<CodeAnnotationRangeStart>(currentInline, false).FirstOrDefault();
			}

			if (deleteCodeEntry != null)
			{
				this.AssociatedRichTextBox.DeleteCodeBlock(deleteCodeEntry);
			}
		}

		protected override bool CanExecuteOverride(object parameter)
		{
			return this.canExecute;
		}

		private void UpdateCanExecute()
		{
			bool canExecute = CanExecuteDeleteCodeBlock(this.AssociatedRichTextBox.Document);

			if (this.canExecute != canExecute)
			{
				this.canExecute = canExecute;
				this.OnCanExecuteChanged();
			}
		}
		
		private static bool CanExecuteDeleteCodeBlock(RadDocument document)
		{
			// A selection with more than one range disables the command, whatever those ranges
			// contain.
			if (document.Selection.Ranges.Count > 1)
			{
				return false;
			}

			Inline inline = CommandHelper.GetInlineFromCaretPositionOrSelection(document);
			// With no inline at the caret or selection there is nothing to test, so the command
			// stays disabled.
			if (inline != null)
			{
				return document.IsInAnnotationRange<CodeAnnotationRangeStart>(inline, true);
			}

			return false;
		}
	}
}
