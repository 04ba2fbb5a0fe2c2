/*
 * Base for commands that apply only with the caret inside a table. A selection-and-position
 * listener calls UpdateCanExecute, which recomputes availability and raises CanExecuteChanged only
 * when the result flips. CanExecuteOverride(object) just returns that cached flag. Subclasses pick
 * one of two availability rules through IsTableSelectionEnabledCommand and can read the caret's
 * cell through GetCurrentCellStyle.
 */
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public abstract class TableContextCommandBase : RichTextBoxCommandBase
    {
        private readonly SelectionAndPositionContextListener tableContextListener;
        /// <summary>
        /// Cached availability, false until UpdateCanExecute first computes true.
        /// </summary>
        private bool canExecute;

        public TableContextCommandBase(RadRichTextBox editor)
            : base(editor)
        {
            this.tableContextListener = new SelectionAndPositionContextListener(editor, this.UpdateCanExecute);
        }

        protected virtual bool IsTableSelectionEnabledCommand
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the cached value without re-checking, so it is only as current as the last
        /// listener callback.
        /// </summary>
        protected override bool CanExecuteOverride(object parameter)
        {
            return this.canExecute;
        }

        private void UpdateCanExecute()
        {
            bool newCanExecute = this.CanExecuteOverride();
            if (this.canExecute != newCanExecute)
            {
                this.canExecute = newCanExecute;
                this.OnCanExecuteChanged();
            }
        }

        protected virtual bool CanExecuteOverride()
        {
            if (this.IsTableSelectionEnabledCommand)
            {
                return CanExecuteTableSelectionEnabledCommand();
            }

            return CanExecuteTableNoSelectionNecessaryCommand();
        }

        private bool CanExecuteTableNoSelectionNecessaryCommand()
        {
            if (!this.AssociatedRichTextBox.Document.CaretPosition.IsPositionInsideTable)
            {
                return false;
            }

            // Any selection disables these commands, even a selection made only of table cells.
            return this.AssociatedRichTextBox.Document.Selection.IsEmpty;
        }

        private bool CanExecuteTableSelectionEnabledCommand()
        {
            if (!this.AssociatedRichTextBox.Document.CaretPosition.IsPositionInsideTable)
            {
                return false;
            }

            // A non-empty selection is accepted only when SelectionContainsOnlyCells returns true;
            // an empty one is always accepted.
            if (!this.AssociatedRichTextBox.Document.Selection.IsEmpty)
            {
                return TableContextSelectionHelper.SelectionContainsOnlyCells(this.AssociatedRichTextBox.Document.Selection);
            }

            return true;
        }

        protected virtual Model.TableCell GetCurrentCellStyle()
        {
            if (!this.AssociatedRichTextBox.Document.CaretPosition.IsPositionInsideTable)
            {
                // Outside a table a new TableCell is returned instead of null, so callers read
                // default cell properties.
                return new Model.TableCell();
            }

            return this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell;
        }
    }
}
