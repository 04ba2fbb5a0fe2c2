/*
 * Carries out a backward tab action in the editor, choosing among table navigation, lowering the
 * list level and decreasing the left indent according to TabCommandBehaviors flags parsed from the
 * command parameter. Inside a table, with NavigateInTable set, it moves to the previous cell and
 * selects that cell's content. Otherwise it delegates to the editor's list-level command or its
 * left-indent command, in that order. CanExecute and Execute test the branches in the same order,
 * and a small parser turns null, an enum value or a string into the flags.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class TabBackwardCommand : RichTextBoxCommandBase
    {
		protected override bool CanExecuteInReadOnlyRange
		{
			get
			{
				return true;
			}
		}
		
		protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.Always;
            }
        }

		protected override bool CanExecuteInReadOnlyMode
		{
			get
			{
				return true;
			}
		}
		
		public TabBackwardCommand(RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override bool CanExecuteOverride(object parameter)
        {
            // Nothing is available unless the editor accepts tabs.
            if (!AssociatedRichTextBox.AcceptsTab)
            {
                return false;
            }

			TabCommandBehaviors tabCommandBehavior = TabCommandBehaviors.Default;
            // An unparseable parameter, such as a string that names no flag, disables the command.
            if (!TabCommandBehaviorsParser.TryParseCommandParameter(parameter, out tabCommandBehavior))
            {
                return false;
            }

            // Inside a table this branch decides on its own: the result is true unless the caret
            // is in the first cell, and the list and indent options are never consulted.
            if (tabCommandBehavior.HasFlag(TabCommandBehaviors.NavigateInTable) && AssociatedRichTextBox.Document.CaretPosition.IsPositionInsideTable)
            {
                return !IsPositionInFirstTableCell(AssociatedRichTextBox.Document.CaretPosition);
            }

            if (tabCommandBehavior.HasFlag(TabCommandBehaviors.ChangeParagraphListLevel) && this.AssociatedRichTextBox.Commands.DecrementParagraphListLevelCommand.CanExecute(null))
            {
                return true;
            }

            // The indent command's CanExecute receives true as its parameter, both here and in
            // Execute.
            if (tabCommandBehavior.HasFlag(TabCommandBehaviors.ChangeParagraphLeftIndent) && this.AssociatedRichTextBox.Commands.DecrementParagraphLeftIndentCommand.CanExecute(true))
            {
                return true;
            }

            return false;
        }

        protected override void ExecuteOverride(object parameter)
        {
            TabCommandBehaviors tabCommandBehavior = TabCommandBehaviors.Default;
            if (!TabCommandBehaviorsParser.TryParseCommandParameter(parameter, out tabCommandBehavior))
            {
                return;
            }

            // Unlike CanExecute, the first-cell test is part of this condition, so in a first cell
            // control falls through to the list-level and indent branches.
            if (tabCommandBehavior.HasFlag(TabCommandBehaviors.NavigateInTable) && AssociatedRichTextBox.Document.CaretPosition.IsPositionInsideTable && !IsPositionInFirstTableCell(AssociatedRichTextBox.Document.CaretPosition))
            {
                // Works on copies so the caret itself moves only once.
                DocumentPosition newPosition = new DocumentPosition(AssociatedRichTextBox.Document.CaretPosition);
                // The copy now sits just before the first position of the current cell.
                MovePositionBeforeCurrentTableCell(newPosition);
                DocumentPosition newPositionClone = new DocumentPosition(newPosition);
                // A second copy moves to the start of the cell that newPosition has reached,
                // giving a start and an end position within that cell.
                newPositionClone.MoveToFirstPositionInTableCell();
                AssociatedRichTextBox.Document.CaretPosition.MoveToPosition(newPositionClone);
                AssociatedRichTextBox.Document.Selection.Clear();
                // If the two positions compare unequal, the span from the cell's start to
                // newPosition is selected, with the caret at the start; otherwise the selection
                // stays empty.
                if (newPositionClone != newPosition)
                {
                    AssociatedRichTextBox.Document.Selection.SetSelectionStart(newPositionClone);
                    AssociatedRichTextBox.Document.Selection.AddSelectionEnd(newPosition);
                }
                else
                {
                    AssociatedRichTextBox.Document.Selection.Clear();
                }
            }
            else if (tabCommandBehavior.HasFlag(TabCommandBehaviors.ChangeParagraphListLevel) && AssociatedRichTextBox.Commands.DecrementParagraphListLevelCommand.CanExecute(null))
            {
                // Runs with no parameter; its CanExecute check above passed null.
                AssociatedRichTextBox.Commands.DecrementParagraphListLevelCommand.Execute();
            }
            else if (tabCommandBehavior.HasFlag(TabCommandBehaviors.ChangeParagraphLeftIndent) && AssociatedRichTextBox.Commands.DecrementParagraphLeftIndentCommand.CanExecute(true))
            {
                AssociatedRichTextBox.Commands.DecrementParagraphLeftIndentCommand.Execute();
            }
        }

        /// <summary>
        /// Treats the position as being in a first cell when stepping back out of the cell either
        /// leaves table content entirely or lands at a different TreeLevel. Example: from a table's
        /// second cell the step lands in its first cell at the same level, so the result is false.
        /// From the first cell of a top-level table the step leaves the table, so there is no table
        /// box and the result is true.
        /// </summary>
        private static bool IsPositionInFirstTableCell(DocumentPosition position)
        {
            DocumentPosition previousPosition = new DocumentPosition(position);
            // The table box is read without a check, so the position must be inside a table; the
            // callers check IsPositionInsideTable first.
            int initialTreeLevel = position.GetCurrentTableBox().TreeLevel;
            MovePositionBeforeCurrentTableCell(previousPosition);
            TableLayoutBox box = previousPosition.GetCurrentTableBox();
            if (box != null)
            {
                return box.TreeLevel != initialTreeLevel;
            }

            return true;
        }

        /// <summary>
        /// Changes the position passed in, so callers hand it copies.
        /// </summary>
        private static void MovePositionBeforeCurrentTableCell(DocumentPosition position)
        {
            position.MoveToFirstPositionInTableCell();
            position.MoveToPrevious();
        }
    }

    internal static class TabCommandBehaviorsParser
    {
	    /// <summary>
	    /// Null gives Default, a boxed TabCommandBehaviors gives itself, and a string is parsed
	    /// ignoring case. For example "navigateintable" yields NavigateInTable, and Enum.TryParse
	    /// also accepts comma-separated names and numeric strings. Any other input returns false
	    /// with Default.
	    /// </summary>
	    public static bool TryParseCommandParameter(object parameter, out TabCommandBehaviors tabCommandBehavior)
	    {
		    if (parameter == null)
		    {
			    tabCommandBehavior = TabCommandBehaviors.Default;
			    return true;
		    }

		    if (parameter is TabCommandBehaviors)
		    {
			    tabCommandBehavior = (TabCommandBehaviors)parameter;
			    return true;
		    }
		    
		    if (parameter is string && Enum.TryParse((string)parameter, true, out tabCommandBehavior))
		    {
			    return true;
		    }

		    tabCommandBehavior = TabCommandBehaviors.Default;
		    return false;
	    }
    }
}
