/*
 * Event data naming the command that ran and the parameter it ran with. Both are fixed at
 * construction, and the one-argument constructor records a null parameter.
 */
using System;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class CommandExecutedEventArgs : EventArgs
    {
        public RichTextBoxCommandBase Command { get; private set; }

        public object CommandParameter { get; private set; }

        public CommandExecutedEventArgs(RichTextBoxCommandBase command, object commandParameter)
        {
            this.Command = command;
            this.CommandParameter = commandParameter;
        }

        public CommandExecutedEventArgs(RichTextBoxCommandBase command)
            : this(command, null)
        {
        }
    }
}
