/*
 * Gives the table-look toggle commands a shared base that works on the table holding the caret. A
 * SelectionAndPositionContextListener calls UpdateCanExecuteAndToggleState. That method caches
 * whether the caret is inside a table and raises toggle-state changes when the caret enters a
 * different table or the option's value changes. Each subclass names one TableLook flag:
 * GetOptionState reads it, and ChangeTableLookProperty builds a new TableLook from the table's
 * current one with that flag inverted and passes it to the editor's ChangeTableLook.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public abstract class ToggleTableLookCommandBase : ToggleCommandBase
    {
        /// <summary>
        /// Cached executability; it stays false until the listener's first callback.
        /// </summary>
        private bool canExecute;
        private readonly SelectionAndPositionContextListener tableContextListener;
        /// <summary>
        /// Table seen at the last update, used to detect when the caret moves into another table.
        /// </summary>
        private Table lastTable;
        /// <summary>
        /// Last reported option value; it serves as the old value in the raised event arguments.
        /// </summary>
        private bool lastValue;

        protected abstract void ChangeTableLookProperty(Table table);
        protected abstract bool GetOptionState(Table table);

        public ToggleTableLookCommandBase(RadRichTextBox editor)
            : base(editor)
        {
            // The listener invokes UpdateCanExecuteAndToggleState on each of its updates.
            this.tableContextListener = new SelectionAndPositionContextListener(editor, UpdateCanExecuteAndToggleState);
        }

        void UpdateCanExecuteAndToggleState()
        {
            // Can-execute is refreshed before the toggle state, and CanExecuteChanged is raised
            // only when the cached value flips.
            bool newValue = CanExecuteOverride();
            if (this.canExecute != newValue)
            {
                this.canExecute = newValue;
                this.OnCanExecuteChanged();
            }

            this.UpdateToggleState();
        }

        private void UpdateToggleState()
        {
            TableLayoutBox tableBox = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableBox();
            // Outside a table nothing is raised, and lastTable and lastValue keep their values.
            if (tableBox != null && tableBox.AssociatedTable != null)
            {
                Table table = tableBox.AssociatedTable;
                // On entering another table an event is raised and the table is recorded, but
                // lastValue is not updated, so the next callback on this table compares against
                // the value held before the switch.
                if (table != this.lastTable)
                {
                    this.OnToggleStateChanged(this.GetStylePropertyChangedEventArgs());
                    this.lastTable = table;
                    return;
                }

                // Same table: an event is raised only when the option value differs; for example,
                // lastValue false with the flag now true raises false to true and stores true.
                bool newValue = this.GetToggleState();
                if (this.lastValue != newValue)
                {
                    this.OnToggleStateChanged(this.GetStylePropertyChangedEventArgs());
                    this.lastValue = newValue;
                }
            }
        }

        private StylePropertyChangedEventArgs<bool> GetStylePropertyChangedEventArgs()
        {
            return new StylePropertyChangedEventArgs<bool>(this.lastValue, this.GetToggleState());
        }

        /// <summary>
        /// Returns the cached flag; the private overload below computes it live from the caret.
        /// </summary>
        protected override bool CanExecuteOverride(object parameter)
        {
            return canExecute;
        }

        private bool CanExecuteOverride()
        {
            return this.AssociatedRichTextBox.Document.CaretPosition.IsPositionInsideTable;
        }

        /// <summary>
        /// Does nothing when no table box or associated table is found at the caret.
        /// </summary>
        protected override void ExecuteOverride(object parameter)
        {
            TableLayoutBox tableBox = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableBox();
            if (tableBox != null && tableBox.AssociatedTable != null)
            {
                this.ChangeTableLookProperty(tableBox.AssociatedTable);
            }
        }

        protected internal override bool GetToggleState()
        {
            // Reports false outside a table, so the toggle shows off there.
            TableLayoutBox tableBox = this.AssociatedRichTextBox.Document.CaretPosition.GetCurrentTableBox();
            if (tableBox != null && tableBox.AssociatedTable != null)
            {
                return this.GetOptionState(tableBox.AssociatedTable);
            }

            return false;
        }
    }

    public class ToggleTableLookColumnBandingOptionCommand : ToggleTableLookCommandBase
    {
        public ToggleTableLookColumnBandingOptionCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ChangeTableLookProperty(Table table)
        {
            // Only column banding is inverted; the other flags come from the table's current look.
            // The sibling classes below follow the same pattern for their own flag.
            TableLook tableLook = new TableLook(table.TableLook);
            tableLook.ApplyColumnBanding = !this.GetOptionState(table);
            this.AssociatedRichTextBox.ChangeTableLook(tableLook);
        }

        /// <summary>
        /// Read by both GetToggleState and ChangeTableLookProperty, so executing the command
        /// inverts the value the toggle shows.
        /// </summary>
        protected override bool GetOptionState(Table table)
        {
            return table.TableLook.ApplyColumnBanding;
        }
    }

    public class ToggleTableLookFirstColumnOptionCommand : ToggleTableLookCommandBase
    {
        public ToggleTableLookFirstColumnOptionCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ChangeTableLookProperty(Table table)
        {
            TableLook tableLook = new TableLook(table.TableLook);
            tableLook.ApplyFirstColumn = !this.GetOptionState(table);
            this.AssociatedRichTextBox.ChangeTableLook(tableLook);
        }

        protected override bool GetOptionState(Table table)
        {
            return table.TableLook.ApplyFirstColumn;
        }
    }

    public class ToggleTableLookFirstRowOptionCommand : ToggleTableLookCommandBase
    {
        public ToggleTableLookFirstRowOptionCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ChangeTableLookProperty(Table table)
        {
            TableLook tableLook = new TableLook(table.TableLook);
            tableLook.ApplyFirstRow = !this.GetOptionState(table);
            this.AssociatedRichTextBox.ChangeTableLook(tableLook);
        }

        protected override bool GetOptionState(Table table)
        {
            return table.TableLook.ApplyFirstRow;
        }
    }

    public class ToggleTableLookLastColumnOptionCommand : ToggleTableLookCommandBase
    {
        public ToggleTableLookLastColumnOptionCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ChangeTableLookProperty(Table table)
        {
            TableLook tableLook = new TableLook(table.TableLook);
            tableLook.ApplyLastColumn = !this.GetOptionState(table);
            this.AssociatedRichTextBox.ChangeTableLook(tableLook);
        }

        protected override bool GetOptionState(Table table)
        {
            return table.TableLook.ApplyLastColumn;
        }
    }

    public class ToggleTableLookLastRowOptionCommand : ToggleTableLookCommandBase
    {
        public ToggleTableLookLastRowOptionCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ChangeTableLookProperty(Table table)
        {
            TableLook tableLook = new TableLook(table.TableLook);
            tableLook.ApplyLastRow = !this.GetOptionState(table);
            this.AssociatedRichTextBox.ChangeTableLook(tableLook);
        }

        protected override bool GetOptionState(Table table)
        {
            return table.TableLook.ApplyLastRow;
        }
    }

    public class ToggleTableLookRowBandingOptionCommand : ToggleTableLookCommandBase
    {
        public ToggleTableLookRowBandingOptionCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        protected override void ChangeTableLookProperty(Table table)
        {
            TableLook tableLook = new TableLook(table.TableLook);
            tableLook.ApplyRowBanding = !this.GetOptionState(table);
            this.AssociatedRichTextBox.ChangeTableLook(tableLook);
        }

        protected override bool GetOptionState(Table table)
        {
            return table.TableLook.ApplyRowBanding;
        }
    }
}
