/*
 * Event data for a command about to run, fixed to the command and its parameter at construction.
 * Inheriting CancelEventArgs gives handlers a Cancel flag, and the one-argument constructor
 * records a null parameter.
 */
using System.ComponentModel;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class CommandExecutingEventArgs : CancelEventArgs
    {
        public RichTextBoxCommandBase Command { get; private set; }

        public object CommandParameter { get; private set; }

        public CommandExecutingEventArgs(RichTextBoxCommandBase command, object commandParameter)
        {
            this.Command = command;
            this.CommandParameter = commandParameter;
        }

        public CommandExecutingEventArgs(RichTextBoxCommandBase command)
            : this(command, null)
        {
        }
    }
}
