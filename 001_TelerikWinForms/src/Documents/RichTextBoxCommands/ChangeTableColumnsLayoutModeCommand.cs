/*
 * Sets the layout mode of the table holding the caret. The parameter must be a string naming a
 * TableLayoutMode member; anything else, including an enum value, is ignored. Whether the command
 * can run comes from TableContextCommandBase, which requires the caret to be inside a table.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeTableColumnsLayoutModeCommand : TableContextCommandBase
    {
        public ChangeTableColumnsLayoutModeCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ExecuteOverride(object parameter)
        {
            // The table is resolved from the cell box at the caret before the parameter is
            // checked.
            Table table = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableCellBox().AssociatedTableCell.Row.Table;
            TableLayoutMode layoutMode;
            if (this.TryConvertCommandParameter(parameter, out layoutMode))
            {
                this.AssociatedRichTextBox.ChangeTableLayoutMode(table, layoutMode);
            }
        }

        private bool TryConvertCommandParameter(object commandParameter, out TableLayoutMode tableLayoutMode)
        {
            tableLayoutMode = TableLayoutMode.AutoFit;

            if (commandParameter is string)
            {
                string commandStringValue = commandParameter.ToString();

                if (TelerikUtils.EnumTryParse<TableLayoutMode>(commandStringValue, out tableLayoutMode))
                {
                    // Rejects parsed values that are not defined TableLayoutMode members.
                    bool isDefined = Enum.IsDefined(typeof(TableLayoutMode), tableLayoutMode);
                    return isDefined;
                }
                else
                {
                    return false;
                }
            }
            return false;
        }
    }
}
